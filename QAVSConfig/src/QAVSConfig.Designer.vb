Imports VSCommonLib

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class QAVSConfig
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
        Dim reader As System.Configuration.AppSettingsReader = New System.Configuration.AppSettingsReader
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(QAVSConfig))
        Me.Button_Help = New System.Windows.Forms.Button
        Me.Button_Cancel = New System.Windows.Forms.Button
        Me.Button_OK = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.BEComp = New System.Windows.Forms.Button
        Me.BEMsg = New System.Windows.Forms.Button
        Me.BEAdd = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button4 = New System.Windows.Forms.Button
        Me.ButtonOutput = New System.Windows.Forms.Button
        Me.ButtonAdditionalVia = New System.Windows.Forms.Button
        Me.ButtonSelectC = New System.Windows.Forms.Button
        Me.ButtonSelectMsg = New System.Windows.Forms.Button
        Me.Display = New System.Windows.Forms.TabPage
        Me.CBCompile = New System.Windows.Forms.CheckBox
        Me.CBBuildProject = New System.Windows.Forms.CheckBox
        Me.CBAnalyseAll = New System.Windows.Forms.CheckBox
        Me.TBSrcExt = New System.Windows.Forms.TextBox
        Me.TBHdrExt = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.RBHtml = New System.Windows.Forms.RadioButton
        Me.RBMsgBrw = New System.Windows.Forms.RadioButton
        Me.RBMsgVS = New System.Windows.Forms.RadioButton
        Me.CBCMA = New System.Windows.Forms.CheckBox
        Me.CBInclHst = New System.Windows.Forms.CheckBox
        Me.CBAnalyseHdr = New System.Windows.Forms.CheckBox
        Me.CBHdrWarning = New System.Windows.Forms.CheckBox
        Me.CBDiagMode = New System.Windows.Forms.CheckBox
        Me.HMWarnings = New System.Windows.Forms.CheckBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Personalities = New System.Windows.Forms.TabPage
        Me.CBRepOutput = New System.Windows.Forms.CheckBox
        Me.CBAddOpt = New System.Windows.Forms.CheckBox
        Me.TBOutput = New System.Windows.Forms.TextBox
        Me.LBOutPath = New System.Windows.Forms.Label
        Me.TBAdditionalVia = New System.Windows.Forms.TextBox
        Me.TBCompiler = New System.Windows.Forms.TextBox
        Me.TBMessage = New System.Windows.Forms.TextBox
        Me.LbAddVia = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.LBMacroDef = New System.Windows.Forms.ListBox
        Me.LBInclPath = New System.Windows.Forms.ListBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Options = New System.Windows.Forms.TabControl
        Me.Version = New System.Windows.Forms.TabPage
        Me.QAVerGBox = New System.Windows.Forms.GroupBox
        Me.CBQAVer = New System.Windows.Forms.ComboBox
        Me.QTDLabel = New System.Windows.Forms.Label
        Me.QVerLabel = New System.Windows.Forms.Label
        Me.QCBoxLabel = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.TextBox3 = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.ListBox1 = New System.Windows.Forms.ListBox
        Me.ListBox2 = New System.Windows.Forms.ListBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.Button5 = New System.Windows.Forms.Button
        Me.Button6 = New System.Windows.Forms.Button
        Me.Label11 = New System.Windows.Forms.Label
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.TextBox4 = New System.Windows.Forms.TextBox
        Me.TextBox5 = New System.Windows.Forms.TextBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.RadioButton1 = New System.Windows.Forms.RadioButton
        Me.RadioButton2 = New System.Windows.Forms.RadioButton
        Me.RadioButton3 = New System.Windows.Forms.RadioButton
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.CheckBox3 = New System.Windows.Forms.CheckBox
        Me.CheckBox4 = New System.Windows.Forms.CheckBox
        Me.CheckBox5 = New System.Windows.Forms.CheckBox
        Me.CheckBox6 = New System.Windows.Forms.CheckBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Display.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Personalities.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.Options.SuspendLayout()
        Me.Version.SuspendLayout()
        Me.QAVerGBox.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button_Help
        '
        Me.Button_Help.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Help.Location = New System.Drawing.Point(432, 512)
        Me.Button_Help.Name = "Button_Help"
        Me.Button_Help.Size = New System.Drawing.Size(80, 24)
        Me.Button_Help.TabIndex = 3
        Me.Button_Help.Text = "Help"
        '
        'Button_Cancel
        '
        Me.Button_Cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button_Cancel.Location = New System.Drawing.Point(328, 512)
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.Size = New System.Drawing.Size(80, 24)
        Me.Button_Cancel.TabIndex = 2
        Me.Button_Cancel.Text = "Cancel"
        '
        'Button_OK
        '
        Me.Button_OK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_OK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button_OK.Location = New System.Drawing.Point(224, 512)
        Me.Button_OK.Name = "Button_OK"
        Me.Button_OK.Size = New System.Drawing.Size(80, 24)
        Me.Button_OK.TabIndex = 1
        Me.Button_OK.Text = "OK"
        '
        'BEComp
        '
        Me.BEComp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BEComp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.BEComp.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.BEComp.Image = My.Resources.RichEdit
        Me.BEComp.Location = New System.Drawing.Point(308, 37)
        Me.BEComp.Name = "BEComp"
        Me.BEComp.Size = New System.Drawing.Size(22, 23)
        Me.BEComp.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.BEComp, "Edit Compiler Personality")
        Me.BEComp.UseVisualStyleBackColor = True
        '
        'BEMsg
        '
        Me.BEMsg.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BEMsg.BackgroundImage = My.Resources.RichEdit
        Me.BEMsg.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.BEMsg.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.BEMsg.Location = New System.Drawing.Point(308, 87)
        Me.BEMsg.Name = "BEMsg"
        Me.BEMsg.Size = New System.Drawing.Size(22, 23)
        Me.BEMsg.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.BEMsg, "Edit Message  Personality")
        Me.BEMsg.UseVisualStyleBackColor = True
        '
        'BEAdd
        '
        Me.BEAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BEAdd.BackgroundImage = My.Resources.RichEdit
        Me.BEAdd.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.BEAdd.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.BEAdd.Location = New System.Drawing.Point(308, 137)
        Me.BEAdd.Name = "BEAdd"
        Me.BEAdd.Size = New System.Drawing.Size(22, 23)
        Me.BEAdd.TabIndex = 11
        Me.ToolTip1.SetToolTip(Me.BEAdd, "Edit Additional Options File")
        Me.BEAdd.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button2.BackgroundImage = My.Resources.RichEdit
        Me.Button2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button2.Location = New System.Drawing.Point(308, 137)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(22, 23)
        Me.Button2.TabIndex = 11
        Me.ToolTip1.SetToolTip(Me.Button2, "Edit Additional Options File")
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button3.BackgroundImage = My.Resources.RichEdit
        Me.Button3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button3.Location = New System.Drawing.Point(308, 87)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(22, 23)
        Me.Button3.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.Button3, "Edit Message  Personality")
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button4.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Button4.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button4.Image = My.Resources.RichEdit
        Me.Button4.Location = New System.Drawing.Point(308, 37)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(22, 23)
        Me.Button4.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.Button4, "Edit Compiler Personality")
        Me.Button4.UseVisualStyleBackColor = True
        '
        'ButtonOutput
        '
        Me.ButtonOutput.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOutput.Location = New System.Drawing.Point(232, 212)
        Me.ButtonOutput.Name = "ButtonOutput"
        Me.ButtonOutput.Size = New System.Drawing.Size(56, 24)
        Me.ButtonOutput.TabIndex = 15
        Me.ButtonOutput.Text = "Select"
        Me.ToolTip1.SetToolTip(Me.ButtonOutput, "Select an output path")
        '
        'ButtonAdditionalVia
        '
        Me.ButtonAdditionalVia.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonAdditionalVia.Location = New System.Drawing.Point(232, 140)
        Me.ButtonAdditionalVia.Name = "ButtonAdditionalVia"
        Me.ButtonAdditionalVia.Size = New System.Drawing.Size(56, 24)
        Me.ButtonAdditionalVia.TabIndex = 10
        Me.ButtonAdditionalVia.Text = "Select"
        Me.ToolTip1.SetToolTip(Me.ButtonAdditionalVia, "Select additional options file")
        '
        'ButtonSelectC
        '
        Me.ButtonSelectC.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSelectC.Location = New System.Drawing.Point(232, 37)
        Me.ButtonSelectC.Name = "ButtonSelectC"
        Me.ButtonSelectC.Size = New System.Drawing.Size(56, 24)
        Me.ButtonSelectC.TabIndex = 2
        Me.ButtonSelectC.Text = "Select"
        Me.ToolTip1.SetToolTip(Me.ButtonSelectC, "Select a compiler personality file")
        '
        'ButtonSelectMsg
        '
        Me.ButtonSelectMsg.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSelectMsg.Location = New System.Drawing.Point(232, 87)
        Me.ButtonSelectMsg.Name = "ButtonSelectMsg"
        Me.ButtonSelectMsg.Size = New System.Drawing.Size(56, 24)
        Me.ButtonSelectMsg.TabIndex = 6
        Me.ButtonSelectMsg.Text = "Select"
        Me.ToolTip1.SetToolTip(Me.ButtonSelectMsg, "Select a message personality file")
        '
        'Display
        '
        Me.Display.Controls.Add(Me.CBCompile)
        Me.Display.Controls.Add(Me.CBBuildProject)
        Me.Display.Controls.Add(Me.CBAnalyseAll)
        Me.Display.Controls.Add(Me.TBSrcExt)
        Me.Display.Controls.Add(Me.TBHdrExt)
        Me.Display.Controls.Add(Me.GroupBox1)
        Me.Display.Controls.Add(Me.CBCMA)
        Me.Display.Controls.Add(Me.CBInclHst)
        Me.Display.Controls.Add(Me.CBAnalyseHdr)
        Me.Display.Controls.Add(Me.CBHdrWarning)
        Me.Display.Controls.Add(Me.CBDiagMode)
        Me.Display.Controls.Add(Me.HMWarnings)
        Me.Display.Controls.Add(Me.Label5)
        Me.Display.Controls.Add(Me.Label6)
        Me.Display.Location = New System.Drawing.Point(4, 22)
        Me.Display.Name = "Display"
        Me.Display.Padding = New System.Windows.Forms.Padding(3)
        Me.Display.Size = New System.Drawing.Size(492, 455)
        Me.Display.TabIndex = 1
        Me.Display.Text = "Options"
        Me.Display.UseVisualStyleBackColor = True
        '
        'CBCompile
        '
        Me.CBCompile.Location = New System.Drawing.Point(10, 230)
        Me.CBCompile.Name = "CBCompile"
        Me.CBCompile.Size = New System.Drawing.Size(200, 24)
        Me.CBCompile.TabIndex = 7
        Me.CBCompile.Text = "Compile File Before Analysing"
        '
        'CBBuildProject
        '
        Me.CBBuildProject.Location = New System.Drawing.Point(10, 200)
        Me.CBBuildProject.Name = "CBBuildProject"
        Me.CBBuildProject.Size = New System.Drawing.Size(224, 24)
        Me.CBBuildProject.TabIndex = 6
        Me.CBBuildProject.Text = "Build Project Before Analysing/Converting "
        '
        'CBAnalyseAll
        '
        Me.CBAnalyseAll.Location = New System.Drawing.Point(10, 170)
        Me.CBAnalyseAll.Name = "CBAnalyseAll"
        Me.CBAnalyseAll.Size = New System.Drawing.Size(200, 24)
        Me.CBAnalyseAll.TabIndex = 5
        Me.CBAnalyseAll.Text = "Analyse All with QAC/C++"
        '
        'TBSrcExt
        '
        Me.TBSrcExt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TBSrcExt.Location = New System.Drawing.Point(246, 161)
        Me.TBSrcExt.Name = "TBSrcExt"
        Me.TBSrcExt.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.TBSrcExt.Size = New System.Drawing.Size(192, 20)
        Me.TBSrcExt.TabIndex = 11
        '
        'TBHdrExt
        '
        Me.TBHdrExt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TBHdrExt.Location = New System.Drawing.Point(246, 215)
        Me.TBHdrExt.Name = "TBHdrExt"
        Me.TBHdrExt.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.TBHdrExt.Size = New System.Drawing.Size(192, 20)
        Me.TBHdrExt.TabIndex = 13
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RBHtml)
        Me.GroupBox1.Controls.Add(Me.RBMsgBrw)
        Me.GroupBox1.Controls.Add(Me.RBMsgVS)
        Me.GroupBox1.Location = New System.Drawing.Point(246, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(216, 109)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Default Browser"
        '
        'RBHtml
        '
        Me.RBHtml.Location = New System.Drawing.Point(24, 80)
        Me.RBHtml.Name = "RBHtml"
        Me.RBHtml.Size = New System.Drawing.Size(168, 24)
        Me.RBHtml.TabIndex = 2
        Me.RBHtml.Text = "Messages in HTML Browser"
        '
        'RBMsgBrw
        '
        Me.RBMsgBrw.Location = New System.Drawing.Point(24, 50)
        Me.RBMsgBrw.Name = "RBMsgBrw"
        Me.RBMsgBrw.Size = New System.Drawing.Size(184, 24)
        Me.RBMsgBrw.TabIndex = 1
        Me.RBMsgBrw.Text = "Messages in Message Browser"
        '
        'RBMsgVS
        '
        Me.RBMsgVS.Checked = True
        Me.RBMsgVS.Location = New System.Drawing.Point(24, 20)
        Me.RBMsgVS.Name = "RBMsgVS"
        Me.RBMsgVS.Size = New System.Drawing.Size(184, 24)
        Me.RBMsgVS.TabIndex = 0
        Me.RBMsgVS.TabStop = True
        Me.RBMsgVS.Text = "Messages in Visual Studio"
        '
        'CBCMA
        '
        Me.CBCMA.Location = New System.Drawing.Point(10, 80)
        Me.CBCMA.Name = "CBCMA"
        Me.CBCMA.Size = New System.Drawing.Size(200, 24)
        Me.CBCMA.TabIndex = 2
        Me.CBCMA.Text = "Include CMA in Project Analysis"
        '
        'CBInclHst
        '
        Me.CBInclHst.Location = New System.Drawing.Point(10, 110)
        Me.CBInclHst.Name = "CBInclHst"
        Me.CBInclHst.Size = New System.Drawing.Size(200, 24)
        Me.CBInclHst.TabIndex = 3
        Me.CBInclHst.Text = "Display Inclusion History"
        '
        'CBAnalyseHdr
        '
        Me.CBAnalyseHdr.Location = New System.Drawing.Point(10, 140)
        Me.CBAnalyseHdr.Name = "CBAnalyseHdr"
        Me.CBAnalyseHdr.Size = New System.Drawing.Size(200, 24)
        Me.CBAnalyseHdr.TabIndex = 4
        Me.CBAnalyseHdr.Text = "Analyse Header Files"
        '
        'CBHdrWarning
        '
        Me.CBHdrWarning.Location = New System.Drawing.Point(10, 23)
        Me.CBHdrWarning.Name = "CBHdrWarning"
        Me.CBHdrWarning.Size = New System.Drawing.Size(160, 24)
        Me.CBHdrWarning.TabIndex = 0
        Me.CBHdrWarning.Text = "Display Header Warnings"
        '
        'CBDiagMode
        '
        Me.CBDiagMode.Checked = CType(reader.GetValue("CBDiagMode.Checked", GetType(System.Boolean)), Boolean)
        Me.CBDiagMode.Location = New System.Drawing.Point(10, 50)
        Me.CBDiagMode.Name = "CBDiagMode"
        Me.CBDiagMode.Size = New System.Drawing.Size(128, 24)
        Me.CBDiagMode.TabIndex = 1
        Me.CBDiagMode.Text = "Diagnostic Mode"
        '
        'HMWarnings
        '
        Me.HMWarnings.Location = New System.Drawing.Point(10, 260)
        Me.HMWarnings.Name = "HMWarnings"
        Me.HMWarnings.Size = New System.Drawing.Size(200, 24)
        Me.HMWarnings.TabIndex = 8
        Me.HMWarnings.Text = "Hide Macro Warnings"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(243, 142)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(136, 16)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Source File Extensions"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(243, 196)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(136, 16)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "Header File Extensions"
        '
        'Personalities
        '
        Me.Personalities.AutoScroll = True
        Me.Personalities.Controls.Add(Me.CBRepOutput)
        Me.Personalities.Controls.Add(Me.CBAddOpt)
        Me.Personalities.Controls.Add(Me.ButtonOutput)
        Me.Personalities.Controls.Add(Me.TBOutput)
        Me.Personalities.Controls.Add(Me.LBOutPath)
        Me.Personalities.Controls.Add(Me.BEAdd)
        Me.Personalities.Controls.Add(Me.BEMsg)
        Me.Personalities.Controls.Add(Me.BEComp)
        Me.Personalities.Controls.Add(Me.ButtonAdditionalVia)
        Me.Personalities.Controls.Add(Me.TBAdditionalVia)
        Me.Personalities.Controls.Add(Me.TBCompiler)
        Me.Personalities.Controls.Add(Me.TBMessage)
        Me.Personalities.Controls.Add(Me.LbAddVia)
        Me.Personalities.Controls.Add(Me.GroupBox2)
        Me.Personalities.Controls.Add(Me.Label1)
        Me.Personalities.Controls.Add(Me.ButtonSelectC)
        Me.Personalities.Controls.Add(Me.ButtonSelectMsg)
        Me.Personalities.Controls.Add(Me.Label2)
        Me.Personalities.Location = New System.Drawing.Point(4, 22)
        Me.Personalities.Name = "Personalities"
        Me.Personalities.Padding = New System.Windows.Forms.Padding(3)
        Me.Personalities.Size = New System.Drawing.Size(492, 455)
        Me.Personalities.TabIndex = 0
        Me.Personalities.Text = "Personalities"
        Me.Personalities.UseVisualStyleBackColor = True
        '
        'CBRepOutput
        '
        Me.CBRepOutput.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CBRepOutput.AutoSize = True
        Me.CBRepOutput.Location = New System.Drawing.Point(15, 240)
        Me.CBRepOutput.Name = "CBRepOutput"
        Me.CBRepOutput.Size = New System.Drawing.Size(226, 17)
        Me.CBRepOutput.TabIndex = 16
        Me.CBRepOutput.Text = "Replicate project folder structure in output "
        Me.CBRepOutput.UseVisualStyleBackColor = True
        '
        'CBAddOpt
        '
        Me.CBAddOpt.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CBAddOpt.AutoSize = True
        Me.CBAddOpt.Location = New System.Drawing.Point(15, 165)
        Me.CBAddOpt.Name = "CBAddOpt"
        Me.CBAddOpt.Size = New System.Drawing.Size(199, 17)
        Me.CBAddOpt.TabIndex = 12
        Me.CBAddOpt.Text = "Add Contents to Analyser Personality"
        Me.CBAddOpt.UseVisualStyleBackColor = True
        '
        'TBOutput
        '
        Me.TBOutput.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TBOutput.Location = New System.Drawing.Point(15, 215)
        Me.TBOutput.Name = "TBOutput"
        Me.TBOutput.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.TBOutput.Size = New System.Drawing.Size(196, 20)
        Me.TBOutput.TabIndex = 14
        '
        'LBOutPath
        '
        Me.LBOutPath.Location = New System.Drawing.Point(10, 195)
        Me.LBOutPath.Name = "LBOutPath"
        Me.LBOutPath.Size = New System.Drawing.Size(136, 16)
        Me.LBOutPath.TabIndex = 13
        Me.LBOutPath.Text = "Output Path"
        '
        'TBAdditionalVia
        '
        Me.TBAdditionalVia.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TBAdditionalVia.Location = New System.Drawing.Point(15, 140)
        Me.TBAdditionalVia.Name = "TBAdditionalVia"
        Me.TBAdditionalVia.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.TBAdditionalVia.Size = New System.Drawing.Size(196, 20)
        Me.TBAdditionalVia.TabIndex = 9
        '
        'TBCompiler
        '
        Me.TBCompiler.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TBCompiler.Location = New System.Drawing.Point(15, 40)
        Me.TBCompiler.Name = "TBCompiler"
        Me.TBCompiler.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.TBCompiler.Size = New System.Drawing.Size(196, 20)
        Me.TBCompiler.TabIndex = 1
        '
        'TBMessage
        '
        Me.TBMessage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TBMessage.Location = New System.Drawing.Point(15, 90)
        Me.TBMessage.Name = "TBMessage"
        Me.TBMessage.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.TBMessage.Size = New System.Drawing.Size(196, 20)
        Me.TBMessage.TabIndex = 5
        '
        'LbAddVia
        '
        Me.LbAddVia.Location = New System.Drawing.Point(10, 120)
        Me.LbAddVia.Name = "LbAddVia"
        Me.LbAddVia.Size = New System.Drawing.Size(136, 16)
        Me.LbAddVia.TabIndex = 8
        Me.LbAddVia.Text = "Additional Options"
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.LBMacroDef)
        Me.GroupBox2.Controls.Add(Me.LBInclPath)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 270)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(480, 173)
        Me.GroupBox2.TabIndex = 17
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Contents of Compiler Personality file"
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.Location = New System.Drawing.Point(255, 24)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(120, 21)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Macro Defines"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(6, 24)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(112, 16)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Include Paths"
        '
        'LBMacroDef
        '
        Me.LBMacroDef.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LBMacroDef.HorizontalScrollbar = True
        Me.LBMacroDef.Location = New System.Drawing.Point(255, 48)
        Me.LBMacroDef.Name = "LBMacroDef"
        Me.LBMacroDef.ScrollAlwaysVisible = True
        Me.LBMacroDef.Size = New System.Drawing.Size(216, 108)
        Me.LBMacroDef.Sorted = True
        Me.LBMacroDef.TabIndex = 3
        '
        'LBInclPath
        '
        Me.LBInclPath.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LBInclPath.HorizontalScrollbar = True
        Me.LBInclPath.Location = New System.Drawing.Point(9, 48)
        Me.LBInclPath.Name = "LBInclPath"
        Me.LBInclPath.ScrollAlwaysVisible = True
        Me.LBInclPath.Size = New System.Drawing.Size(216, 108)
        Me.LBInclPath.Sorted = True
        Me.LBInclPath.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(136, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Compiler Personality"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(10, 70)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(136, 16)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Message Personality"
        '
        'Options
        '
        Me.Options.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Options.Controls.Add(Me.Personalities)
        Me.Options.Controls.Add(Me.Display)
        Me.Options.Controls.Add(Me.Version)
        Me.Options.Location = New System.Drawing.Point(16, 12)
        Me.Options.Name = "Options"
        Me.Options.SelectedIndex = 0
        Me.Options.Size = New System.Drawing.Size(500, 481)
        Me.Options.TabIndex = 0
        '
        'Version
        '
        Me.Version.Controls.Add(Me.QAVerGBox)
        Me.Version.Location = New System.Drawing.Point(4, 22)
        Me.Version.Name = "Version"
        Me.Version.Padding = New System.Windows.Forms.Padding(3)
        Me.Version.Size = New System.Drawing.Size(492, 455)
        Me.Version.TabIndex = 2
        Me.Version.Text = "Product Version"
        Me.Version.UseVisualStyleBackColor = True
        '
        'QAVerGBox
        '
        Me.QAVerGBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.QAVerGBox.Controls.Add(Me.CBQAVer)
        Me.QAVerGBox.Controls.Add(Me.QTDLabel)
        Me.QAVerGBox.Controls.Add(Me.QVerLabel)
        Me.QAVerGBox.Controls.Add(Me.QCBoxLabel)
        Me.QAVerGBox.Location = New System.Drawing.Point(6, 13)
        Me.QAVerGBox.Name = "QAVerGBox"
        Me.QAVerGBox.Size = New System.Drawing.Size(469, 111)
        Me.QAVerGBox.TabIndex = 0
        Me.QAVerGBox.TabStop = False
        Me.QAVerGBox.Text = "QA  Version"
        '
        'CBQAVer
        '
        Me.CBQAVer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBQAVer.FormattingEnabled = True
        Me.CBQAVer.Location = New System.Drawing.Point(109, 19)
        Me.CBQAVer.Name = "CBQAVer"
        Me.CBQAVer.Size = New System.Drawing.Size(121, 21)
        Me.CBQAVer.TabIndex = 3
        '
        'QTDLabel
        '
        Me.QTDLabel.AutoSize = True
        Me.QTDLabel.Location = New System.Drawing.Point(21, 76)
        Me.QTDLabel.Name = "QTDLabel"
        Me.QTDLabel.Size = New System.Drawing.Size(127, 13)
        Me.QTDLabel.TabIndex = 2
        Me.QTDLabel.Text = "< QA C/C++ Targert Dir >"
        '
        'QVerLabel
        '
        Me.QVerLabel.AutoSize = True
        Me.QVerLabel.Location = New System.Drawing.Point(21, 57)
        Me.QVerLabel.Name = "QVerLabel"
        Me.QVerLabel.Size = New System.Drawing.Size(112, 13)
        Me.QVerLabel.TabIndex = 1
        Me.QVerLabel.Text = "< QA C/C++ Version >"
        '
        'QCBoxLabel
        '
        Me.QCBoxLabel.AutoSize = True
        Me.QCBoxLabel.Location = New System.Drawing.Point(21, 27)
        Me.QCBoxLabel.Name = "QCBoxLabel"
        Me.QCBoxLabel.Size = New System.Drawing.Size(63, 13)
        Me.QCBoxLabel.TabIndex = 0
        Me.QCBoxLabel.Text = "QA  Version"
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(232, 140)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(56, 24)
        Me.Button1.TabIndex = 10
        Me.Button1.Text = "Select"
        '
        'TabPage1
        '
        Me.TabPage1.AutoScroll = True
        Me.TabPage1.Controls.Add(Me.Button2)
        Me.TabPage1.Controls.Add(Me.Button3)
        Me.TabPage1.Controls.Add(Me.Button4)
        Me.TabPage1.Controls.Add(Me.Button1)
        Me.TabPage1.Controls.Add(Me.TextBox1)
        Me.TabPage1.Controls.Add(Me.TextBox2)
        Me.TabPage1.Controls.Add(Me.TextBox3)
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.GroupBox3)
        Me.TabPage1.Controls.Add(Me.Label10)
        Me.TabPage1.Controls.Add(Me.Button5)
        Me.TabPage1.Controls.Add(Me.Button6)
        Me.TabPage1.Controls.Add(Me.Label11)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(492, 413)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Personalities"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.Location = New System.Drawing.Point(15, 140)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.TextBox1.Size = New System.Drawing.Size(196, 20)
        Me.TextBox1.TabIndex = 9
        '
        'TextBox2
        '
        Me.TextBox2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox2.Location = New System.Drawing.Point(15, 40)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.TextBox2.Size = New System.Drawing.Size(196, 20)
        Me.TextBox2.TabIndex = 1
        '
        'TextBox3
        '
        Me.TextBox3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox3.Location = New System.Drawing.Point(15, 90)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.TextBox3.Size = New System.Drawing.Size(196, 20)
        Me.TextBox3.TabIndex = 5
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(10, 120)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(136, 16)
        Me.Label7.TabIndex = 8
        Me.Label7.Text = "Additional Options"
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.ListBox1)
        Me.GroupBox3.Controls.Add(Me.ListBox2)
        Me.GroupBox3.Location = New System.Drawing.Point(6, 223)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(480, 184)
        Me.GroupBox3.TabIndex = 12
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Contents of Compiler Personality file"
        '
        'Label8
        '
        Me.Label8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label8.Location = New System.Drawing.Point(255, 24)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(120, 21)
        Me.Label8.TabIndex = 2
        Me.Label8.Text = "Macro Defines"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(6, 24)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(112, 16)
        Me.Label9.TabIndex = 0
        Me.Label9.Text = "Include Paths"
        '
        'ListBox1
        '
        Me.ListBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListBox1.HorizontalScrollbar = True
        Me.ListBox1.Location = New System.Drawing.Point(255, 48)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.ScrollAlwaysVisible = True
        Me.ListBox1.Size = New System.Drawing.Size(216, 108)
        Me.ListBox1.Sorted = True
        Me.ListBox1.TabIndex = 3
        '
        'ListBox2
        '
        Me.ListBox2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListBox2.HorizontalScrollbar = True
        Me.ListBox2.Location = New System.Drawing.Point(9, 48)
        Me.ListBox2.Name = "ListBox2"
        Me.ListBox2.ScrollAlwaysVisible = True
        Me.ListBox2.Size = New System.Drawing.Size(216, 108)
        Me.ListBox2.Sorted = True
        Me.ListBox2.TabIndex = 1
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(12, 21)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(136, 16)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "Compiler Personality"
        '
        'Button5
        '
        Me.Button5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button5.Location = New System.Drawing.Point(232, 37)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(56, 24)
        Me.Button5.TabIndex = 2
        Me.Button5.Text = "Select"
        '
        'Button6
        '
        Me.Button6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button6.Location = New System.Drawing.Point(232, 87)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(56, 24)
        Me.Button6.TabIndex = 6
        Me.Button6.Text = "Select"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(10, 70)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(136, 16)
        Me.Label11.TabIndex = 4
        Me.Label11.Text = "Message Personality"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.TextBox4)
        Me.TabPage2.Controls.Add(Me.TextBox5)
        Me.TabPage2.Controls.Add(Me.GroupBox4)
        Me.TabPage2.Controls.Add(Me.CheckBox1)
        Me.TabPage2.Controls.Add(Me.CheckBox2)
        Me.TabPage2.Controls.Add(Me.CheckBox3)
        Me.TabPage2.Controls.Add(Me.CheckBox4)
        Me.TabPage2.Controls.Add(Me.CheckBox5)
        Me.TabPage2.Controls.Add(Me.CheckBox6)
        Me.TabPage2.Controls.Add(Me.Label12)
        Me.TabPage2.Controls.Add(Me.Label13)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(492, 413)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Display"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TextBox4
        '
        Me.TextBox4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TextBox4.Location = New System.Drawing.Point(10, 241)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.TextBox4.Size = New System.Drawing.Size(192, 20)
        Me.TextBox4.TabIndex = 8
        '
        'TextBox5
        '
        Me.TextBox5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TextBox5.Location = New System.Drawing.Point(10, 295)
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.TextBox5.Size = New System.Drawing.Size(192, 20)
        Me.TextBox5.TabIndex = 10
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.RadioButton1)
        Me.GroupBox4.Controls.Add(Me.RadioButton2)
        Me.GroupBox4.Controls.Add(Me.RadioButton3)
        Me.GroupBox4.Location = New System.Drawing.Point(246, 6)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(216, 109)
        Me.GroupBox4.TabIndex = 6
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Default Report"
        '
        'RadioButton1
        '
        Me.RadioButton1.Location = New System.Drawing.Point(24, 80)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(168, 24)
        Me.RadioButton1.TabIndex = 2
        Me.RadioButton1.Text = "Messages in HTML Browser"
        '
        'RadioButton2
        '
        Me.RadioButton2.Location = New System.Drawing.Point(24, 50)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(184, 24)
        Me.RadioButton2.TabIndex = 1
        Me.RadioButton2.Text = "Messages in Message Browser"
        '
        'RadioButton3
        '
        Me.RadioButton3.Checked = True
        Me.RadioButton3.Location = New System.Drawing.Point(24, 20)
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Size = New System.Drawing.Size(184, 24)
        Me.RadioButton3.TabIndex = 0
        Me.RadioButton3.TabStop = True
        Me.RadioButton3.Text = "Messages in Visual Studio"
        '
        'CheckBox1
        '
        Me.CheckBox1.Location = New System.Drawing.Point(10, 80)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(200, 24)
        Me.CheckBox1.TabIndex = 2
        Me.CheckBox1.Text = "Include CMA in Project Analysis"
        '
        'CheckBox2
        '
        Me.CheckBox2.Location = New System.Drawing.Point(10, 110)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(200, 24)
        Me.CheckBox2.TabIndex = 3
        Me.CheckBox2.Text = "Display Inclusion History"
        '
        'CheckBox3
        '
        Me.CheckBox3.Location = New System.Drawing.Point(10, 140)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(200, 24)
        Me.CheckBox3.TabIndex = 4
        Me.CheckBox3.Text = "Analyse Header Files"
        '
        'CheckBox4
        '
        Me.CheckBox4.Location = New System.Drawing.Point(10, 20)
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Size = New System.Drawing.Size(160, 24)
        Me.CheckBox4.TabIndex = 0
        Me.CheckBox4.Text = "Display Header Warnings"
        '
        'CheckBox5
        '
        Me.CheckBox5.Checked = CType(reader.GetValue("CBDiagMode.Checked", GetType(System.Boolean)), Boolean)
        Me.CheckBox5.Location = New System.Drawing.Point(10, 50)
        Me.CheckBox5.Name = "CheckBox5"
        Me.CheckBox5.Size = New System.Drawing.Size(128, 24)
        Me.CheckBox5.TabIndex = 1
        Me.CheckBox5.Text = "Diagnostic Mode"
        '
        'CheckBox6
        '
        Me.CheckBox6.Location = New System.Drawing.Point(10, 170)
        Me.CheckBox6.Name = "CheckBox6"
        Me.CheckBox6.Size = New System.Drawing.Size(200, 24)
        Me.CheckBox6.TabIndex = 5
        Me.CheckBox6.Text = "Hide Macro Warnings"
        Me.CheckBox6.Visible = False
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(7, 222)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(136, 16)
        Me.Label12.TabIndex = 7
        Me.Label12.Text = "Source File Extensions"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(7, 276)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(136, 16)
        Me.Label13.TabIndex = 9
        Me.Label13.Text = "Header File Extensions"
        '
        'QAVSConfig
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(528, 551)
        Me.Controls.Add(Me.Options)
        Me.Controls.Add(Me.Button_Help)
        Me.Controls.Add(Me.Button_Cancel)
        Me.Controls.Add(Me.Button_OK)
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "QAVSConfig"
        Me.Text = "QA C/C++ VS Configuration"
        Me.Display.ResumeLayout(False)
        Me.Display.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.Personalities.ResumeLayout(False)
        Me.Personalities.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.Options.ResumeLayout(False)
        Me.Version.ResumeLayout(False)
        Me.QAVerGBox.ResumeLayout(False)
        Me.QAVerGBox.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Button_Help As System.Windows.Forms.Button
    Friend WithEvents Button_Cancel As System.Windows.Forms.Button
    Friend WithEvents Button_OK As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Display As System.Windows.Forms.TabPage
    Friend WithEvents TBSrcExt As System.Windows.Forms.TextBox
    Friend WithEvents TBHdrExt As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents RBHtml As System.Windows.Forms.RadioButton
    Friend WithEvents RBMsgBrw As System.Windows.Forms.RadioButton
    Friend WithEvents RBMsgVS As System.Windows.Forms.RadioButton
    Friend WithEvents CBCMA As System.Windows.Forms.CheckBox
    Friend WithEvents CBInclHst As System.Windows.Forms.CheckBox
    Friend WithEvents CBAnalyseHdr As System.Windows.Forms.CheckBox
    Friend WithEvents CBHdrWarning As System.Windows.Forms.CheckBox
    Friend WithEvents CBDiagMode As System.Windows.Forms.CheckBox
    Friend WithEvents HMWarnings As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Personalities As System.Windows.Forms.TabPage
    Friend WithEvents ButtonOutput As System.Windows.Forms.Button
    Friend WithEvents TBOutput As System.Windows.Forms.TextBox
    Friend WithEvents LBOutPath As System.Windows.Forms.Label
    Friend WithEvents BEAdd As System.Windows.Forms.Button
    Friend WithEvents BEMsg As System.Windows.Forms.Button
    Friend WithEvents BEComp As System.Windows.Forms.Button
    Friend WithEvents ButtonAdditionalVia As System.Windows.Forms.Button
    Friend WithEvents TBAdditionalVia As System.Windows.Forms.TextBox
    Friend WithEvents TBCompiler As System.Windows.Forms.TextBox
    Friend WithEvents TBMessage As System.Windows.Forms.TextBox
    Friend WithEvents LbAddVia As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents LBMacroDef As System.Windows.Forms.ListBox
    Friend WithEvents LBInclPath As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ButtonSelectC As System.Windows.Forms.Button
    Friend WithEvents ButtonSelectMsg As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Options As System.Windows.Forms.TabControl
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents ListBox2 As System.Windows.Forms.ListBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox5 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox6 As System.Windows.Forms.CheckBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents CBAnalyseAll As System.Windows.Forms.CheckBox
    Friend WithEvents CBAddOpt As System.Windows.Forms.CheckBox
    Friend WithEvents CBRepOutput As System.Windows.Forms.CheckBox
    Friend WithEvents Version As System.Windows.Forms.TabPage
    Friend WithEvents QAVerGBox As System.Windows.Forms.GroupBox
    Friend WithEvents QTDLabel As System.Windows.Forms.Label
    Friend WithEvents QVerLabel As System.Windows.Forms.Label
    Friend WithEvents QCBoxLabel As System.Windows.Forms.Label
    Friend WithEvents CBQAVer As System.Windows.Forms.ComboBox
    Friend WithEvents CBCompile As System.Windows.Forms.CheckBox
    Friend WithEvents CBBuildProject As System.Windows.Forms.CheckBox

End Class
