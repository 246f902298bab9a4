<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExceptionReportingDialog
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents ExceptionBindingSource1 As System.Windows.Forms.BindingSource
    Private WithEvents lnkCancel As LinkLabel
    Private WithEvents Label13 As Label
    Private WithEvents Label12 As Label
    Private WithEvents Label11 As Label
    Private WithEvents lnkGetHelp As LinkLabel
    Private WithEvents Label5 As Label
    Private WithEvents lnkReport As LinkLabel
    Private WithEvents Label4 As Label
    Private WithEvents txtMessage As TextBox
    Private WithEvents Label1 As Label
    Private WithEvents btnClose As Button
    Private WithEvents ExceptionBindingSource As BindingSource
    Private WithEvents btnRelaunch As Button
End Class
