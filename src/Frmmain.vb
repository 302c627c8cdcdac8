' Holds the controls and components of a Windows Forms form as Friend WithEvents fields, so code
' anywhere in the same assembly can reach them. Any method in the class with a Handles clause
' naming one of these fields is attached to the events of whatever instance the field holds, and
' assigning a new instance moves that binding to it. Because the class is Partial, all of its
' parts share these fields, and each one stays Nothing until something assigns it.
Partial Public Class Frmmain
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label2 As Label
    Friend WithEvents TxtIp As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents GroupBox9 As GroupBox
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents TextBox2 As TextBox
    Friend WithEvents TextBox3 As TextBox
    Friend WithEvents TextBox4 As TextBox
    Friend WithEvents TextBox5 As TextBox
    Friend WithEvents CmdRead As Button
    ''' <summary>
    ''' A timer only raises Tick while it is enabled, so a handler bound to Timer2 runs only between
    ''' the calls that start and stop it.
    ''' </summary>
    Friend WithEvents Timer2 As Timer
    Friend WithEvents Label20 As Label
    Friend WithEvents Timer3 As Timer
    Friend WithEvents TabPage6 As TabPage
    Friend WithEvents GroupBox10 As GroupBox
    ''' <summary>
    ''' Unlike the plain TextBox fields, a RichTextBox can hold text with mixed fonts and colours.
    ''' </summary>
    Friend WithEvents TxtStatus11 As RichTextBox
    Friend WithEvents GroupBox11 As GroupBox
    Friend WithEvents Button7 As Button
    Friend WithEvents CmdSelFullO As Button
    Friend WithEvents TxtFullO As TextBox
    Friend WithEvents CmdFullO As Button
    Friend WithEvents Label21 As Label
    Friend WithEvents Label22 As Label
    Friend WithEvents Label23 As Label
    Friend WithEvents CmdReboot As Button
    Friend WithEvents GroupBox12 As GroupBox
    ''' <summary>
    ''' Radio buttons placed in the same container uncheck one another automatically, so at most one
    ''' per container is checked at a time.
    ''' </summary>
    Friend WithEvents RadioButton6 As RadioButton
    Friend WithEvents RadioButton5 As RadioButton
    Friend WithEvents RadioButton4 As RadioButton
    Friend WithEvents RadioButton3 As RadioButton
    Friend WithEvents RadioButton2 As RadioButton
    Friend WithEvents RadioButton1 As RadioButton
    Friend WithEvents CmdDefault As Button
    Friend WithEvents GroupBox13 As GroupBox
    Friend WithEvents Label24 As Label
    Friend WithEvents TxtMenuTimeout As TextBox
    Friend WithEvents CmdSetBoottimeout As Button
    Friend WithEvents TabPage7 As TabPage
    Friend WithEvents GroupBox14 As GroupBox
    Friend WithEvents Label25 As Label
    Friend WithEvents Label26 As Label
    Friend WithEvents TxtStatus12 As RichTextBox
    Friend WithEvents GroupBox15 As GroupBox
    Friend WithEvents Button1 As Button
    Friend WithEvents CmdSelFullO1 As Button
    Friend WithEvents TxtFullO1 As TextBox
    Friend WithEvents ChkUSBmaxi As CheckBox
    Friend WithEvents Label27 As Label
    Friend WithEvents Label28 As Label
    Friend WithEvents ChkUSBorg As CheckBox
    Friend WithEvents Label29 As Label
    Friend WithEvents ChkUSBrecovery As CheckBox
    Friend WithEvents CmdSaveBootargs As Button
    ''' <summary>
    ''' A SaveFileDialog is a component, not a control; its FileName is meaningful only after
    ''' ShowDialog returns DialogResult.OK.
    ''' </summary>
    Friend WithEvents SaveFileDialog1 As SaveFileDialog
    Friend WithEvents GroupBox16 As GroupBox
    Friend WithEvents ChkCustom As CheckBox
    Friend WithEvents CmdCustom As Button
    Friend WithEvents RadioButton7 As RadioButton
    Friend WithEvents RadioButton8 As RadioButton
    Friend WithEvents RadioButton9 As RadioButton
    Friend WithEvents RadioButton10 As RadioButton
    Friend WithEvents TabPage8 As TabPage
    Friend WithEvents GroupBox17 As GroupBox
    Friend WithEvents GroupBox19 As GroupBox
    Friend WithEvents TxtCLoader As TextBox
    Friend WithEvents TxtCReseller As TextBox
    Friend WithEvents Label33 As Label
    Friend WithEvents GroupBox18 As GroupBox
End Class
