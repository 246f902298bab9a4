<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExceptionReportingDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ExceptionBindingSource1 = New System.Windows.Forms.BindingSource(Me.components)
        Me.ExceptionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtMessage = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.lnkReport = New System.Windows.Forms.LinkLabel
        Me.Label5 = New System.Windows.Forms.Label
        Me.lnkGetHelp = New System.Windows.Forms.LinkLabel
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.lnkCancel = New System.Windows.Forms.LinkLabel
        Me.btnRelaunch = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        CType(Me.ExceptionBindingSource1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ExceptionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ExceptionBindingSource
        '
        Me.ExceptionBindingSource.DataSource = GetType(System.Exception)
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(416, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "An error occurred:"
        '
        'txtMessage
        '
        Me.txtMessage.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.ExceptionBindingSource, "Message", True))
        Me.txtMessage.Location = New System.Drawing.Point(12, 32)
        Me.txtMessage.Multiline = True
        Me.txtMessage.Name = "txtMessage"
        Me.txtMessage.ReadOnly = True
        Me.txtMessage.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMessage.Size = New System.Drawing.Size(416, 80)
        Me.txtMessage.TabIndex = 1
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(12, 124)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(416, 16)
        Me.Label11.TabIndex = 2
        Me.Label11.Text = "What you can do:"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(12, 148)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(200, 16)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Report the error:"
        '
        'lnkReport
        '
        Me.lnkReport.Location = New System.Drawing.Point(220, 148)
        Me.lnkReport.Name = "lnkReport"
        Me.lnkReport.Size = New System.Drawing.Size(208, 16)
        Me.lnkReport.TabIndex = 4
        Me.lnkReport.TabStop = True
        Me.lnkReport.Text = "Report"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(12, 172)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(200, 16)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "Look for help with the error:"
        '
        'lnkGetHelp
        '
        Me.lnkGetHelp.Location = New System.Drawing.Point(220, 172)
        Me.lnkGetHelp.Name = "lnkGetHelp"
        Me.lnkGetHelp.Size = New System.Drawing.Size(208, 16)
        Me.lnkGetHelp.TabIndex = 6
        Me.lnkGetHelp.TabStop = True
        Me.lnkGetHelp.Text = "Get help"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(12, 196)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(416, 16)
        Me.Label12.TabIndex = 7
        Me.Label12.Text = "Relaunch starts the tool again; Close ends the report."
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(12, 220)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(200, 16)
        Me.Label13.TabIndex = 8
        Me.Label13.Text = "Leave without reporting:"
        '
        'lnkCancel
        '
        Me.lnkCancel.Location = New System.Drawing.Point(220, 220)
        Me.lnkCancel.Name = "lnkCancel"
        Me.lnkCancel.Size = New System.Drawing.Size(208, 16)
        Me.lnkCancel.TabIndex = 9
        Me.lnkCancel.TabStop = True
        Me.lnkCancel.Text = "Cancel"
        '
        'btnRelaunch
        '
        Me.btnRelaunch.Location = New System.Drawing.Point(272, 256)
        Me.btnRelaunch.Name = "btnRelaunch"
        Me.btnRelaunch.Size = New System.Drawing.Size(75, 23)
        Me.btnRelaunch.TabIndex = 10
        Me.btnRelaunch.Text = "Relaunch"
        Me.btnRelaunch.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(353, 256)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 11
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'ExceptionReportingDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(440, 291)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtMessage)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lnkReport)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lnkGetHelp)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.lnkCancel)
        Me.Controls.Add(Me.btnRelaunch)
        Me.Controls.Add(Me.btnClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ExceptionReportingDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Error"
        CType(Me.ExceptionBindingSource1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ExceptionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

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
