' Runs a settings dialog for one of two analysis products, QAC or QACPP, chosen on the command
' line. Init parses the arguments into the form's fields. The Load handler stops unless the
' product, the per-user config folder and the install path all came out non-empty; it then fills
' the controls through ConfigMyGet, which reads either a project file given with --pcf or the
' default qavs.cfg. Browse buttons only change text boxes, and Populate parses the compiler
' personality file into the include and macro lists. Nothing is written until OK, which saves
' every control, adjusts the other product's file and the version choice, then copies the result
' over the default qavs.cfg.
Imports System.IO
Imports VSCommonLib

Public Class QAVSConfig
    ''' <summary>
    ''' Single settings reader shared by ConfigMyGet and the OK handler; its DocumentName is
    ''' switched between files before each read, so callers must not assume which file it currently
    ''' points at.
    ''' </summary>
    Dim cfgSettings As New MySettings
    Dim product, QAConfigLoc, vsUserGuide As String
    ''' <summary>
    ''' These are Shared, so they keep their values across instances of the form in one process;
    ''' Init assigns usrCfgFile, cfgName and dllLoc only when their options appear on the command
    ''' line.
    ''' </summary>
    Shared prodPath, usrCfgFile, defSettingsFile, cfgFile, cfgName, dllLoc As String
    Private Sub Init()

        ' cmds(0) is the program itself, so the product is cmds(1) and the Visual Studio version
        ' is cmds(2); options are looked for from cmds(3) onward.
        Dim cmds() As String = Environment.GetCommandLineArgs()
        Dim usage As String = "Usage: ConfigurationQA <product>" + vbCrLf + _
                    "<VSVersion>  " + vbNewLine + _
                    "--pcf <ConfigurationFileName>" + vbNewLine + _
                    "--cfg <ConfigurationName>" + vbNewLine + _
                    "--path <[INSTALLDIR]>"
        Dim VSVer As String = ""
        ' Logging stays off while the dialog is open; the Cancel and OK handlers and the
        ' early-exit check in Load turn it back on.
        VsUtills.isLog = False
        If (cmds.Length < 2) Then
            MessageBox.Show(usage, My.Resources.vsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        Try
            ' Quotes and case are removed first, so "qac++" and QAC++ both become QACPP.
            product = cmds(1).Trim(ControlChars.Quote).ToUpperInvariant
            If product.Equals("QAC++") Then
                product = "QACPP"
            End If

            ' Clearing product here, and at the --path check below, is what makes Load close the
            ' form after Init returns.
            If Not (product.Equals("QAC") Or product.Equals("QACPP")) Then
                MessageBox.Show("Incorrect product name", My.Resources.vsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
                product = ""
                Return
            End If
            ' A missing version argument throws IndexOutOfRangeException here, which the Catch
            ' reports as a load failure.
            VSVer = cmds(2).Trim(ControlChars.Quote)
            VsUtills.VsVersion = VSVer
            VsUtills.ProductName = VSVer
            ' Any other version string leaves vsUserGuide unset, and the help button then gets only
            ' the folder.
            Select Case VSVer
                Case "2003"
                    vsUserGuide = My.Resources.usrGuide03
                Case "2005"
                    vsUserGuide = My.Resources.usrGuide05
                Case "2008"
                    vsUserGuide = My.Resources.usrGuide08
                Case "2010"
                    vsUserGuide = My.Resources.usrGuide10
            End Select
            If product.Equals("QAC") Then
                prodPath = VSObvitorEnv.getProductPath("QAC")
            Else
                prodPath = VSObvitorEnv.getProductPath("QACPP")
            End If
            ' An empty or nonexistent install folder stops the dialog before any settings are
            ' read.
            If String.IsNullOrEmpty(prodPath) Or Not Directory.Exists(prodPath) Then
                MessageBox.Show("Cannot find the installtion path for " + product + vbCrLf, _
                My.Resources.vsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
            ' The appended backslash lets file names such as qavs.cfg be added directly, and
            ' making this the current directory lets a relative --pcf path resolve against it.
            QAConfigLoc = VSObvitorEnv.GetUserAppFolder() + product + "\"
            Directory.SetCurrentDirectory(QAConfigLoc)
            Dim dir As String
            ' Each option consumes the following argument, and cnt += 1 skips over it; an option
            ' given last with no value throws and is reported by the Catch. Unknown arguments are
            ' ignored.
            For cnt As Integer = 3 To cmds.Length - 1
                Select Case cmds(cnt)
                    Case "--pcf"
                        usrCfgFile = cmds(cnt + 1).Trim(ControlChars.Quote)
                        cnt += 1
                        ' Only a path with a folder part changes the current directory; a bare
                        ' file name keeps QAConfigLoc as the base.
                        dir = Path.GetDirectoryName(usrCfgFile)
                        If Not String.IsNullOrEmpty(dir) Then
                            Directory.SetCurrentDirectory(dir)
                        End If
                    Case "--cfg"
                        ' cfgName is only used by the GetCompilerPersonality call in Load.
                        cfgName = cmds(cnt + 1).Trim()
                        cnt += 1
                    Case "--path"
                        dllLoc = cmds(cnt + 1).Trim()
                        cnt += 1
                    Case Else
                End Select
            Next
            ' --path is required because the user guide location and VSObvitorEnv.QADllLoc are
            ' both built from it.
            If String.IsNullOrEmpty(dllLoc) Then
                MessageBox.Show("--path option missing!" + vbCrLf + usage, _
                    My.Resources.vsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
                product = ""
                Return
            End If
            dllLoc = dllLoc.Trim(ControlChars.Quote)
            ' The help path is built as dllLoc + vsUserGuide, so the folder needs a trailing
            ' separator: "C:\Tools" becomes "C:\Tools\" before the user guide name is appended.
            If Not (dllLoc.EndsWith("\")) Then
                dllLoc += "\"
            End If
            VSObvitorEnv.QADllLoc = dllLoc
            ' The default settings file lives in the per-user product folder, for example
            ' ...\QAC\qavs.cfg.
            defSettingsFile = QAConfigLoc + "qavs.cfg"
        Catch ex As Exception
            MessageBox.Show("Cannot load Configuration dialog!" + vbCrLf + ex.Message, My.Resources.vsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
            VsUtills.isLog = True
            Return
        End Try
    End Sub
    ''' <summary>
    ''' Order matters: Init must set product, the file names and cfgName before any ConfigMyGet
    ''' read, and cfgFile must be chosen before the VsUtills readers that take it.
    ''' </summary>
    Private Sub ConfigurationQA_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        Init()

        If (String.IsNullOrEmpty(product) Or String.IsNullOrEmpty(QAConfigLoc) Or String.IsNullOrEmpty(prodPath)) Then
            VsUtills.isLog = True
            Me.Close()
            Return
        End If
        Try
            ' The HMWarnings option is shown only for QACPP; for QAC it is hidden and its saved
            ' value is not read.
            If product = "QACPP" Then
                Me.HMWarnings.Visible = True
                Me.HMWarnings.Checked = GetKeyValue("HMWarnings.Checked")
            Else
                Me.HMWarnings.Visible = False
            End If
            If String.IsNullOrEmpty(usrCfgFile) Then
                cfgFile = defSettingsFile
            Else
                cfgFile = usrCfgFile
            End If
            ' The compiler personality path comes from VsUtills rather than ConfigMyGet, using
            ' cfgFile and the --cfg name.
            Me.TBCompiler.Text = VsUtills.GetCompilerPersonality(product, "", cfgFile, True, False, cfgName)
            Me.TBMessage.Text = ConfigMyGet("TBMessage.Text")
            ' Setting this text fires TBAdditionalVia_TextChanged, which already enables or
            ' disables CBAddOpt.
            Me.TBAdditionalVia.Text = ConfigMyGet("TBAdditionalVia.Text")
            Me.TBOutput.Text = ConfigMyGet("TBOutputPath.Text")
            Me.RBHtml.Checked = GetKeyValue("RBHtml.Checked")
            Me.RBMsgBrw.Checked = GetKeyValue("RBMsgBrw.Checked")
            Me.RBMsgVS.Checked = GetKeyValue("RBMsgVS.Checked")
            Me.CBCompile.Checked = GetKeyValue("CBCompile.Checked")
            Me.CBBuildProject.Checked = GetKeyValue("CBBuildProject.Checked")
            Me.CBHdrWarning.Checked = GetKeyValue("CBHdrWarning.Checked")
            Me.CBDiagMode.Checked = GetKeyValue("CBDiagMode.Checked")
            Me.CBCMA.Checked = GetKeyValue("CBCMA.Checked")
            Me.CBInclHst.Checked = GetKeyValue("CBInclHst.Checked")
            Me.CBAddOpt.Checked = VsUtills.GetCBAddOptions(product, cfgFile)
            ' The check is repeated after CBAddOpt is loaded, because GetCBAddOptions can turn it
            ' on even when no via file is set, and TextChanged does not fire again.
            If String.IsNullOrEmpty(TBAdditionalVia.Text) Then
                Me.CBAddOpt.Checked = False
                Me.CBAddOpt.Enabled = False
            End If
            Me.CBRepOutput.Checked = VsUtills.GetCBRepOutput(product, cfgFile)
            Me.CBAnalyseHdr.Checked = VsUtills.IsAnalysingHdr(product, cfgFile)
            Me.CBAnalyseAll.Checked = VsUtills.IsAnalysingAll(product, cfgFile)
            ' The Analyse All caption differs by product; only the text changes, not the stored
            ' setting.
            If product.Equals("QACPP") Then
                Me.CBAnalyseAll.Text = My.Resources.QACPPAnalyseAll
            Else
                Me.CBAnalyseAll.Text = My.Resources.QACAnalyseAll
            End If
            Me.TBSrcExt.Text = ConfigMyGet("TBSrcExt.Text")
            Me.TBHdrExt.Text = ConfigMyGet("TBHdrExt.Text")
            Me.Text = ConfigMyGet("ConfigurationQA.Text")
            ' With a personality path, its include paths and macros are listed; with none, the
            ' lists are left untouched.
            If Not String.IsNullOrEmpty(Me.TBCompiler.Text) Then
                Me.Populate(VsUtills.EvaluatePath(Me.TBCompiler.Text, False))
            End If
            ' PopulateVersion runs last, so hiding RBHtml for newer versions happens after its
            ' saved Checked value was loaded.
            PopulateVersion()
        Catch ex As Exception
            MessageBox.Show("Cannot load configuration settings!" + vbCrLf + ex.ToString, _
            My.Resources.vsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Missing or empty values read as False; any other text must be True or False in any letter
    ''' case, since Convert.ToBoolean throws FormatException otherwise and the caller's Catch
    ''' handles it.
    ''' </summary>
    Private Function GetKeyValue(ByVal keyName As String) As Boolean
        Dim result As Boolean = False
        Dim value As String = Nothing
        value = ConfigMyGet(keyName)
        If String.IsNullOrEmpty(value) Then
            result = False
        Else
            result = Convert.ToBoolean(value)
        End If
        Return result
    End Function
    ''' <summary>
    ''' cfgSettings holds a single DocumentName, so every read first points it at the right file.
    ''' When the project read comes back empty and notFound is True, the value is taken from the
    ''' default file and written into the project file, and DocumentName is left on the project
    ''' file.
    ''' </summary>
    Private Function ConfigMyGet(ByVal keyName As String) As String
        Dim value As String = ""
        Dim notFound As Boolean = False
        ' notFound starts False and only the user-file read passes it in, so the fallback below
        ' can apply only when a --pcf file was given.
        If String.IsNullOrEmpty(usrCfgFile) Then
            cfgSettings.DocumentName = defSettingsFile
            value = cfgSettings.MyGet(keyName, False)
        Else
            cfgSettings.DocumentName = usrCfgFile
            value = cfgSettings.MyGet(keyName, notFound)
        End If

        If (String.IsNullOrEmpty(value) And notFound) Then
            cfgSettings.DocumentName = defSettingsFile
            value = cfgSettings.MyGet(keyName, False)
            cfgSettings.DocumentName = usrCfgFile
            ' Copying the default into the project file means the next read of this key finds it
            ' there.
            cfgSettings.MyPut(keyName, value)
        End If
        Return value
    End Function

    ''' <summary>
    ''' The dialog opens in the folder of the current personality, or in the product's personalities
    ''' folder when none is set.
    ''' </summary>
    Private Sub ButtonSelectC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectC.Click
        Dim dlgStream As Stream = Nothing
        Dim openFileDialog1 = New OpenFileDialog
        Try
            Dim initDIR As String
            Dim compPath As String = VsUtills.EvaluatePath(Me.TBCompiler.Text, False)
            If Not String.IsNullOrEmpty(compPath) Then
                initDIR = Path.GetDirectoryName(compPath)
            Else
                initDIR = prodPath + "\personalities"
            End If
            openFileDialog1.InitialDirectory = initDIR
            openFileDialog1.Filter = "Compiler Personality Files (*.p_c)|*.p_c|All files (*.*)|*.*"
            openFileDialog1.Multiselect = False
            openFileDialog1.RestoreDirectory = True
            openFileDialog1.CheckFileExists = True
            openFileDialog1.Title = "Select a Compiler Personality file"
            If (openFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                ' Opening the stream only checks that the chosen file can be read; it is closed at
                ' once and only the name is kept.
                dlgStream = openFileDialog1.OpenFile
                If Not (dlgStream Is Nothing) Then
                    Me.TBCompiler.Text = openFileDialog1.FileName
                    dlgStream.Close()
                End If

            End If
            ' Populate runs even when the dialog is cancelled, so the lists are rebuilt from
            ' whatever path the text box holds.
            If Not String.IsNullOrEmpty(Me.TBCompiler.Text) Then
                Me.Populate(VsUtills.EvaluatePath(Me.TBCompiler.Text, False))
            End If
        Catch ex As FileNotFoundException

        Catch ex As Exception
            ' FileNotFoundException is caught above with no message; every other error is shown
            ' here.
            MessageBox.Show("Wrong Product Path argument!" + vbCrLf + ex.ToString, _
                My.Resources.vsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as ButtonSelectC_Click, but for the message personality and with no list refresh.
    ''' </summary>
    Private Sub ButtonSelectMsg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectMsg.Click
        Dim dlgStream As Stream = Nothing
        Dim openFileDialog1 = New OpenFileDialog
        Try
            Dim initDIR As String
            Dim msgPath As String = VsUtills.EvaluatePath(Me.TBMessage.Text, False)
            If Not String.IsNullOrEmpty(msgPath) Then
                initDIR = Path.GetDirectoryName(msgPath)
            Else
                initDIR = prodPath + "\personalities"
            End If
            openFileDialog1.InitialDirectory = initDIR
            openFileDialog1.Filter = "Message Personality Files (*.p_s)|*.p_s|All files (*.*)|*.*"
            openFileDialog1.Multiselect = False
            openFileDialog1.RestoreDirectory = True
            openFileDialog1.CheckFileExists = True
            openFileDialog1.Title = "Select a Message Personality file"
            If (openFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                dlgStream = openFileDialog1.OpenFile
                If Not (dlgStream Is Nothing) Then
                    Me.TBMessage.Text = openFileDialog1.FileName
                    dlgStream.Close()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Wrong Product Path argument!" + vbCrLf + ex.ToString, _
                My.Resources.vsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every control to the project file or, without --pcf, to the default qavs.cfg, then
    ''' updates the other product's file, the product-wide header and analyse-all settings and the
    ''' version choice, and finally mirrors the result into the default file. The dialog closes only
    ''' if all of this succeeds.
    ''' </summary>
    Private Sub Button_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_OK.Click
        Dim userCfgFilePath As String
        Dim defCfgFileObvitor As String
        Dim qacppCfgFile As String
        Dim _msg As String
        Dim qaCfgFile As String
        Dim folderPath As String
        Dim fileName As String
        Try

            'save qavs.cfg
            If String.IsNullOrEmpty(usrCfgFile) Then
                userCfgFilePath = QAConfigLoc + "qavs.cfg"
            Else
                userCfgFilePath = usrCfgFile
            End If

            'save the options filled in
            _msg = cfgSettings.Save_Config_Parameter("TBCompiler.Text", TBCompiler.Text, userCfgFilePath)
            _msg = cfgSettings.Save_Config_Parameter("TBMessage.Text", TBMessage.Text, userCfgFilePath)
            _msg = cfgSettings.Save_Config_Parameter("TBOutputPath.Text", TBOutput.Text, userCfgFilePath)
            _msg = cfgSettings.Save_Config_Parameter("RBHtml.Checked", Me.RBHtml.Checked, userCfgFilePath)
            _msg = cfgSettings.Save_Config_Parameter("RBMsgBrw.Checked", Me.RBMsgBrw.Checked, userCfgFilePath)
            _msg = cfgSettings.Save_Config_Parameter("RBMsgVS.Checked", Me.RBMsgVS.Checked, userCfgFilePath)
            _msg = cfgSettings.Save_Config_Parameter("CBDiagMode.Checked", Me.CBDiagMode.Checked, userCfgFilePath)
            _msg = cfgSettings.Save_Config_Parameter("CBHdrWarning.Checked", Me.CBHdrWarning.Checked, userCfgFilePath)
            _msg = cfgSettings.Save_Config_Parameter("CBCMA.Checked", Me.CBCMA.Checked, userCfgFilePath)
            _msg = cfgSettings.Save_Config_Parameter("CBInclHst.Checked", Me.CBInclHst.Checked, userCfgFilePath)
            _msg = cfgSettings.Save_Config_Parameter("HMWarnings.Checked", Me.HMWarnings.Checked, userCfgFilePath)
            _msg = cfgSettings.Save_Config_Parameter("CBAddOpt.Checked", Me.CBAddOpt.Checked, userCfgFilePath)
            _msg = cfgSettings.Save_Config_Parameter("CBRepOutput.Checked", Me.CBRepOutput.Checked, userCfgFilePath)
            _msg = cfgSettings.Save_Config_Parameter("CBCompile.Checked", Me.CBCompile.Checked, userCfgFilePath)
            _msg = cfgSettings.Save_Config_Parameter("CBBuildProject.Checked", Me.CBBuildProject.Checked, userCfgFilePath)
            _msg = cfgSettings.Save_Config_Parameter("CBAnalyseHdr.Checked", Me.CBAnalyseHdr.Checked, userCfgFilePath)
            _msg = cfgSettings.Save_Config_Parameter("CBAnalyseAll.Checked", Me.CBAnalyseAll.Checked, userCfgFilePath)
            _msg = cfgSettings.Save_Config_Parameter("TBSrcExt.Text", Me.TBSrcExt.Text, userCfgFilePath)
            _msg = cfgSettings.Save_Config_Parameter("TBHdrExt.Text", Me.TBHdrExt.Text, userCfgFilePath)
            _msg = cfgSettings.Save_Config_Parameter("TBAdditionalVia.Text", Me.TBAdditionalVia.Text, userCfgFilePath)
            ' The extra "set" key is written along with the controls; nothing in this form reads
            ' it.
            _msg = cfgSettings.Save_Config_Parameter("set", "set", userCfgFilePath)

            'save qac/qavs.cfg or qacpp/qavs.cfg
            If product.Equals("QAC") Then
                defCfgFileObvitor = VSObvitorEnv.GetUserAppFolder() + "QACPP\qavs.cfg"
            Else
                defCfgFileObvitor = VSObvitorEnv.GetUserAppFolder() + "QAC\qavs.cfg"
            End If
            qaCfgFile = ""
            qacppCfgFile = ""
            ' A sibling file with the same base name and the other extension replaces that default
            ' when it exists. For example, C:\p\a.QACsettings pairs with C:\p\a.QACPPsettings.
            If Not String.IsNullOrEmpty(usrCfgFile) Then
                ' GetFullPath makes a relative --pcf name absolute against the current directory
                ' Init set, and TrimEnd followed by one backslash gives a folder ending in exactly
                ' one separator.
                folderPath = Path.GetDirectoryName(Path.GetFullPath(usrCfgFile)).TrimEnd("\") + "\"
                fileName = Path.GetFileNameWithoutExtension(usrCfgFile)
                qaCfgFile = folderPath + fileName + ".QACsettings"
                qacppCfgFile = folderPath + fileName + ".QACPPsettings"

                'check if a qacpp/qac settings exists
                Dim siblingCfgFile As String
                siblingCfgFile = ""
                ' The extension test ignores case; any extension other than .qacsettings is
                ' treated as the QAC++ side, so its sibling is the .QACsettings file.
                If Path.GetExtension(usrCfgFile).ToLowerInvariant.Equals(".qacsettings") Then
                    siblingCfgFile = qacppCfgFile
                Else
                    siblingCfgFile = qaCfgFile
                End If
                If (File.Exists(siblingCfgFile)) Then
                    defCfgFileObvitor = siblingCfgFile
                End If
            End If

            Dim msgCfgSettings As New MySettings
            msgCfgSettings.DocumentName = defCfgFileObvitor
            ' Turning an analyse option on for this product writes False for it into the other
            ' product's file, so this dialog leaves it switched off there.
            If CBAnalyseHdr.Checked Then
                VsUtills.SaveProductHeaders(product.ToUpperInvariant)
                _msg = msgCfgSettings.Save_Config_Parameter("CBAnalyseHdr.Checked", Not Me.CBAnalyseHdr.Checked, defCfgFileObvitor)
            End If
            If CBAnalyseAll.Checked Then
                VsUtills.SaveProductAnalyseAll(product.ToUpperInvariant)
                _msg = msgCfgSettings.Save_Config_Parameter("CBAnalyseAll.Checked", Not Me.CBAnalyseAll.Checked, defCfgFileObvitor)
            End If

            'save QAC.PRODUCTHEADER / QAC++.PRODUCTHEADER
            If Not VsUtills.IsAnalysingHdr("QAC", userCfgFilePath) And Not VsUtills.IsAnalysingHdr("QACPP", userCfgFilePath) Then
                VsUtills.SaveProductHeaders("")
            End If

            'save QAC.ANALYSEALL / QACPP.ANALYSEALL
            If Not String.IsNullOrEmpty(qaCfgFile) And Not String.IsNullOrEmpty(qaCfgFile) Then
                If Not VsUtills.IsAnalysingAll("QAC", qaCfgFile) And Not VsUtills.IsAnalysingAll("QACPP", qacppCfgFile) Then
                    VsUtills.SaveProductAnalyseAll("")
                End If
            End If
            ' SaveVersion runs after the settings files are written.
            SaveVersion()


            ' qaCfgFile is reused for the default file; copying with overwrite keeps the default
            ' qavs.cfg equal to the project file just saved. Without --pcf the two paths are built
            ' the same way, match, and no copy is made.
            qaCfgFile = QAConfigLoc + "qavs.cfg"
            If Not userCfgFilePath.Equals(qaCfgFile) Then
                File.Copy(userCfgFilePath, qaCfgFile, True)
            End If
            Me.Close()
        Catch ex As Exception
            MessageBox.Show("Cannot save configuration!" + vbCrLf + ex.ToString, _
            My.Resources.vsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' isLog is restored whether saving succeeded or failed, though on failure the dialog stays
        ' open.
        VsUtills.isLog = True
    End Sub

    ''' <summary>
    ''' Closes without saving anything; all writes happen in Button_OK_Click.
    ''' </summary>
    Private Sub Button_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Cancel.Click
        VsUtills.isLog = True
        Me.Close()
    End Sub

    Private Sub Button_Help_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Help.Click
        ' The path is quoted so that spaces in the install folder survive when the shell opens the
        ' user guide with its associated viewer.
        Dim strHelp As String = """" + dllLoc + vsUserGuide + """"
        Try
            System.Diagnostics.Process.Start(strHelp)
        Catch ex As Exception
            MessageBox.Show("Wrong Product Path argument!" + vbCrLf + ex.ToString, _
            My.Resources.vsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Reads a personality file line by line and fills the include and macro lists from its
    ''' switches; Load and ButtonSelectC_Click both call it with a path already expanded by
    ''' EvaluatePath.
    ''' </summary>
    Public Sub Populate(ByVal fileName As String)


        Dim file_config As StreamReader = Nothing
        Try
            file_config = New StreamReader(fileName)
            Me.LBMacroDef.Items.Clear()
            Me.LBInclPath.Items.Clear()
            ' Sorting is turned off so the lists keep the file's order.
            Me.LBMacroDef.Sorted = False
            Me.LBInclPath.Sorted = False
            Dim line As String = file_config.ReadLine()
            While (line IsNot Nothing)
                ' Lines are lowercased before matching, so switches match in any case and include
                ' paths are listed in lowercase; macros are uppercased again when added.
                line = line.ToLower
                If Not String.IsNullOrEmpty(line) Then
                    Dim delim() As String = Nothing
                    ' Splitting on the double quote puts the switch in delim(0) and the quoted
                    ' value in delim(1): -i "C:\Inc" gives "-i " and "c:\inc". A matching switch
                    ' with nothing after it makes delim(1) throw, which ends the read through the
                    ' general Catch with the lists partly filled.
                    delim = line.Split(ControlChars.Quote)
                    If product = "QAC" Then
                        If (delim(0).Trim() = "-i") Then
                            Me.LBInclPath.Items.Add(delim(1))
                        End If
                        If (delim(0).Trim() = "-d") Then
                            Me.LBMacroDef.Items.Add(delim(1).ToUpperInvariant)
                        End If
                    Else
                        If (delim(0).Trim() = "-si") Or (delim(0).Trim() = "-systeminclude") Then
                            Me.LBInclPath.Items.Add(delim(1))
                        End If

                        If (delim(0).Trim() = "-sd") Or (delim(0).Trim() = "-systemdefine") Then
                            Me.LBMacroDef.Items.Add(delim(1).ToUpperInvariant)
                        Else
                            'solve the problem of qac reinstall
                            Dim s As String = "-sd", s1 As String = "-systemdefine"
                            If (line.StartsWith(s) And Not line.StartsWith("-sdep")) Then
                                Me.LBMacroDef.Items.Add(line.Substring(s.Length))  'for qac reinstall
                            End If
                            If line.StartsWith(s1) Then
                                Me.LBMacroDef.Items.Add(line.Substring(s1.Length))  'for qac reinstall
                            End If
                        End If

                    End If
                End If
                line = file_config.ReadLine
            End While
        Catch ex As FileNotFoundException
            MessageBox.Show("File Not Found!", My.Resources.vsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
            LogFile.WriteLog("QAConfig->Populate: " + ex.ToString())
        Catch ex As Exception
            MessageBox.Show("Error reading compiler personality!", My.Resources.vsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
            LogFile.WriteLog("QAConfig->Populate: " + ex.ToString())
        Finally
            If file_config IsNot Nothing Then
                file_config.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Opens the expanded personality path in the write program; the path is quoted so that spaces
    ''' survive as one argument.
    ''' </summary>
    Private Sub BEComp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BEComp.Click
        Dim compiler As String = Me.TBCompiler.Text
        compiler = VsUtills.EvaluatePath(compiler, False)
        Try
            System.Diagnostics.Process.Start("write", """" + compiler + """")
        Catch ex As Exception
            MessageBox.Show("Wrong Product Path argument!" + vbCrLf + ex.ToString, _
            My.Resources.vsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Same as BEComp_Click, for the message personality file.
    ''' </summary>
    Private Sub BEMsg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BEMsg.Click
        Dim messageF As String = Me.TBMessage.Text
        messageF = VsUtills.EvaluatePath(messageF, False)
        Try
            System.Diagnostics.Process.Start("write", """" + messageF + """")
        Catch ex As Exception
            MessageBox.Show("Wrong Product Path argument!" + vbCrLf + ex.ToString, _
                My.Resources.vsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Same as BEComp_Click, for the additional options via file.
    ''' </summary>
    Private Sub BEAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BEAdd.Click
        Dim addOptPath As String = Me.TBAdditionalVia.Text
        addOptPath = VsUtills.EvaluatePath(addOptPath, False)
        Try
            System.Diagnostics.Process.Start("write", """" + addOptPath + """")
        Catch ex As Exception
            MessageBox.Show("Wrong Product Path argument!" + vbCrLf + ex.ToString, _
                My.Resources.vsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' When no via file is set, the dialog falls back to the per-user product folder rather than
    ''' the install folder.
    ''' </summary>
    Private Sub ButtonAdditionalVia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAdditionalVia.Click
        Dim dlgStream As Stream = Nothing
        Dim openFileDialog1 = New OpenFileDialog
        Try
            Dim initialDIR As String
            Dim addOptPath As String = VsUtills.EvaluatePath(Me.TBAdditionalVia.Text, False)
            If Not String.IsNullOrEmpty(addOptPath) Then
                initialDIR = Path.GetDirectoryName(addOptPath)
            Else
                initialDIR = QAConfigLoc
            End If

            openFileDialog1.InitialDirectory = initialDIR
            openFileDialog1.Filter = "Via Files (*.via)|*.via|All files (*.*)|*.*"
            openFileDialog1.Multiselect = False
            openFileDialog1.RestoreDirectory = True
            openFileDialog1.CheckFileExists = True
            openFileDialog1.Title = "Select an Additional Options File"
            If (openFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                dlgStream = openFileDialog1.OpenFile
                If Not (dlgStream Is Nothing) Then
                    Me.TBAdditionalVia.Text = openFileDialog1.FileName
                    dlgStream.Close()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Wrong Product Path argument!" + vbCrLf + ex.ToString, _
            My.Resources.vsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Starts at the full form of the current output path or, when that is empty, at the folder
    ''' VsUtills.GetOutputDir gives for the product.
    ''' </summary>
    Private Sub ButtonOutput_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOutput.Click
        Dim outputFolderDialog = New FolderBrowserDialog
        Try
            outputFolderDialog.Description = "Select a directory for QA analysis output"
            Dim defOutDir As String
            Dim outPath As String = Me.TBOutput.Text
            outPath = VsUtills.EvaluatePath(outPath, False)
            If Not String.IsNullOrEmpty(outPath) Then
                defOutDir = Path.GetFullPath(outPath)
            Else
                defOutDir = VsUtills.GetOutputDir(product, "", False)
            End If
            outputFolderDialog.SelectedPath = defOutDir
            ' The text box changes only when a different folder is chosen, so a relative path
            ' typed earlier survives if the user confirms the suggested folder.
            If (outputFolderDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK AndAlso Not defOutDir.Equals(outputFolderDialog.SelectedPath)) Then
                Me.TBOutput.Text = outputFolderDialog.SelectedPath
            End If
        Catch ex As Exception
            MessageBox.Show("Cannot select Folder" + vbCrLf + ex.ToString, _
            My.Resources.vsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub


    ''' <summary>
    ''' Writes the chosen version and its install path to both the user application file and the
    ''' add-in init file, but only when either differs from the current version or path.
    ''' </summary>
    Private Sub SaveVersion()
        Dim userCfg As New MySettings
        Dim userAppCfgFile As String = VSObvitorEnv.GetUserAppFile
        Dim userProductCfg As New MySettings
        Dim userAppProductCfgFile As String = VSObvitorEnv.GetAddinInitFile()

        Licence.ReleaseFlexLM(False, False)
        If product.Equals("QAC") Then
            Dim qacPath, paramPath As String
            Dim qacVersion As String = VSObvitorEnv.Get_QACVersion
            qacPath = VSObvitorEnv.getProductPath("QAC")
            paramPath = VSObvitorEnv.GetPathFromVer("QAC", CBQAVer.Text)
            ' Or evaluates both comparisons, so a change in either the version text or the path it
            ' maps to triggers all four writes.
            If (Not qacVersion.Equals(CBQAVer.Text)) Or (Not qacPath.Equals(paramPath)) Then
                userCfg.Save_Config_Parameter("QACVersion", CBQAVer.Text, userAppCfgFile)
                userCfg.Save_Config_Parameter("QACPath", paramPath, userAppCfgFile)
                userProductCfg.Save_Config_Parameter("QACVersion", CBQAVer.Text, userAppProductCfgFile)
                userProductCfg.Save_Config_Parameter("QACPath", paramPath, userAppProductCfgFile)
            End If
        Else
            Dim qacppPath, paramPath As String
            Dim qacppVer As String = VSObvitorEnv.Get_QACPPVersion
            qacppPath = VSObvitorEnv.getProductPath("QACPP")
            paramPath = VSObvitorEnv.GetPathFromVer("QACPP", CBQAVer.Text)
            If (Not qacppVer.Equals(CBQAVer.Text)) Or (Not qacppPath.Equals(paramPath)) Then
                ' Key names must stay exactly as written: the version key uses QAC++ and the path
                ' key uses QACPP.
                userCfg.Save_Config_Parameter("QAC++Version", CBQAVer.Text, userAppCfgFile)
                userCfg.Save_Config_Parameter("QACPPPath", paramPath, userAppCfgFile)
                userProductCfg.Save_Config_Parameter("QAC++Version", CBQAVer.Text, userAppProductCfgFile)
                userProductCfg.Save_Config_Parameter("QACPPPath", paramPath, userAppProductCfgFile)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the version combo with the versions VSObvitorEnv lists for the product, selects the
    ''' current one and shows its path.
    ''' </summary>
    Private Sub PopulateVersion()
        Dim instVerList As ArrayList
        Dim count As Integer
        If product.ToUpperInvariant.Equals("QAC") Then
            Me.QAVerGBox.Text = My.Resources.sQCGBox
            Me.QCBoxLabel.Text = My.Resources.sQCCBLabel
        Else
            Me.QAVerGBox.Text = My.Resources.sQPGBox
            Me.QCBoxLabel.Text = My.Resources.sQPCBLabel
        End If
        instVerList = VSObvitorEnv.GetListKeys(product)
        Me.CBQAVer.BeginUpdate()
        For count = 0 To instVerList.Count - 1
            Me.CBQAVer.Items.Add(instVerList(count))
        Next
        Me.CBQAVer.EndUpdate()
        If product.Equals("QAC") Then
            Me.CBQAVer.Text = VSObvitorEnv.Get_QACVersion
            Me.QTDLabel.Text = VSObvitorEnv.getProductPath("QAC")
            Me.QVerLabel.Text = "QA C " + Me.CBQAVer.Text
            ' The test compares text, not numbers: "9.0" is at or above "8.0" and hides RBHtml,
            ' while "7.2" leaves it visible. Unlike SetVisibleForRBHtml, this does not move a
            ' checked RBHtml to RBMsgVS.
            If Me.CBQAVer.Text.CompareTo("8.0") >= 0 Then
                Me.RBHtml.Visible = False
            End If
        Else
            Me.CBQAVer.Text = VSObvitorEnv.Get_QACPPVersion
            Me.QTDLabel.Text = VSObvitorEnv.getProductPath("QACPP")
            Me.QVerLabel.Text = "QA C++ " + Me.CBQAVer.Text
            If Me.CBQAVer.Text.CompareTo("3.0") >= 0 Then
                Me.RBHtml.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Choosing another version updates the shown path for that version and reapplies the RBHtml
    ''' rule with the same thresholds as PopulateVersion; nothing is saved until OK.
    ''' </summary>
    Private Sub CBQAVer_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBQAVer.SelectedIndexChanged
        If product.Equals("QAC") Then
            Me.QTDLabel.Text = VSObvitorEnv.GetPathFromVer("QAC", CBQAVer.Text)
            Me.QVerLabel.Text = "QA C " + Me.CBQAVer.Text
            SetVisibleForRBHtml("8.0")
        Else
            Me.QTDLabel.Text = VSObvitorEnv.GetPathFromVer("QACPP", CBQAVer.Text)
            Me.QVerLabel.Text = "QA C++ " + Me.CBQAVer.Text
            SetVisibleForRBHtml("3.0")
        End If
    End Sub
    ''' <summary>
    ''' When RBHtml is hidden while selected, the choice moves to RBMsgVS so the hidden option is
    ''' not left selected.
    ''' </summary>
    Private Sub SetVisibleForRBHtml(ByVal ver As String)
        If (CBQAVer.Text.CompareTo(ver) >= 0) Then
            Me.RBHtml.Visible = False
            If Me.RBHtml.Checked Then
                Me.RBMsgVS.Checked = True
                Me.RBHtml.Checked = False
            End If
        Else
            Me.RBHtml.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Keeps CBAddOpt usable only while a via file is named; clearing the path also clears the
    ''' check.
    ''' </summary>
    Private Sub TBAdditionalVia_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TBAdditionalVia.TextChanged
        If Not (String.IsNullOrEmpty(TBAdditionalVia.Text)) Then
            Me.CBAddOpt.Enabled = True
        Else
            Me.CBAddOpt.Enabled = False
            Me.CBAddOpt.Checked = False
        End If
    End Sub
End Class
