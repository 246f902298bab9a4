' Provides Shared helpers for a Visual Studio add-in that runs analysis products keyed "QAC" and
' "QACPP": it finds the active project, configuration and selection, decides which product
' applies, reads and writes per-product option files, builds analyser command-line options and via
' files, and prepares the user profile folders. State is held in Shared fields set once by the
' host. dteAddin must be set before the IDE lookups, and VsVersion and VsMessage before anything
' that depends on the version or shows a message box. Most option getters resolve their settings
' file through VCProjectUserSettings. On first use that method creates a per-project file from the
' user's qavs.cfg and then synchronises the compiler personality in it, so many reads also write
' files. SetUserProfile fills the user folder from the install folder, then calls
' CheckProductsInstalled and SetPersDefault to seed defaults.
Imports System.Xml
Imports Microsoft.VisualStudio.VCProjectEngine
Imports EnvDTE
Imports EnvDTE80
Imports System.Reflection
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.VisualStudio.Shell.Interop
Imports Microsoft.VisualStudio.OLE.Interop
Imports Microsoft.VisualStudio.CommandBars


Public Class VsUtills

    ''' <summary>
    ''' Set and returned only through LogFileName; nothing in this class writes through it, because
    ''' logging here goes through LogFile.WriteLog.
    ''' </summary>
    Private Shared logFileWriter As StreamWriter
    ''' <summary>
    ''' Backing field of dteAddin. Documents, Solution, SelectedItems and StatusBar are all read
    ''' through it. It must be set before those calls; only GetVCProjByName tests it for Nothing and
    ''' has another path.
    ''' </summary>
    Private Shared dteAdd As DTE2
    Private Shared dteInstance As AddIn
    Private Shared cmd As Command
    Public Shared isLog As Boolean = True

    ''' <summary>
    ''' Raw version key stored by VsVersion. GetCompilerPersonality and GetConfigTitle compare it
    ''' with literal keys, and isVCProject and GetIncludeDirProject compare it with
    ''' My.Resources.vs10. While it is empty, none of those cases match.
    ''' </summary>
    Private Shared vs As String = ""
    Private Shared prodName As String = ""
    ''' <summary>
    ''' Holds resource text, not the key: the VsMessage setter translates the key before storing it,
    ''' and the getter returns the translation.
    ''' </summary>
    Private Shared msg As String = ""
    Private Shared cmpAsProp As String = ""
    ''' <summary>
    ''' Holds the class name that GetVCProjByName passes to CreateObject when no DTE is available.
    ''' </summary>
    Private Shared strVCProjEngine As String = ""


    '   get product version
    Public Shared Property VsVersion() As String
        Get
            Return vs
        End Get
        Set(ByVal Value As String)
            vs = Value
        End Set

    End Property

    '   get product name for message box
    Public Shared Property VsMessage() As String
        Get
            Return msg
        End Get
        Set(ByVal Value As String)
            ' Only the four known version keys change the title. Any other value leaves the
            ' previous text, because there is no Case Else. So after setting a key, reading the
            ' property returns the mapped resource string, not the key.
            Select Case Value
                Case "2003"
                    msg = My.Resources.sMsg03
                Case "2005"
                    msg = My.Resources.sMsg05
                Case "2008"
                    msg = My.Resources.sMsg08
                Case "2010"
                    msg = My.Resources.sMsg10
            End Select
        End Set

    End Property

    '   get product name for project menu strings
    Public Shared Property ProductName() As String
        Get
            Return prodName
        End Get
        Set(ByVal Value As String)
            ' Same mapping as VsMessage but into the product-name resources; an unknown key leaves
            ' the previous name in place.
            Select Case Value
                Case "2003"
                    prodName = My.Resources.prodName03
                Case "2005"
                    prodName = My.Resources.prodName05
                Case "2008"
                    prodName = My.Resources.prodName08
                Case "2010"
                    prodName = My.Resources.prodName10
            End Select
        End Set

    End Property
    

    Public Shared Property myDTECommand() As Command
        Get
            Return cmd
        End Get
        Set(ByVal Value As Command)
            cmd = Value
        End Set

    End Property

    Public Shared Property dteAddin() As DTE2
        Get
            Return dteAdd
        End Get
        Set(ByVal Value As DTE2)
            dteAdd = Value
        End Set

    End Property

    Public Shared Property dteInst() As AddIn
        Get
            Return dteInstance
        End Get
        Set(ByVal Value As AddIn)
            dteInstance = Value
        End Set

    End Property

    '   set and get for log file
    Public Shared Property LogFileName() As StreamWriter
        Get
            Return logFileWriter
        End Get
        Set(ByVal Value As StreamWriter)
            logFileWriter = Value
        End Set
    End Property

    Public Shared Property CompileAsProp() As String
        Get
            Return cmpAsProp
        End Get
        Set(ByVal Value As String)
            ' Written by GetProduct only when a file-level Compile As differs from the project
            ' level, for example "compileAsCPlusPlus" on a .c file in a C project.
            cmpAsProp = Value
        End Set

    End Property

    Public Shared Property VCProjEngineObj() As String
        Get
            Return strVCProjEngine
        End Get
        Set(ByVal Value As String)
            ' Only three keys are mapped here. With any other key the stored name stays as it was,
            ' empty at first, and the CreateObject call in GetVCProjByName fails into its outer
            ' handler, which logs it.
            Select Case Value
                Case "2005"
                    strVCProjEngine = My.Resources.vcprojengine05
                Case "2008"
                    strVCProjEngine = My.Resources.vcprojengine08
                Case "2010"
                    strVCProjEngine = My.Resources.vcprojengine10
            End Select
        End Set
    End Property

    '*************************************Toolbar**************************************
    ' Save all currently open and unsaved documents
    Public Shared Sub SaveOpenDocuments()
        ' The DTE Documents collection is 1-based, so the loop runs from 1 to Count inclusive.
        For count As Integer = 1 To dteAddin.Documents.Count

            Dim doc As Document = dteAddin.Documents.Item(count)

            ' The first unsaved document ends the loop. One prompt covers every open document, Yes
            ' saves them all with SaveAll, and either answer returns before the log line. The log
            ' line is reached only when every document was already saved.
            If (Not (doc.Saved)) Then

                ' The message box title comes from VsMessage, so that property should be set
                ' beforehand or the title is empty.
                If (System.Windows.Forms.MessageBox.Show( _
                   "Some files have been changed. Do you want to save them?", VsMessage, _
                   System.Windows.Forms.MessageBoxButtons.YesNo, _
                   System.Windows.Forms.MessageBoxIcon.Question) = _
                   System.Windows.Forms.DialogResult.Yes) Then

                    dteAddin.Documents.SaveAll()
                    Exit Sub

                End If

                Exit Sub

            End If

        Next

        LogFile.WriteLog("Saved open documents.")

    End Sub


    Public Shared Sub SaveSolutionProjects()

        Try

            Dim prj As EnvDTE.Project
            Dim sol As EnvDTE.Solution = dteAddin.Solution
            ' Only top-level solution projects are visited. A VC project inside a solution folder
            ' is not reached here, unlike the recursive search in GetActiveVCProject and
            ' GetVCProjByName.
            For Each prj In sol.Projects

                If isVCProject(prj) Then

                    Dim fiProj As New FileInfo(prj.FullName)
                    Dim ReadOnlyProj As Boolean = fiProj.IsReadOnly

                    ' A project is saved only when it is dirty and its project file is writable.
                    ' The non-short-circuit And is harmless because both operands are
                    ' already-computed Booleans.
                    If ((Not prj.Saved) And (Not ReadOnlyProj)) Then
                        ' The File.SaveAll command writes the open documents first, then prj.Save
                        ' writes the project file itself. The command runs once for every dirty,
                        ' writable VC project found.
                        dteAddin.ExecuteCommand("File.SaveAll", "")
                        prj.Save()
                        LogFile.WriteLog("Saved project.")

                    End If
                End If

            Next

        Catch ex As Exception
            LogFile.WriteLog(ex.ToString)
            System.Windows.Forms.MessageBox.Show(ex.ToString, VsMessage, _
            System.Windows.Forms.MessageBoxButtons.OK, _
            System.Windows.Forms.MessageBoxIcon.Error)

        End Try

    End Sub

    '****************************************Config Dialog****************************************
    '           Create argument for Compiler
    '   Returns the user option for Display Messages
    Public Shared Function GetModeView(ByVal product As String, Optional ByVal vcprojName As String = "") As String

        ' The settings file comes from VCProjectUserSettings, so this call may create the
        ' per-project settings file for the given or active project.
        Dim settings As New VSCommonLib.MySettings()
        Dim modeVw As String = Nothing

        Try

            LogFile.WriteLog("ModeView: " + product)

            If Not String.IsNullOrEmpty(product) Then

                settings.DocumentName = VCProjectUserSettings(vcprojName, product)

                ' The three radio-button states are tested in order and the first True wins. If
                ' none is checked, or the product is empty, the result stays Nothing. Text that
                ' does not convert to Boolean throws into the handler, which shows an error box
                ' and also returns Nothing.
                If (CType(settings.MyGet("RBMsgBrw.Checked"), Boolean)) Then
                    modeVw = " -view "

                ElseIf (CType(settings.MyGet("RBMsgVS.Checked"), Boolean)) Then
                    modeVw = " -disp "

                ElseIf (CType(settings.MyGet("RBHtml.Checked"), Boolean)) Then
                    modeVw = " -pdspd "

                End If

            End If

        Catch ex As Exception
            LogFile.WriteLog(ex.ToString)
            System.Windows.Forms.MessageBox.Show(ex.ToString, VsMessage, _
             System.Windows.Forms.MessageBoxButtons.OK, _
             System.Windows.Forms.MessageBoxIcon.Error)
            Return Nothing

        End Try

        Return modeVw

    End Function

    '   Returns the user options for Compiler Options and Header Warnings
    Public Shared Function UserOptionsVia(ByVal product As String, _
                        Optional ByVal prjOptions As Boolean = False) As String
        Dim sw As StreamWriter
        Dim fileRes As String = ""
        Dim strPrjCnvPers As String = ""
        Dim settings As New VSCommonLib.MySettings()
        ' Fixed paths under the user application folder, so every call rewrites the same via file.
        ' The second path is handed to GenerateProject.GetPrjConvArgs and then referenced from the
        ' via file.
        Dim fileName As String = VSCommonLib.VSObvitorEnv.GetUserAppFolder + "Temp\_QAConfigVS.temp.via"
        Dim fileNamePrjCnv = VSCommonLib.VSObvitorEnv.GetUserAppFolder & "Temp\_qavs.temp.p_a"

        Try

            LogFile.WriteLog("UserOptionsVia: " + product)

            If Not String.IsNullOrEmpty(product) Then

                Dim hdr_warn_opt As String = ""
                Dim diag_mode_opt As String = ""
                Dim prj_opt As String = ""
                Dim messPers As String = ""
                Dim addOptsVia As String = ""
                Dim msgwarn_opt As String = ""
                Dim strCmpPers As String = ""

                Dim cfgFile As String
                Dim vcprojName As String = ""
                ' vcprojName stays empty, so the settings come from the active VC project's
                ' settings file or, with no active VC project, from the user's qavs.cfg for the
                ' product.
                cfgFile = VCProjectUserSettings(vcprojName, product)

                If Not String.IsNullOrEmpty(cfgFile) Then
                    fileRes = cfgFile
                Else
                    fileRes = VSCommonLib.VSObvitorEnv.GetUserAppFolder + product + "\qavs.cfg"
                End If

                settings.DocumentName = fileRes

                ' The header-warning box works inversely: checked gives " -hdr- ", unchecked gives
                ' " -hdr+ ". Every fragment carries its own leading and trailing spaces so the
                ' fragments can be concatenated without separators.
                If CBool(settings.MyGet("CBHdrWarning.Checked")) Then
                    hdr_warn_opt = " -hdr- "
                Else
                    hdr_warn_opt = " -hdr+ "
                End If

                ' Diagnostic mode adds " -su 0-7 "; otherwise the fragment stays empty and later
                ' writes an empty line.
                If (CBool(settings.MyGet("CBDiagMode.Checked"))) Then
                    diag_mode_opt = " -su 0-7 "
                End If

                If IsHMWarnings(product) Then
                    msgwarn_opt = " -hmw+ "

                End If

                ' A configured path such as C:\x\add.via becomes -via "C:\x\add.via".
                ' GetAddOptions is called twice, and each call reads the settings file and
                ' evaluates the path again.
                If Not String.IsNullOrEmpty(GetAddOptions(product)) Then
                    addOptsVia = "-via " & Chr(34) & GetAddOptions(product) & Chr(34)

                End If

                ' Project-options mode returns the fragments joined on one line and writes no
                ' file. For example, with only defaults and CBInclHst unchecked the result is "
                ' -hdr+ " & " -n 1599 ", giving " -hdr+  -n 1599 ".
                If prjOptions Then
                    prj_opt = hdr_warn_opt + diag_mode_opt + GetInclHstOption(product) + msgwarn_opt + addOptsVia
                    LogFile.WriteLog("UserOptionsVia: Only options")
                    Return prj_opt

                Else

                    ' An existing file is overwritten, not appended to (append False), using the
                    ' system default encoding. A new file is created by File.CreateText, which
                    ' writes UTF-8.
                    If File.Exists(fileName) Then
                        sw = New StreamWriter(fileName, False, System.Text.Encoding.Default)
                    Else
                        sw = File.CreateText(fileName)
                    End If

                    GenerateProject.GetPrjConvArgs(product, True, fileNamePrjCnv)

                    If Not String.IsNullOrEmpty(fileNamePrjCnv) Then
                        sw.WriteLine("-via " & Chr(34) & fileNamePrjCnv & Chr(34))
                    End If

                    messPers = GetMessagePersonality(product)

                    If Not String.IsNullOrEmpty(messPers) Then
                        sw.WriteLine("-via " & Chr(34) & messPers & Chr(34))
                    End If

                    ' With getCmpPers True and a settings file, GetCompilerPersonality returns a
                    ' stored TBCompiler.Text unchanged. Only when nothing is stored does it work
                    ' one out and record it in fileRes.
                    strCmpPers = GetCompilerPersonality(product, , fileRes, True)


                    If Not String.IsNullOrEmpty(strCmpPers) Then
                        sw.WriteLine("-via " & Chr(34) & strCmpPers & Chr(34))
                    End If

                    ' Trim removes the padding used for the one-line form. A disabled option
                    ' writes an empty line. The order is: the via references first, then header,
                    ' diagnostic, macro-warning and include options, then the additional via line.
                    sw.WriteLine(hdr_warn_opt.Trim())
                    sw.WriteLine(diag_mode_opt.Trim())
                    sw.WriteLine(msgwarn_opt.Trim())
                    sw.WriteLine(GetInclHstOption(product).TrimStart())
                    sw.WriteLine(addOptsVia)

                    sw.Close()

                    LogFile.WriteLog("Created via file: " + fileName)

                End If
            End If

            ' With an empty product the path is still returned, although nothing was written to it
            ' in this call.
            Return fileName

        Catch ex As Exception
            LogFile.WriteLog("UserOptionsVia: " & ex.ToString())
            System.Windows.Forms.MessageBox.Show( _
                "Cannot create temporary file" & Chr(13) & Chr(10) & ex.ToString(), _
                 VsMessage, System.Windows.Forms.MessageBoxButtons.OK, _
                 System.Windows.Forms.MessageBoxIcon.Error)
            ' Any failure, such as an unwritable Temp folder, shows the dialog and returns ""
            ' instead of a path.
            Return ""

        End Try

    End Function
    Public Shared Function GetMessagePersonality(ByVal product As String, _
                                                  Optional ByVal vcprojName As String = "", _
                                                  Optional ByVal expand As Boolean = False) As String
        Dim strMessage As String = ""
        Dim settings As New VSCommonLib.MySettings()


        If (String.IsNullOrEmpty(vcprojName)) Then
            settings.DocumentName = VCProjectUserSettings("", product)
        Else
            settings.DocumentName = VCProjectUserSettings(vcprojName, product)
        End If


        ' TBMessage.Text is passed through EvaluatePath with the caller's expand flag, so a path
        ' starting with an undefined environment variable comes back as "".
        strMessage = settings.MyGet("TBMessage.Text")
        strMessage = EvaluatePath(strMessage, expand)

        Return strMessage

    End Function

    Public Shared Function GetAddOptions(ByVal product As String, _
                                         Optional ByVal expand As Boolean = False) As String
        Dim strOptions As String = ""
        Dim settings As New VSCommonLib.MySettings()

        settings.DocumentName = VCProjectUserSettings("", product)
        ' Reads the additional-via path from the active project's settings for the product.
        ' Callers such as UserOptionsVia treat an empty result as "no additional options".
        strOptions = settings.MyGet("TBAdditionalVia.Text")
        strOptions = EvaluatePath(strOptions, expand)

        Return strOptions
    End Function

    Public Shared Function GetCmaOption(ByVal product As String, ByVal vcprojName As String) As String

        Dim settings As New MySettings()
        Dim strCma As String = ""
        Dim canal As ArrayList
        Dim i As Integer

        Try
            LogFile.WriteLog("CmaOption: " + product)

            If Not String.IsNullOrEmpty(product) Then

                settings.DocumentName = VCProjectUserSettings(vcprojName, product)

                ' When the CMA box is unchecked, or the product is empty, the result is the empty
                ' strCma.
                If (CType(settings.MyGet("CBCMA.Checked"), Boolean)) Then

                    canal = GetProjectAnalysis(product)

                    If canal IsNot Nothing Then

                        ' Each ini entry adds ` -canal "<value>" `. Two entries a.exe and b.exe
                        ' give ` -canal "a.exe"  -canal "b.exe" `, with a double space where the
                        ' padded fragments meet.
                        For i = 0 To canal.Count - 1

                            strCma = strCma + " -canal """ + canal.Item(i).ToString + """ "

                        Next

                    End If

                    Return strCma

                End If

            End If

        Catch ex As Exception
            LogFile.WriteLog("CMA Option: " + ex.ToString)
            ' On an exception the result is Nothing rather than "".
            Return Nothing

        End Try

        Return strCma

    End Function

    Private Shared Function GetProjectAnalysis(ByVal product As String) As ArrayList

        Dim strIniLoc As String
        Dim canal As New ArrayList

        LogFile.WriteLog("ProjectAnalysis: " + product)

        If Not String.IsNullOrEmpty(product) Then

            ' Only "QAC", compared without case, selects qac.ini. Every other product reads
            ' qacpp.ini from the QACPP install folder's bin directory. getProductPath is expected
            ' to end with a backslash.
            If product.ToUpper = "QAC" Then
                strIniLoc = VSCommonLib.VSObvitorEnv.getProductPath("QAC") + "bin\qac.ini"
            Else
                strIniLoc = VSCommonLib.VSObvitorEnv.getProductPath("QACPP") + "bin\qacpp.ini"
            End If

            Try
                Dim s As String

                Dim rd As StreamReader = New StreamReader(strIniLoc)
                s = rd.ReadLine

                Do While Not s Is Nothing

                    ' The prefix test is case-sensitive. The value after the first "=" is kept, so
                    ' "AnalysisExe=tool.exe -x" gives "tool.exe -x". A line without "=" or with
                    ' nothing after it adds nothing. Duplicates are kept in file order.
                    If Not String.IsNullOrEmpty(s) And s.StartsWith("AnalysisExe") Then

                        Dim strIndex As Integer = s.IndexOf("="c)

                        If strIndex >= 0 Then
                            s = s.Substring(strIndex + 1)

                            If Not String.IsNullOrEmpty(s) Then
                                canal.Add(s)
                            End If
                        End If

                    End If

                    s = rd.ReadLine

                Loop

                rd.Close()

            Catch ex As Exception
                ' A missing or unreadable ini is only logged. The entries collected so far,
                ' possibly none, are still returned, so the result is never Nothing.
                LogFile.WriteLog("GetProjectAnalysis: " + ex.ToString)
            End Try

        End If

        Return canal

    End Function

    Public Shared Function GetInclHstOption(ByVal product As String) As String

        Dim settings As New VSCommonLib.MySettings()
        Dim inclhst_opt As String = ""

        Try
            If Not String.IsNullOrEmpty(product) Then

                settings.DocumentName = VCProjectUserSettings("", product)

                ' The fragment is added when the CBInclHst box is not checked, and is empty when
                ' it is checked or the product is empty.
                If Not Convert.ToBoolean(settings.MyGet("CBInclHst.Checked")) Then
                    inclhst_opt = " -n 1599 "
                End If

            End If

        Catch ex As Exception
            LogFile.WriteLog("GetInclHstOption: " + ex.ToString)
            Return ""

        End Try

        Return inclhst_opt

    End Function

    '***********************************************************************************************

    '**************************Analyse all and Headers form*****************************


    Public Shared Sub SaveProductAnalyseAll(ByVal product As String)

        Try
            Dim settings As VSCommonLib.MySettings
            Dim userPath As String = VSCommonLib.VSObvitorEnv.GetUserAppFolder()

            settings = New VSCommonLib.MySettings()
            ' Uses the user-profile copy of QAVSConfig.exe.config, the same file that
            ' GetProductAnalyseAll, SaveProductHeaders and GetProductHeaders read.
            settings.DocumentName = userPath + "bin\QAVSConfig.exe.config"

            settings.Save_Config_Parameter("ProductForAnalyseAll.Text", product, settings.DocumentName)

        Catch ex As Exception
            LogFile.WriteLog("Cannot Save Product for Analyse All: " + vbCrLf + ex.ToString)
        End Try
    End Sub
    ' get Product for Analyse All
    Public Shared Function GetProductAnalyseAll() As String

        Dim prod As String = Nothing

        Try
            Dim settings As VSCommonLib.MySettings
            Dim userPath As String = VSCommonLib.VSObvitorEnv.GetUserAppFolder
            settings = New VSCommonLib.MySettings()
            settings.DocumentName = userPath + "bin\QAVSConfig.exe.config"

            ' For a solution root or solution folder selection, the stored product is returned
            ' without checking any per-product flag.
            prod = settings.MyGet("ProductForAnalyseAll.Text")
            ' SelectedItems is 1-based. With nothing selected, Item(1) throws, and the handler
            ' returns the product read above.
            Dim SelItem As SelectedItem = dteAddin.SelectedItems.Item(1)
            If isSolutionFolder(SelItem) Or isSolutionRoot(SelItem) Then
                Return prod
            End If

            ' For project and file selections the stored product must agree with the analyse-all
            ' flags. For example, a stored "QACPP" while the active "QAC" settings have
            ' CBAnalyseAll on gives Nothing. These IsAnalysingAll calls may create the project
            ' settings file and write the flag into it.
            If IsAnalysingAll("QAC") And Not prod.Equals("QAC") Then
                Return Nothing
            End If

            If IsAnalysingAll("QACPP") And Not prod.Equals("QACPP") Then
                Return Nothing
            End If
        Catch ex As Exception
            LogFile.WriteLog("Cannot obtain product for analyse all!" + vbCrLf + ex.ToString)
            Return prod
        End Try
        LogFile.WriteLog("GetProductAnalyseAll: " + prod)
        Return prod
    End Function
    ' get if analyse all is true for given product
    Public Shared Function IsAnalysingAll(ByVal product As String, _
                                          Optional ByVal fileName As String = "") As Boolean

        IsAnalysingAll = False

        Try
            If Not String.IsNullOrEmpty(product) Then
                Dim settings As VSCommonLib.MySettings = New VSCommonLib.MySettings()
                Dim box As String = "CBAnalyseAll.Checked"
                Dim checkAnalyse As String
                If String.IsNullOrEmpty(fileName) Then
                    settings.DocumentName = VCProjectUserSettings("", product)
                Else
                    settings.DocumentName = fileName
                End If
                ' Lookup chain: the given file or the project settings, then the user's product
                ' qacfg, then "False". A value found in a later step is stored back with MyPut so
                ' the next read finds it directly. Convert.ToBoolean accepts "True" or "False" in
                ' any case; other text throws and the handler returns False.
                checkAnalyse = settings.MyGet(box)
                If String.IsNullOrEmpty(checkAnalyse) Then
                    checkAnalyse = GetConfigValueOption(product, box)
                    If String.IsNullOrEmpty(checkAnalyse) Then
                        checkAnalyse = "False"
                    End If
                    settings.MyPut(box, checkAnalyse)
                End If
                Return Convert.ToBoolean(checkAnalyse)
            End If

        Catch ex As Exception
            LogFile.WriteLog("Cannot set is analysing all!" + vbCrLf + ex.ToString)
            Return IsAnalysingAll
        End Try
        Return False

    End Function

    Public Shared Sub SaveProductHeaders(ByVal product As String)

        Try
            Dim settings As VSCommonLib.MySettings
            Dim userPath As String = VSCommonLib.VSObvitorEnv.GetUserAppFolder()

            settings = New VSCommonLib.MySettings()
            settings.DocumentName = userPath + "bin\QAVSConfig.exe.config"

            settings.Save_Config_Parameter("ProductForHeaders.Text", product, settings.DocumentName)

        Catch ex As Exception
            LogFile.WriteLog("Cannot Save Product for Headers: " + vbCrLf + ex.ToString)

        End Try
    End Sub
    ' get Product for Headers
    Public Shared Function GetProductHeaders(ByVal vcProjFile As String) As String

        GetProductHeaders = Nothing

        Try
            Dim settings As VSCommonLib.MySettings
            Dim userPath As String = VSCommonLib.VSObvitorEnv.GetUserAppFolder()
            Dim fileQAC As String
            Dim fileQACP As String
            Dim isQACHdr As Boolean
            Dim isQACPHdr As Boolean

            settings = New VSCommonLib.MySettings()
            settings.DocumentName = userPath + "bin\QAVSConfig.exe.config"

            GetProductHeaders = settings.MyGet("ProductForHeaders.Text")

            If String.IsNullOrEmpty(GetProductHeaders) Then

                ' Probes the per-product settings files next to the project, for example
                ' App.vcxproj.QACsettings. IsAnalysingHdr reads each named file directly and can
                ' write CBAnalyseHdr back into it.
                fileQAC = vcProjFile + ".QACsettings"
                fileQACP = vcProjFile + ".QACPPsettings"

                isQACHdr = IsAnalysingHdr("QAC", fileQAC)
                isQACPHdr = IsAnalysingHdr("QACPP", fileQACP)

                If isQACHdr Then
                    SaveProductHeaders("QAC")
                End If

                ' When both header flags are on, the QACPP save runs second, so "QACPP" is what
                ' remains stored.
                If isQACPHdr Then
                    SaveProductHeaders("QACPP")
                End If

            End If

        Catch ex As Exception
            LogFile.WriteLog("Cannot obtain product for headers!" + vbCrLf + ex.ToString)
            Return GetProductHeaders

        End Try
    End Function
    ' get if analyse headers is true for given product
    Public Shared Function IsAnalysingHdr(ByVal product As String, _
                                          Optional ByVal fileName As String = "") As Boolean

        IsAnalysingHdr = False

        Try
            If Not String.IsNullOrEmpty(product) Then
                Dim settings As VSCommonLib.MySettings = New VSCommonLib.MySettings()
                Dim box As String = "CBAnalyseHdr.Checked"
                Dim checkAnalyse As String
                If String.IsNullOrEmpty(fileName) Then
                    settings.DocumentName = VCProjectUserSettings("", product)
                Else
                    settings.DocumentName = fileName
                End If
                ' Same chain as IsAnalysingAll, applied to CBAnalyseHdr: the settings file, then
                ' the user's qacfg, then "False", with the chosen value stored back.
                checkAnalyse = settings.MyGet(box)
                If String.IsNullOrEmpty(checkAnalyse) Then
                    checkAnalyse = GetConfigValueOption(product, box)
                    If String.IsNullOrEmpty(checkAnalyse) Then
                        checkAnalyse = "False"
                    End If
                    settings.MyPut(box, checkAnalyse)
                End If
                Return Convert.ToBoolean(checkAnalyse)
            End If

        Catch ex As Exception
            LogFile.WriteLog("Cannot set is analysing headers!" + vbCrLf + ex.ToString)
            Return IsAnalysingHdr
        End Try
        Return False

    End Function

    Public Shared Function IsHMWarnings(ByVal product As String) As Boolean

        Dim isHmw As Boolean = False

        Try

            Dim settings As New VSCommonLib.MySettings()

            ' Only the exact, case-sensitive "QACPP" reads the option; every other product gives
            ' False. A Nothing product throws in Equals and the handler returns False.
            If (product.Equals("QACPP")) Then
                Dim option_name As String = "HMWarnings.Checked"
                Dim strHwm As String
                settings.DocumentName = VCProjectUserSettings("", product)

                strHwm = settings.MyGet(option_name)
                If String.IsNullOrEmpty(strHwm) Then
                    ' Unlike the other check-box getters, there is no "False" default here: the
                    ' user-qacfg value is stored back and converted as it is, and a conversion
                    ' failure lands in the handler, which returns False.
                    strHwm = GetConfigValueOption(product, option_name)
                    settings.MyPut(option_name, strHwm)
                End If
                isHmw = Convert.ToBoolean(strHwm)
            End If

        Catch ex As Exception
            LogFile.WriteLog("Cannot set hide macro warnings!" + vbCrLf + ex.ToString)
            Return isHmw
        End Try

        Return isHmw

    End Function

    Public Shared Function IsPretok(ByVal product As String, ByVal vcprojName As String) As Boolean

        Dim pretok As Boolean = False
        Dim res As String

        Try
            Dim settings As New VSCommonLib.MySettings()
            If (product.Equals("QACPP")) Then

                settings.DocumentName = VCProjectUserSettings(vcprojName, product)

                ' "Pretok" is read only from the QACPP settings. There is no fallback and no
                ' write-back, and an empty value leaves the result False.
                res = settings.MyGet("Pretok")

                If Not String.IsNullOrEmpty(res) Then
                    pretok = Convert.ToBoolean(res)
                End If

            End If

        Catch ex As Exception
            LogFile.WriteLog("IsPretok" + vbCrLf + ex.ToString)
            Return pretok
        End Try

        Return pretok

    End Function

    Public Shared Function GetCBCompile(ByVal product As String, _
                                        Optional ByVal fileName As String = "") As Boolean
        GetCBCompile = False
        Try
            If Not String.IsNullOrEmpty(product) Then
                Dim settings As VSCommonLib.MySettings = New VSCommonLib.MySettings()
                Dim box As String = "CBCompile.Checked"
                Dim checkCompile As String

                If String.IsNullOrEmpty(fileName) Then
                    settings.DocumentName = VCProjectUserSettings("", product)
                Else
                    settings.DocumentName = fileName
                End If

                ' Same fallback-and-store chain as IsAnalysingAll, for CBCompile. An empty product
                ' skips the block and the function value stays False.
                checkCompile = settings.MyGet(box)
                If String.IsNullOrEmpty(checkCompile) Then
                    checkCompile = GetConfigValueOption(product, box)
                    If String.IsNullOrEmpty(checkCompile) Then
                        checkCompile = "False"
                    End If
                    settings.MyPut(box, checkCompile)
                End If
                Return Convert.ToBoolean(checkCompile)
            End If
        Catch ex As Exception
            LogFile.WriteLog("Cannot obtain CBCompile option from file: " + fileName + ex.ToString)
            Return False
        End Try

    End Function

    Public Shared Function GetCBBuildProject(ByVal product As String, _
                                        Optional ByVal fileName As String = "") As Boolean
        GetCBBuildProject = False
        Try
            If Not String.IsNullOrEmpty(product) Then
                Dim settings As VSCommonLib.MySettings = New VSCommonLib.MySettings()
                Dim box As String = "CBBuildProject.Checked"
                Dim checkBuild As String

                If String.IsNullOrEmpty(fileName) Then
                    settings.DocumentName = VCProjectUserSettings("", product)
                Else
                    settings.DocumentName = fileName
                End If

                ' Same chain for CBBuildProject. A conversion or file error is logged together
                ' with the file name and gives False.
                checkBuild = settings.MyGet(box)
                If String.IsNullOrEmpty(checkBuild) Then
                    checkBuild = GetConfigValueOption(product, box)
                    If String.IsNullOrEmpty(checkBuild) Then
                        checkBuild = "False"
                    End If
                    settings.MyPut(box, checkBuild)
                End If
                Return Convert.ToBoolean(checkBuild)
            End If
        Catch ex As Exception
            LogFile.WriteLog("Cannot obtain BuildProject option from file: " + fileName + vbNewLine + ex.ToString)
            Return False
        End Try

    End Function

    Public Shared Function GetOutputDir(ByVal product As String, _
                                         Optional ByVal vcprojName As String = "", _
                                         Optional ByVal expand As Boolean = False) As String

        Dim settings As New VSCommonLib.MySettings()
        Dim strOutputDir As String = ""

        Try
            Dim userPath As String = VSCommonLib.VSObvitorEnv.GetUserAppFolder()
            Dim vcproj As VCProject = Nothing

            ' With no project name the active VC project is used. If no VC project is found, the
            ' user's product qavs.cfg is read directly, so no per-project file is created on that
            ' path.
            If (String.IsNullOrEmpty(vcprojName)) Then
                vcproj = GetActiveVCProject
            Else
                vcproj = GetVCProjByName(vcprojName)
            End If

            If vcproj IsNot Nothing Then
                settings.DocumentName = VCProjectUserSettings(vcproj.ProjectFile, product)
            Else
                settings.DocumentName = userPath + product + "\qavs.cfg"
            End If

            strOutputDir = settings.MyGet("TBOutputPath.Text")

            ' An empty setting yields a default under the user folder that includes the installed
            ' version, for example "<userApp>Temp\QAC-8.1\". Every product other than the exact
            ' "QACPP" takes the QAC branch.
            If String.IsNullOrEmpty(strOutputDir) Then

                strOutputDir = VSCommonLib.VSObvitorEnv.GetUserAppFolder()
                If (product = "QACPP") Then
                    strOutputDir = strOutputDir + "Temp\QACPP-" + _
                                    VSCommonLib.VSObvitorEnv.Get_QACPPVersion + "\"
                Else
                    strOutputDir = strOutputDir + "Temp\QAC-" + _
                                    VSCommonLib.VSObvitorEnv.Get_QACVersion + "\"
                End If

            Else
                ' A configured value is expanded and then ends with exactly one backslash:
                ' "C:\out\\" and "C:\out" both become "C:\out\". If EvaluatePath returns "" for an
                ' undefined variable, the result is "\".
                strOutputDir = EvaluatePath(strOutputDir, expand)
                strOutputDir = strOutputDir.TrimEnd("\"c) + "\"
            End If


        Catch ex As Exception
            LogFile.WriteLog("Cannot read output dir" & Chr(13) & Chr(10) & ex.ToString)
            ' On failure the value worked out so far, possibly "", is returned.
            Return strOutputDir
        End Try

        Return strOutputDir

    End Function

    Public Shared Function GetCompilerPersonality(ByVal product As String, _
                                                  Optional ByVal vcprojName As String = "", _
                                                  Optional ByVal qaSettingsFile As String = "", _
                                                  Optional ByVal getCmpPers As Boolean = False, _
                                                  Optional ByVal expand As Boolean = False, _
                                                  Optional ByVal cfgPlatform As String = "") As String

        Dim strCmpPers As String = ""
        Dim strCmpPersRes As String
        Dim act_config As ArrayList
        Dim settings As New VSCommonLib.MySettings()
        Dim strPath As String
        Dim setCmpPers As String
        Dim strSrtCmp As String = ""

        Try

            ' An empty product, or a product whose install folder is missing, returns "" before
            ' any settings file is touched.
            If (String.IsNullOrEmpty(product)) Then
                Return strCmpPers
            End If

            strPath = VSCommonLib.VSObvitorEnv.getProductPath(product.ToUpperInvariant())

            If (String.IsNullOrEmpty(strPath) Or Not System.IO.Directory.Exists(strPath)) Then
                Return strCmpPers
            End If

            ' In this mode a non-empty stored TBCompiler.Text wins as it is: no platform lookup,
            ' no EvaluatePath and no writes. SetDefaultCfg and UserOptionsVia use this to keep a
            ' value already chosen.
            If getCmpPers AndAlso Not String.IsNullOrEmpty(qaSettingsFile) Then

                settings.DocumentName = qaSettingsFile
                strCmpPers = settings.MyGet("TBCompiler.Text")

                If Not String.IsNullOrEmpty(strCmpPers) Then
                    Return strCmpPers
                End If

            End If

            act_config = Nothing
            setCmpPers = ""
            Dim strQaPath As String = VSCommonLib.VSObvitorEnv.GetUserAppFolder()
            Dim cfgCurrPlatform As String = ""

            ' if no specific platform is given, take it from the active project configuration
            If String.IsNullOrEmpty(cfgPlatform) Then
                act_config = GetActiveProjConfig(vcprojName)
            Else
                cfgCurrPlatform = cfgPlatform
            End If

            ' Item(1) of the active configuration list is the platform name, for example "Win32"
            ' in ["Debug","Win32"]. When cfgPlatform is given, act_config stays Nothing and the
            ' given platform is used. Later matches use Contains, so any platform name containing
            ' "Win32" takes that branch.
            If (Not act_config Is Nothing AndAlso act_config.Count <> 0) Then
                cfgCurrPlatform = act_config.Item(1).ToString
            End If

            If cfgCurrPlatform.Contains("Win32") Then

                ' The personality file name depends on the version key and the product. An unknown
                ' key leaves the name empty.
                Select Case VsVersion

                    Case "2003"
                        strCmpPers = ""

                    Case "2005"
                        If product.ToUpperInvariant.Equals("QACPP") Then
                            strCmpPers = My.Resources.win32QP05cmp
                        Else
                            strCmpPers = My.Resources.win32QC05cmp
                        End If

                    Case "2008"
                        If product.ToUpperInvariant.Equals("QACPP") Then
                            strCmpPers = My.Resources.win32QP08cmp
                        Else
                            strCmpPers = My.Resources.win32QC08cmp
                        End If


                    Case "2010"
                        If product.ToUpperInvariant.Equals("QACPP") Then
                            strCmpPers = My.Resources.win32QP10cmp
                        Else
                            strCmpPers = My.Resources.win32QC10cmp
                        End If


                End Select

                ' check personality path
                If product.ToUpperInvariant.Equals("QACPP") Then

                    ' QACPP personalities are taken from the product install folder. If the name
                    ' stayed empty, the path names only the personalities folder, and the
                    ' File.Exists check below clears it.
                    strCmpPers = VSCommonLib.VSObvitorEnv.getProductPath(product.ToUpperInvariant) + "personalities\" + strCmpPers

                Else
                    ' The QAC path depends on the installed QAC version; SetQACCompPersonality may
                    ' copy a bundled file into the install folder.
                    strCmpPers = SetQACCompPersonality(VSCommonLib.VSObvitorEnv.getProductPath("QAC"), strCmpPers)

                End If


            ElseIf cfgCurrPlatform.Contains("ARM") Then

                Select Case VsVersion

                    Case "2003"
                        strCmpPers = ""


                    Case "2005"
                        If product.ToUpperInvariant.Equals("QACPP") Then
                            strCmpPers = My.Resources.armQP05cmp
                        Else
                            strCmpPers = My.Resources.armQC05cmp
                        End If

                    Case "2008"
                        If product.ToUpperInvariant.Equals("QACPP") Then
                            strCmpPers = My.Resources.armQP08cmp
                        Else
                            strCmpPers = My.Resources.armQC08cmp
                        End If

                    Case "2010"
                        If product.ToUpperInvariant.Equals("QACPP") Then
                            strCmpPers = My.Resources.armQP10cmp
                        Else
                            strCmpPers = My.Resources.armQC10cmp
                        End If

                End Select

                ' ARM personalities come from the user profile copy under <product>\WinCE\. A
                ' platform matching neither Win32 nor ARM leaves strCmpPers "", which the check
                ' below also turns into "".
                strCmpPers = strQaPath + product + "\WinCE\" + strCmpPers

            End If

            ' check that the compiler personality file exists
            If System.IO.File.Exists(strCmpPers) = False Then
                ' From here strCmpPers is either the path of an existing file or "".
                LogFile.WriteLog("GetCompilerPersonality: Cannot find cmp pers: " + strCmpPers)
                strCmpPers = ""
            End If

            ' Without a settings file, the user's product qavs.cfg is only read: nothing is
            ' written to it.
            If String.IsNullOrEmpty(qaSettingsFile) Then
                settings.DocumentName = strQaPath + product + "\qavs.cfg"
            Else
                settings.DocumentName = qaSettingsFile
                ' The "set" entry marks a stored TBCompiler.Text as one to keep. The stored path
                ' is lowercased, so differences in case alone never count as a change.
                setCmpPers = settings.MyGet("set")
                strSrtCmp = settings.MyGet("TBCompiler.Text").ToLowerInvariant()

                If (String.IsNullOrEmpty(strSrtCmp)) Then
                    strSrtCmp = strCmpPers
                    settings.MyPut("TBCompiler.Text", strCmpPers)
                    settings.MyPut("set", "set")
                End If

                ' Cases: stored empty, so the computed path is stored and "set" written; stored
                ' differs and not marked, so it is overwritten with the computed path; stored
                ' differs and marked, so the lowercased stored path is used instead.
                If (Not strSrtCmp.Equals(strCmpPers.ToLowerInvariant())) Then
                    If (String.IsNullOrEmpty(setCmpPers)) Then
                        settings.MyPut("TBCompiler.Text", strCmpPers)
                    Else
                        strCmpPers = strSrtCmp
                    End If

                End If

            End If

            ' Whatever the settings now hold is read back. In normal mode a non-empty value
            ' replaces the result, after environment-variable expansion. With getCmpPers True the
            ' computed or kept path is returned without expansion.
            strCmpPersRes = settings.MyGet("TBCompiler.Text")

            If Not String.IsNullOrEmpty(strCmpPersRes) And Not getCmpPers Then
                strCmpPers = EvaluatePath(strCmpPersRes, expand)
            End If

        Catch ex As System.NullReferenceException
            ' A null reference, for example when there is no DTE or active project, is logged
            ' without a stack trace and gives "".
            LogFile.WriteLog("GetCompilerPersonality: System.NullReferenceException")
            Return ""

        Catch ex As Exception
            LogFile.WriteLog("GetCompilerPersonality: " + ex.ToString)
            Return ""

        End Try

        Return strCmpPers

    End Function

    ' set default paths for cmp pers, output path and msg pers
    Private Shared Sub SetPersDefault()

        Try
            Dim settings As New VSCommonLib.MySettings()
            Dim strQAVSpath As String = VSCommonLib.VSObvitorEnv.Get_QAVSPath()
            Dim strQaPath As String = VSCommonLib.VSObvitorEnv.GetUserAppFolder()
            Dim strQACPPVer As String = VSCommonLib.VSObvitorEnv.Get_QACPPVersion()
            Dim strQACVer As String = VSCommonLib.VSObvitorEnv.Get_QACVersion()
            Dim pathVSsettings As String = strQAVSpath + "bin\QAVSConfig.exe.config"
            Dim pathUserQaCfg As String = strQaPath + "bin\QAVSConfig.exe.config"
            Dim strHdrs As String
            Dim strAnalyseHdr As String

            ' Writes to the installed copy of QAVSConfig.exe.config under Get_QAVSPath, not to the
            ' user copy. This method runs only from SetUserProfile, after at least one product has
            ' been found.
            settings.DocumentName = pathVSsettings

            ' set default analyse all/ product for headers
            If Not String.IsNullOrEmpty(strQACVer) And String.IsNullOrEmpty(strQACPPVer) Then

                strHdrs = settings.MyGet("ProductForHeaders.Text")

                If String.IsNullOrEmpty(strHdrs) Then
                    settings.MyPut("ProductForHeaders.Text", "QAC")
                End If

                settings.MyPut("ProductForAnalyseAll.Text", "QAC")
                settings.MyPut("CBAnalyseAll.Checked", "True")

            End If

            If String.IsNullOrEmpty(strQACVer) And Not String.IsNullOrEmpty(strQACPPVer) Then

                strAnalyseHdr = settings.MyGet("ProductForHeaders.Text")

                If String.IsNullOrEmpty(strAnalyseHdr) Then
                    settings.MyPut("ProductForHeaders.Text", "QACPP")
                End If

                settings.MyPut("ProductForAnalyseAll.Text", "QACPP")
                settings.MyPut("CBAnalyseAll.Checked", "True")

            End If

            ' Each product's user qavs.cfg is seeded. SetDefaultCfg does nothing for a product
            ' whose version string is empty.
            SetDefaultCfg("QAC", strQaPath, strQACVer)
            SetDefaultCfg("QACPP", strQaPath, strQACPPVer)

            LogFile.WriteLog("Default personalities set OK.")

        Catch ex As Exception
            LogFile.WriteLog("SetPersDefault: " + ex.ToString)

        End Try

    End Sub

    ' set default paths for cmp pers, output path and msg pers
    Public Shared Sub SetDefaultCfg(ByVal product As String, ByVal installdir As String, ByVal qaVer As String)
        ' There is no handler here, so exceptions reach the caller; SetPersDefault logs them.
        Dim settings As New VSCommonLib.MySettings()
        ' installdir must end with a backslash; the user folder gives "<userApp>QAC\qavs.cfg".
        Dim cfgFile As String = installdir + product + "\qavs.cfg"

        settings.DocumentName = cfgFile

        If Not String.IsNullOrEmpty(qaVer) Then

            ' Returns a stored TBCompiler.Text if there is one. Otherwise it works out the path
            ' from the active platform and records it in cfgFile. It is empty only when no
            ' existing personality file was found.
            Dim strCmp As String = GetCompilerPersonality(product, , cfgFile, True)
            Dim ouput As String
            Dim msgPers As String
            Dim strAnalysAll As String
            Dim msgPersPath As String

            If String.IsNullOrEmpty(strCmp) Then
                Dim strCmpDef As String = ""

                If product.ToUpperInvariant.Equals("QAC") Then
                    ' The fallback names are read from the same cfg file (defaultCCompPers or
                    ' defaultCppCompPers) and stored only when the resulting file exists.
                    strCmpDef = settings.MyGet("defaultCCompPers")
                    strCmp = SetQACCompPersonality(VSCommonLib.VSObvitorEnv.getProductPath("QAC"), strCmpDef)

                Else
                    strCmpDef = settings.MyGet("defaultCppCompPers")
                    strCmp = VSCommonLib.VSObvitorEnv.getProductPath(product) + "personalities\" + strCmpDef

                End If

                If System.IO.File.Exists(strCmp) Then
                    settings.MyPut("TBCompiler.Text", strCmp)
                    LogFile.WriteLog("SetPersDefault: " + product.ToUpperInvariant() + " Cmp pers file: " + strCmp)
                End If

            End If

            msgPers = settings.MyGet("TBMessage.Text")

            If String.IsNullOrEmpty(msgPers) Then
                ' The default message personality is <installdir><product>\qavs.p_s, used only if
                ' that file exists.
                msgPersPath = installdir + product + "\qavs.p_s"
                If System.IO.File.Exists(msgPersPath) Then
                    settings.MyPut("TBMessage.Text", msgPersPath)
                    LogFile.WriteLog("SetPersDefault: " + product.ToUpperInvariant() + " Msg pers file: " + msgPersPath)
                End If
            End If

            ouput = settings.MyGet("TBOutputPath.Text")

            ' set default output path
            If String.IsNullOrEmpty(ouput) Then
                ' GetOutputDir reads the active project's settings if there is a project,
                ' otherwise this same qavs.cfg. Its output path is empty at this point, so the
                ' Temp default described in GetOutputDir is stored.
                ouput = GetOutputDir(product.ToUpperInvariant())
                settings.MyPut("TBOutputPath.Text", ouput)

            End If

            ' set default analyse all 
            strAnalysAll = GetProductAnalyseAll()
            ' A Nothing result from GetProductAnalyseAll, for example with no selection, leaves
            ' CBAnalyseAll as it is. Otherwise the flag is True only in the file of the product
            ' that matches.
            If Not String.IsNullOrEmpty(strAnalysAll) Then
                If (strAnalysAll.Equals(product)) Then
                    settings.MyPut("CBAnalyseAll.Checked", "True")
                Else
                    settings.MyPut("CBAnalyseAll.Checked", "False")
                End If
            End If

        End If
    End Sub


    '************************************Menu Specifics*************************************
    ' Determines which VC project is active
    Public Shared Function GetActiveVCProject(Optional ByVal projectName As String = "") As VCProject

        Dim vcProj As VCProject = Nothing
        Dim projs As EnvDTE.Project = Nothing
        Dim ArrayActivePrjs As System.Array

        Try
            With dteAddin.Solution
                If Not String.IsNullOrEmpty(.FullName) Then
                    ' solution loaded
                    ArrayActivePrjs = dteAddin.ActiveSolutionProjects
                    If ArrayActivePrjs.Length > 0 Then
                        ' get active project always from first element of array List of active solution projects.
                        ' if the first element is directly a project take it's name as name of the active project,
                        ' if the first one is a solution folder or a folder within a solution iterate recursively  
                        ' until it will be found the first project within it. 
                        projs = ArrayActivePrjs.GetValue(0)
                        If isVCProject(projs) Then
                            vcProj = projs.Object
                            Return vcProj
                        Else
                            vcProj = FindVCProjectInSolFld(projs)
                        End If
                    Else
                        ' no active solution projects: get the Startup Project
                        ' and search it within the solution and its solution folders.

                        Dim sb As SolutionBuild = dteAddin.Solution.SolutionBuild
                        ' The first startup project is taken, as a path relative to the solution.
                        ' An empty array makes GetValue throw, and the general handler returns
                        ' Nothing.
                        Dim prjs As System.Array = CType(sb.StartupProjects, System.Array)
                        Dim currentProjFile As String = CType(prjs.GetValue(0), String)

                        ' Convert all file paths to absolute paths before
                        '  we start searching.
                        Directory.SetCurrentDirectory(Path.GetDirectoryName(dteAddin.Solution.FullName))

                        ' GetFullPath resolves against the process current directory changed just
                        ' above. That change lasts after this method returns and affects later
                        ' relative-path resolution, such as GetFullPath in GetPrecompiledHeader.
                        Dim prjName As String = Path.GetFullPath(currentProjFile)

                        ' Every top-level project is searched, including nested solution folders.
                        ' FindVCProjectInSolFld compares the full path with ProjectFile using
                        ' case-sensitive Equals.
                        For Each prj As Project In dteAddin.Solution.Projects
                            vcProj = FindVCProjectInSolFld(prj, prjName)
                            If vcProj IsNot Nothing Then
                                Return vcProj
                            End If
                        Next
                        Return vcProj
                    End If

                    ' No solution loaded
                    ' Visual studio documentation says that active project is always the first project of the collection
                    ' opened for an unnamed solution, however a flaw was found in Visual Studio 2003 and the first project
                    ' is not always the active one. So we need to proceed as below:
                Else
                    With .Projects
                        If .Count > 0 Then
                            ' The Projects collection is 1-based, so Item(1) is its first entry.
                            projs = .Item(1)
                            If isVCProject(projs) Then
                                vcProj = projs.Object
                                Return vcProj
                            Else
                                vcProj = FindVCProjectInSolFld(projs)
                            End If
                        End If
                    End With
                End If
            End With

        Catch ex1 As NullReferenceException
            LogFile.WriteLog("No active project!")
            Return Nothing

        Catch ex As Exception
            LogFile.WriteLog("Cannot obtain active project!" & Chr(13) & Chr(10) & ex.ToString)
            Return Nothing

        End Try

        ' Reached when the first active entry was not a VC project. The result is whatever
        ' FindVCProjectInSolFld found inside it, or Nothing.
        Return vcProj

    End Function

    Public Shared Function isVCProject(ByRef prj As EnvDTE.Project) As Boolean

        Dim isVC As Boolean = False
        Dim typeGuids As String
        Dim filename As String
        Try
            If prj IsNot Nothing Then
                typeGuids = GetProjectTypeGuids(prj)
                filename = prj.UniqueName

                ' For the version in My.Resources.vs10 the test uses the ".vcxproj" suffix of
                ' UniqueName. Other versions test the COM type of prj.Object, which can raise the
                ' COMException handled below.
                If VsVersion.Equals(My.Resources.vs10) Then
                    ' update for VS 2010

                    If filename.EndsWith(".vcxproj") Then
                        isVC = True
                    End If
                Else
                    ' previous versions
                    If TypeOf prj.Object Is VCProject Then
                        isVC = True

                    End If
                End If

                ' don't add IFX to converted projects
                If isVC AndAlso typeGuids.Contains("{3AC096D0-A1C2-E12C-1390-A8335801FDAB}") Then
                    isVC = False
                End If


            End If

        Catch ex1 As COMException
            ' The IDE throws a COMException when a project is not yet loaded and prj.Object is called.
            LogFile.WriteLog("isVCProject: " & ex1.ToString)
            ' Return Nothing in a Boolean function yields False, so both handlers report "not a VC
            ' project".
            Return Nothing
        Catch ex As Exception
            LogFile.WriteLog("isVCProject: " & ex.ToString)
            Return Nothing
        End Try

        Return isVC

    End Function

    ' Return all the project type GUID as a semicolon-separated string
    Public Shared Function GetProjectTypeGuids(ByVal proj As EnvDTE.Project) As String

        Dim result As String = ""
        Try

            Dim aggregatePrj As IVsAggregatableProject
            Dim vsHierarchy As IVsHierarchy = Nothing

            ' Only a project with a file on disk and a loaded Object is queried. Anything else
            ' leaves the result "".
            If File.Exists(proj.FullName) Then
                If proj.Object IsNot Nothing Then

                    ' The IVsSolution service is obtained through the DTE object used as an OLE
                    ' IServiceProvider. An HRESULT of 0 (S_OK) from GetProjectOfUniqueName is
                    ' required before the hierarchy is cast.
                    Dim IVsSol As IVsSolution = CType(GetService(proj.DTE, _
                                                      GetType(IVsSolution)), IVsSolution)
                    Dim hr1 As Integer = IVsSol.GetProjectOfUniqueName(proj.UniqueName, vsHierarchy)

                    If (hr1 = 0) Then
                        aggregatePrj = CType(vsHierarchy, IVsAggregatableProject)
                        Dim hr2 As Integer = aggregatePrj.GetAggregateProjectTypeGuids(result)

                    End If

                End If

            End If

        Catch ex1 As InvalidCastException
            ' A hierarchy that does not support IVsAggregatableProject fails the cast; this is
            ' logged and "" is returned.
            LogFile.WriteLog("GetProjectTypeGuids: System.InvalidCastException: " & proj.UniqueName)

        Catch ex As Exception
            LogFile.WriteLog("GetProjectTypeGuids: " + ex.ToString())

        End Try

        Return result

    End Function

    Public Shared Function GetService(ByVal serviceProvider As Object, _
                                ByVal type As Type) As Object
        ' The same GUID, the type's GUID, is passed both as the service identifier and as the
        ' interface identifier.
        Return GetService(serviceProvider, type.GUID)
    End Function

    Public Shared Function GetService(ByVal serviceProviderObject As Object, _
                                ByVal guid As Guid) As Object

        Dim retObject As Object = Nothing
        Dim Gu As Guid = guid
        Dim riid As Guid = Gu
        Dim serviceProvider As Microsoft.VisualStudio.OLE.Interop.IServiceProvider = CType(serviceProviderObject, _
        Microsoft.VisualStudio.OLE.Interop.IServiceProvider)
        Dim ppvObject As IntPtr
        Dim hr As Integer = serviceProvider.QueryService(Gu, riid, _
        ppvObject)
        ' A non-zero HRESULT is raised as an exception. A zero pointer gives Nothing. Otherwise a
        ' runtime wrapper is created and the raw pointer's reference is released, because
        ' GetObjectForIUnknown holds its own reference.
        If hr <> 0 Then
            Marshal.ThrowExceptionForHR(hr)
        ElseIf Not ppvObject.Equals(IntPtr.Zero) Then
            retObject = Marshal.GetObjectForIUnknown(ppvObject)
            Marshal.Release(ppvObject)
        End If
        Return retObject

    End Function

    ' create list of vc projects with given solution folder 
    Public Shared Function getSolFolPrjList(ByVal SelItem As SelectedItem) As ArrayList

        Dim SolFldList As New Collections.ArrayList

        If isSolutionFolder(SelItem) Then

            Dim prj As Project = SelItem.Project

            For Each prjItem As ProjectItem In prj.ProjectItems
                ' solution folder is a project type within VS Env
                If isVCProject(prjItem.SubProject) Then
                    SolFldList.Add(prjItem.SubProject.FullName)
                End If

            Next

        End If

        Return SolFldList

    End Function

    Public Shared Function isSolutionFolder(ByVal SelItemObj As SelectedItem) As Boolean

        Dim res As Boolean = False

        ' AndAlso keeps a Nothing selection from being dereferenced. The Kind is compared with the
        ' DTE solution-folder constant.
        If SelItemObj IsNot Nothing AndAlso TypeOf SelItemObj.Project Is Project AndAlso _
            SelItemObj.Project.Kind.Equals(EnvDTE.Constants.vsProjectKindSolutionFolder) Then
            res = True
        End If

        Return res

    End Function

    Public Shared Function isSolutionRoot(ByVal SelItemObj As SelectedItem) As Boolean

        Dim res As Boolean = False

        ' True when the selection has neither a Project nor a ProjectItem. Both operands of And
        ' only read properties of an object already checked for Nothing.
        If SelItemObj IsNot Nothing AndAlso (SelItemObj.Project Is Nothing And SelItemObj.ProjectItem Is Nothing) Then
            res = True
        End If

        Return res
    End Function

    Public Shared Function isSelItemVCFile(ByVal SelItemObj As SelectedItem) As Boolean

        Dim res As Boolean = False

        If SelItemObj IsNot Nothing AndAlso SelItemObj.ProjectItem IsNot Nothing _
            AndAlso TypeOf SelItemObj.ProjectItem.Object Is VCFile Then
            res = True
        End If

        Return res

    End Function

    Public Shared Function isSelItemPrjRoot(ByVal SelItemObj As SelectedItem) As Boolean

        Dim res As Boolean = False

        ' A project node: no ProjectItem, but a Project that has a ConfigurationManager.
        If SelItemObj IsNot Nothing AndAlso (SelItemObj.ProjectItem Is Nothing And _
            SelItemObj.Project IsNot Nothing) AndAlso SelItemObj.Project.ConfigurationManager IsNot Nothing Then
            res = True
        End If
        Return res

    End Function

    Public Shared Function isSelItemPrjFld(ByVal SelItemObj As SelectedItem) As Boolean

        Dim res As Boolean = False


        ' A folder node: a ProjectItem with no ConfigurationManager and no Project.
        If SelItemObj IsNot Nothing AndAlso (SelItemObj.Project Is Nothing And _
            SelItemObj.ProjectItem IsNot Nothing) AndAlso _
            SelItemObj.ProjectItem.ConfigurationManager Is Nothing Then
            res = True

        End If
        Return res

    End Function

    Public Shared Function GetProduct(Optional ByVal SelItemObj As SelectedItem = Nothing, _
                                      Optional ByVal prj As VCProject = Nothing) As String

        Dim strProduct As String = Nothing

        Try
            ' Two modes. When an analyse-all product is stored and consistent, it is used,
            ' filtered only by file extension. Otherwise the product is worked out from Compile
            ' As, file type, extension filters and which products are installed.
            Dim prodAnalyseAll As String = GetProductAnalyseAll()

            If Not String.IsNullOrEmpty(prodAnalyseAll) Then
                strProduct = prodAnalyseAll

                If isSolutionFolder(SelItemObj) Or isSolutionRoot(SelItemObj) Then
                    LogFile.WriteLog("GetProduct: isSolRoot/isSolFld: " + strProduct)
                    Return strProduct

                Else
                    If isSelItemVCFile(SelItemObj) Then
                        ' get product from vcproj for given file
                        Dim srcF As String
                        Dim hdrF As String
                        Dim strExt As String

                        ' Both filters come from the selected file's project and are joined with
                        ' ";" for ExtInSrcFilter.
                        srcF = VSCommonLib.VSObvitorEnv.GetSrcFilter(strProduct, GetVCProjSelItem(SelItemObj), False, "")
                        hdrF = VSCommonLib.VSObvitorEnv.GetSrcFilter(strProduct, GetVCProjSelItem(SelItemObj), True, "")

                        strExt = srcF + ";" + hdrF

                        Dim selFile As VCFile = DirectCast(SelItemObj.ProjectItem.Object, VCFile)

                        ' A file outside both of the product's filters gives Nothing. Project and
                        ' folder selections keep the analyse-all product unchanged.
                        If Not VSCommonLib.VSObvitorEnv.ExtInSrcFilter(selFile.Extension, strExt) Then

                            strProduct = Nothing

                        End If

                    End If
                End If

            Else
                ' When no project is passed, the active VC project is used; with none, the result
                ' is Nothing.
                If prj Is Nothing Then
                    prj = GetActiveVCProject
                    If prj Is Nothing Then
                        Return Nothing
                    End If
                End If
                Dim compileAs As String
                Dim fileExt As String = Nothing
                Dim srcFQac As String = VSCommonLib.VSObvitorEnv.GetSrcFilter("QAC", prj.ProjectFile, False, "")
                Dim srcFQacPP As String = VSCommonLib.VSObvitorEnv.GetSrcFilter("QACPP", prj.ProjectFile, False, "")
                compileAs = Nothing
                ' GetCompileAs always reads the active project, not prj, so this is the active
                ' project's project-level Compile As value.
                compileAs = GetCompileAs()
                Dim SelItems As SelectedItems = dteAddin.SelectedItems
                ' With no item passed, the first selected item is used.
                If SelItemObj Is Nothing And SelItems IsNot Nothing Then
                    SelItemObj = SelItems.Item(1)
                End If
                Dim strVerQac As String = VSCommonLib.VSObvitorEnv.Get_QACVersion()
                Dim strVerQacPP As String = VSCommonLib.VSObvitorEnv.Get_QACPPVersion()
                Dim act_config As ArrayList =  _
                            GetActiveProjConfig(prj.ProjectFile)
                Dim configs As IVCCollection = CType(prj.Configurations, IVCCollection)
                Dim cfg As VCConfiguration = Nothing

                ' cfg ends up as the last configuration whose name contains the active
                ' configuration name and whose platform equals the active platform. Active
                ' ["Debug","Win32"] matches "Debug|Win32", and Contains also matches a name such
                ' as "DebugDll|Win32". cfg stays Nothing without an active configuration.
                If Not act_config Is Nothing Then
                    For Each config As VCConfiguration In configs
                        Dim platf As String = config.Platform.Name
                        If config.Name.Contains(act_config.Item(0).ToString) And platf.Equals(act_config.Item(1)) Then
                            cfg = config
                        End If
                    Next

                End If
                strProduct = Nothing
                Dim filesCol As IVCCollection = CType(prj.Files, IVCCollection)
                ' The selected item is looked up by name among the project's files. A project or
                ' folder selection finds no file, so the file-specific checks are skipped.
                Dim itemFile As VCFile = filesCol.Item(SelItemObj.Name)
                If Not itemFile Is Nothing Then
                    fileExt = itemFile.Extension
                    Dim strExt As String = VSCommonLib.VSObvitorEnv.GetSrcFilter("QAC", prj.ProjectFile, True, "") + ";" + _
                                                  VSCommonLib.VSObvitorEnv.GetSrcFilter("QACPP", prj.ProjectFile, True, "")
                    ' Headers are handled before Compile As. A header file type or an extension in
                    ' either product's header filter hands the decision to GetProductHeaders.
                    If itemFile.FileType = eFileType.eFileTypeCppHeader Or VSCommonLib.VSObvitorEnv.ExtInSrcFilter(fileExt, strExt) Then
                        strProduct = GetProductHeaders(prj.ProjectFile)
                        LogFile.WriteLog("Get product: header file: " + itemFile.Name + " : " + strProduct)
                        Return strProduct
                    End If

                    Dim strCA As String = GetCompileAs(itemFile)

                    If String.IsNullOrEmpty(strCA) Then
                        LogFile.WriteLog("GetProduct: " + SelItemObj.Name + " No file configuration")
                        strCA = Nothing
                    End If


                    ' A file-level Compile As that differs from the project level replaces it and
                    ' is recorded in CompileAsProp. An empty or Nothing file value keeps the
                    ' project value.
                    If Not String.IsNullOrEmpty(strCA) And strCA <> compileAs Then
                        compileAs = strCA
                        CompileAsProp = compileAs
                    End If
                    Dim srcFilterQac As String = VSCommonLib.VSObvitorEnv.GetSrcFilter("QAC", prj.ProjectFile, False, "")
                    Dim srcFilterQACPP As String = VSCommonLib.VSObvitorEnv.GetSrcFilter("QACPP", prj.ProjectFile, False, "")

                    ' The extension must appear in at least one product's source filter; otherwise
                    ' the result is Nothing.
                    If String.IsNullOrEmpty(fileExt) Or Not _
                        VSCommonLib.VSObvitorEnv.ExtInSrcFilter(fileExt, srcFilterQac + ";" + srcFilterQACPP) Then

                        strProduct = Nothing
                        LogFile.WriteLog("Cannot obtain product for item " + itemFile.Name)
                        Return strProduct
                    End If

                    ' For make-style configurations the product comes from the filters alone.
                    ' QACPP is tested second, so it wins when both filters match and both versions
                    ' exist. A Nothing cfg throws here, and the NullReferenceException handler
                    ' returns Nothing.
                    If isMakeUtility(cfg) Then
                        If VSCommonLib.VSObvitorEnv.ExtInSrcFilter(fileExt, srcFilterQac) And Not String.IsNullOrEmpty(strVerQac) Then
                            strProduct = "QAC"
                        End If

                        If VSCommonLib.VSObvitorEnv.ExtInSrcFilter(fileExt, srcFilterQACPP) And Not String.IsNullOrEmpty(strVerQacPP) Then
                            strProduct = "QACPP"
                        End If
                        LogFile.WriteLog("GetProduct: MakeUtility: " + strProduct)
                        Return strProduct
                    End If

                End If

                ' The compared values are the enum member names produced by GetCompileAs, such as
                ' "compileAsC".
                Select Case compileAs
                    Case "compileAsC"
                        strProduct = "QAC"

                    Case "compileAsCPlusPlus"
                        strProduct = "QACPP"

                    Case "compileAsDefault"
                        ' With one product installed, that product is the default, and the
                        ' extension filters may switch it; the QACPP filter is tested last. For
                        ' example, with only QACPP installed, "x.c" in the QAC filter becomes
                        ' "QAC", and the final version check below then clears it to Nothing.
                        If Not String.IsNullOrEmpty(strVerQac) And String.IsNullOrEmpty(strVerQacPP) Then
                            strProduct = "QAC"
                            If Not String.IsNullOrEmpty(fileExt) And _
                               VSCommonLib.VSObvitorEnv.ExtInSrcFilter(fileExt, srcFQac) Then
                                strProduct = "QAC"
                            End If
                            If Not String.IsNullOrEmpty(fileExt) And _
                               VSCommonLib.VSObvitorEnv.ExtInSrcFilter(fileExt, srcFQacPP) Then
                                strProduct = "QACPP"
                            End If

                        End If
                        If String.IsNullOrEmpty(strVerQac) And Not String.IsNullOrEmpty(strVerQacPP) Then
                            strProduct = "QACPP"
                            If Not String.IsNullOrEmpty(fileExt) And _
                               VSCommonLib.VSObvitorEnv.ExtInSrcFilter(fileExt, srcFQac) Then
                                strProduct = "QAC"
                            End If
                            If Not String.IsNullOrEmpty(fileExt) And _
                               VSCommonLib.VSObvitorEnv.ExtInSrcFilter(fileExt, srcFQacPP) Then
                                strProduct = "QACPP"
                            End If
                        End If
                        If Not String.IsNullOrEmpty(strVerQac) And Not String.IsNullOrEmpty(strVerQacPP) Then
                            ' With both products installed, a product is chosen only for an item
                            ' that has a ProjectItem with a ConfigurationManager and no Project.
                            ' Its lowercased extension decides, QACPP tested last. Other items
                            ' keep Nothing.
                            If SelItemObj.Project Is Nothing AndAlso _
                                SelItemObj.ProjectItem.ConfigurationManager IsNot Nothing Then
                                ' With both products installed, the extension is taken from the
                                ' item name. For example "main.cpp" and "a.b.cpp" give ".cpp".
                                fileExt = System.IO.Path.GetExtension(SelItemObj.Name).ToLower
                                If VSCommonLib.VSObvitorEnv.ExtInSrcFilter(fileExt, srcFQac) Then
                                    strProduct = "QAC"
                                End If
                                If VSCommonLib.VSObvitorEnv.ExtInSrcFilter(fileExt, srcFQacPP) Then
                                    strProduct = "QACPP"
                                End If
                            End If
                        End If
                End Select

                ' For solution-level selections the installed products decide: only QAC gives
                ' "QAC", only QACPP gives "QACPP", and both installed gives Nothing.
                If isSolutionFolder(SelItemObj) Or isSolutionRoot(SelItemObj) Then
                    If String.IsNullOrEmpty(strVerQac) And Not String.IsNullOrEmpty(strVerQacPP) Then
                        strProduct = "QACPP"
                    End If

                    If Not String.IsNullOrEmpty(strVerQac) And String.IsNullOrEmpty(strVerQacPP) Then
                        strProduct = "QAC"
                    End If

                    If Not String.IsNullOrEmpty(strVerQac) And Not String.IsNullOrEmpty(strVerQacPP) Then
                        strProduct = Nothing
                    End If

                End If
                ' And binds tighter than Or, so this reads (QAC without a QAC version) Or (QACPP
                ' without a QACPP version): a product that is not installed is never returned.
                If strProduct = "QAC" And String.IsNullOrEmpty(strVerQac) Or _
                strProduct = "QACPP" And String.IsNullOrEmpty(strVerQacPP) Then
                    strProduct = Nothing
                End If

                ' A Nothing product is concatenated as an empty string in the log line.
                LogFile.WriteLog("GetProduct: " + strProduct + " Item: " + SelItemObj.Name)


            End If

        Catch ex1 As NullReferenceException
            LogFile.WriteLog("GetProduct: NullReferenceException")
            Return Nothing

        Catch ex2 As COMException
            LogFile.WriteLog(ex2.ToString())
            Return Nothing

        Catch ex As Exception
            LogFile.WriteLog("GetProduct: " + ex.ToString)
            strProduct = Nothing

            ' Other failures show the dialog and return Nothing.
            System.Windows.Forms.MessageBox.Show("Cannot obtain product name!" & vbNewLine _
                         + "See Analyse File section in ""Readme"" file.", VsMessage, System.Windows.Forms.MessageBoxButtons.OK, _
                         System.Windows.Forms.MessageBoxIcon.Error)

        End Try

        Return strProduct


    End Function

    Public Shared Function GetOutputFileDirectory(ByVal product As String, _
                            ByRef selItem As SelectedItem, ByRef fileName As String) As String

        Dim cfg As ArrayList
        Dim outputDir As String = Nothing
        Dim prjName As String = Nothing
        Dim finalPath As String
        Dim cfgFolder As String = ""
        Dim platfFolder As String = ""
        Dim prjFolder As String = ""

        Try
            ' Both the output root and the active configuration come from the active project, not
            ' from selItem's project.
            outputDir = GetOutputDir(product)
            cfg = GetActiveProjConfig()

            ' selItem must be a project item. A project-node selection has no ProjectItem, and the
            ' outer handler then shows the dialog and returns Nothing.
            prjName = selItem.ProjectItem.ContainingProject.Name

            If Not cfg Is Nothing Then
                platfFolder = cfg.Item(1).ToString
                cfgFolder = cfg.Item(0).ToString
            End If

            Dim projItems As ProjectItems = selItem.ProjectItem.ContainingProject.ProjectItems

            ' find header file in project to get output directory
            finalPath = FindFileFolders(projItems, fileName)

            ' For example, root "C:\o\", project "App", product "QAC", active Debug/Win32 and file
            ' in folder "Src" give "C:\o\App_QAC\output\Win32Debug\Src\". Platform and
            ' configuration are joined with no separator.
            prjFolder = prjName + "_" + product + "\output\"

            prjFolder = prjFolder + platfFolder + cfgFolder + "\"

            ' keep the project folder structure only when repository output is set
            If Not (GetCBRepOutput(product)) Then
                ' Without CBRepOutput every file of the project goes into the same configuration
                ' folder, ignoring the project's folder structure.
                finalPath = ""
            End If

            ' A Nothing finalPath, meaning the file was not found, is concatenated as "" in VB.
            prjFolder = outputDir + prjFolder + finalPath

            Try
                ' if the outputDirectory doesn't exists create the full hierarchy of folders
                If Not Directory.Exists(prjFolder) Then

                    ' CreateDirectory creates every missing parent folder as well.
                    Directory.CreateDirectory(prjFolder)

                End If
            Catch ex1 As PathTooLongException
                LogFile.WriteLog("Path too long. Length = " & prjFolder.Length)
                ' A path that is too long is logged and "" is returned instead of a folder.
                prjFolder = ""

            Catch ex2 As Exception
                LogFile.WriteLog("Cannot create output directory for project " + ex2.ToString)
                System.Windows.Forms.MessageBox.Show( _
                          "Cannot create output directory for project " + ex2.ToString, _
                          VsMessage, System.Windows.Forms.MessageBoxButtons.OK, _
                          System.Windows.Forms.MessageBoxIcon.Error)
            End Try

        Catch ex As Exception
            LogFile.WriteLog("getOutputFileDirectory:" + ex.ToString)
            System.Windows.Forms.MessageBox.Show( _
                        "Cannot create output directory for project " + ex.ToString, _
                        VsMessage, System.Windows.Forms.MessageBoxButtons.OK, _
                        System.Windows.Forms.MessageBoxIcon.Error)
        End Try

        LogFile.WriteLog("getOutputFileDirectory: " + prjFolder)

        Return prjFolder

    End Function

    '   returns the relative path of the folders in the project that contain the given file, Nothing
    '   when no folder holds it
    Private Shared Function FindFileFolders(ByRef projitems As ProjectItems, _
                                            ByRef pattern As String) As String

        Dim item As ProjectItem = Nothing
        Dim folderPath As String = ""

        For Each item In projitems

            ' File items are matched on their first file name without case, so pattern must be
            ' given in the same full-path form that FileNames(0) returns.
            If TypeOf item.Object Is VCFile Then
                Dim prjItem As String = item.FileNames(0)

                If String.Compare(pattern, prjItem, True) = 0 Then
                    folderPath = ""
                    Return folderPath
                End If


            Else
                ' this project item has sub-items (another folders)
                If item.ProjectItems Is Nothing Then
                    ' An item that is neither a VC file nor has sub-items returns "", which ends
                    ' the whole search as though the file were at the top level.
                    folderPath = ""
                    Return folderPath
                End If

                ' Folder names are joined with backslashes, e.g. "Source\" then "Source\Sub\".
                ' A folder without the file gives Nothing, and the search goes on.
                folderPath = FindFileFolders(item.ProjectItems, pattern)
                If folderPath IsNot Nothing Then
                    folderPath = item.Name + "\" + folderPath
                    Return folderPath
                End If

            End If

        Next

        ' Nothing means no match at this level; the caller above then moves on to its next folder.
        Return Nothing

    End Function


    ' Determines which project configuration is active
    Public Shared Function GetActiveProjConfig(Optional ByVal vcprojName As String = "") As ArrayList

        Dim act_conf As New ArrayList()
        Dim pro As Project


        Try
            ' The result is [configuration name, platform name], for example ["Debug","Win32"].
            Dim prjVc As VCProject = If(String.IsNullOrEmpty(vcprojName), GetActiveVCProject(), GetVCProjByName(vcprojName))

            If prjVc Is Nothing Then
                ' With no VC project found, the solution-context lookup is tried. It resolves the
                ' project the same way and then returns Nothing.
                act_conf = GetActiveVCProjConfig(vcprojName)

            Else

                vcprojName = prjVc.ProjectFile
                ' ProjectFile is the full path matched against the DTE project's FullName, so the
                ' configuration is read from the same project.
                pro = GetActiveProject(vcprojName)

                If (pro Is Nothing) Then
                    act_conf = GetActiveVCProjConfig(vcprojName)
                Else

                    With pro.ConfigurationManager
                        Dim conf As Configuration = .ActiveConfiguration

                        act_conf.Add(conf.ConfigurationName)
                        act_conf.Add(conf.PlatformName)
                    End With

                End If
            End If

        Catch ex As ArgumentException
            ' get cast exception due to appear of a message in VS 2003. 
            act_conf = GetActiveVCProjConfig(vcprojName)

        Catch ex1 As NullReferenceException
            LogFile.WriteLog("ActiveConfig: NullReferenceException")
            Return Nothing

        Catch ex As Exception
            LogFile.WriteLog("ActiveConfig: " + ex.ToString)
            Return Nothing
        End Try

        Return act_conf

    End Function

    Public Shared Function GetActiveProject(ByVal vcprojName As String) As EnvDTE.Project

        Dim prm As EnvDTE.Project = Nothing

        If String.IsNullOrEmpty(vcprojName) Then

            ' With no name, the first solution project is returned whatever its kind; the
            ' collection is 1-based.
            prm = dteAddin.Solution.Projects.Item(1)

        Else

            For Each prj As EnvDTE.Project In dteAddin.Solution.Projects
                If Not prj.Object Is Nothing Then
                    ' Only top-level projects are compared, by exact case-sensitive FullName. No
                    ' match returns Nothing.
                    If prj.FullName.Equals(vcprojName) Then
                        Return prj
                    End If

                End If
            Next

        End If

        Return prm
    End Function

    Public Shared Function GetActiveVCProjConfig(Optional ByVal vcprojName As String = "") As ArrayList

        Dim act_conf As New ArrayList()
        Dim sb As SolutionBuild
        Dim scfg As SolutionConfiguration
        Dim prjVc As VCProject = Nothing

        Try
            
            If String.IsNullOrEmpty(vcprojName) Then
                prjVc = GetActiveVCProject
            Else
                prjVc = GetVCProjByName(vcprojName)
            End If


            sb = dteAddin.Solution.SolutionBuild

            ' Or evaluates both sides. With no active solution configuration or no project, the
            ' result is Nothing.
            If (sb.ActiveConfiguration Is Nothing) Or prjVc Is Nothing Then
                Return Nothing
            End If

            scfg = sb.SolutionConfigurations.Item(sb.ActiveConfiguration.Name)

            Dim prjFileName As String
            prjFileName = System.IO.Path.GetFileName(prjVc.ProjectFile).ToUpperInvariant()
            Dim scc As SolutionContexts = scfg.SolutionContexts

            Dim i As Integer

            ' Contexts are matched by the upper-cased project file name as a suffix. Two projects
            ' "A\App.vcxproj" and "B\App.vcxproj" both match and add four entries, but callers
            ' read only the first two.
            For i = 1 To scc.Count
                Dim cc As SolutionContext = scc.Item(i)

                If cc.ProjectName.ToUpperInvariant().EndsWith(prjFileName) Then

                    act_conf.Add(cc.ConfigurationName)
                    act_conf.Add(cc.PlatformName)

                End If

            Next

        Catch ex As Exception
            LogFile.WriteLog("ActiveVCConfig: " + ex.ToString)
            Return Nothing
        End Try
        Return act_conf
    End Function

    '************************************General****************************************************

    ' Do the check for qavs6, qacpp6 and qavs application installed
    Public Shared Function CheckProductsInstalled() As Boolean

        ' set product installed
        Dim qacPath As String
        Dim qacPPPath As String
        Dim settings As New VSCommonLib.MySettings()


        ' user application data folder
        Dim patchCfgFile As String
        Dim strUserPath As String
        Dim pathUserAddinInit As String
        Dim pathUserCfgDlg As String
        Dim strQacPers As String
        Dim strQacPPPers As String
        Dim pathSourceAddinInit As String
        Dim pathSourceCfgDlg As String
        Dim pathSourceQacPers As String
        Dim pathSourceQacPersPP As String

        Dim noProductFound As Boolean = False
        Dim qacMissing As Boolean
        Dim qacppMissing As Boolean

        patchCfgFile = VSCommonLib.VSObvitorEnv.GetAddinInitFile()

        settings.DocumentName = patchCfgFile
        Dim qaVer As String = settings.MyGet("QACVersion")
        Dim qaPPver As String = settings.MyGet("QAC++Version")
        ' A trailing backslash is trimmed so that "\bin" is appended once: "C:\QAC\" gives
        ' "C:\QAC\bin".
        qacPath = (settings.MyGet("QACPath")).TrimEnd("\"c)
        qacPPPath = (settings.MyGet("QACPPPath")).TrimEnd("\"c)
 
        strUserPath = VSCommonLib.VSObvitorEnv.GetUserAppFolder()
        pathSourceAddinInit = VSCommonLib.VSObvitorEnv.QADllLoc
        qacMissing = False

        ' A product counts as installed only if its bin folder exists. Otherwise its path and
        ' version are blanked in the init file.
        If Not System.IO.Directory.Exists(qacPath + "\bin") Then

            qacPath = ""
            settings.Save_Config_Parameter("QACPath", "", patchCfgFile)
            settings.Save_Config_Parameter("QACVersion", "", patchCfgFile)
            qacMissing = True
        End If

        qacppMissing = False

        If Not System.IO.Directory.Exists(qacPPPath + "\bin") Then

            qacPPPath = ""
            settings.Save_Config_Parameter("QACPPPath", "", patchCfgFile)
            settings.Save_Config_Parameter("QAC++Version", "", patchCfgFile)
            qacppMissing = True
        End If

        ' True only when both products are missing.
        noProductFound = qacMissing And qacppMissing

        ' paths for source/dest QaAddin.xml file
        pathUserAddinInit = strUserPath + "bin\" + My.Resources.AddinInitFile
        pathUserCfgDlg = strUserPath + "bin\" + My.Resources.ConfigDialogFile
        strQacPers = strUserPath + "QAC\qavs.cfg"
        strQacPPPers = strUserPath + "QACPP\qavs.cfg"


        pathSourceCfgDlg = pathSourceAddinInit + "bin\" + My.Resources.ConfigDialogFile
        pathSourceQacPers = pathSourceAddinInit + "qac\qavs.cfg"
        pathSourceQacPersPP = pathSourceAddinInit + "qacpp\qavs.cfg"

        ' With exactly one product present, the defaults are forced into the source and user
        ' config dialog files and into the four qavs.cfg copies. With both or neither present,
        ' none of these files are touched.
        If qacppMissing And Not qacMissing Then
            settings.Save_Config_Parameter("ProductForHeaders.Text", "QAC", pathSourceCfgDlg)
            settings.Save_Config_Parameter("ProductForAnalyseAll.Text", "QAC", pathSourceCfgDlg)
            settings.Save_Config_Parameter("CBAnalyseAll.Checked", "True", pathSourceCfgDlg)
            settings.Save_Config_Parameter("ProductForHeaders.Text", "QAC", pathUserCfgDlg)
            settings.Save_Config_Parameter("ProductForAnalyseAll.Text", "QAC", pathUserCfgDlg)
            settings.Save_Config_Parameter("CBAnalyseAll.Checked", "True", pathUserCfgDlg)

            settings.Save_Config_Parameter("CBAnalyseAll.Checked", "True", pathSourceQacPers)
            settings.Save_Config_Parameter("CBAnalyseAll.Checked", "False", pathSourceQacPersPP)
            settings.Save_Config_Parameter("CBAnalyseAll.Checked", "True", strQacPers)
            settings.Save_Config_Parameter("CBAnalyseAll.Checked", "False", strQacPPPers)

        End If

        If Not qacppMissing And qacMissing Then
            settings.Save_Config_Parameter("ProductForHeaders.Text", "QACPP", pathSourceCfgDlg)
            settings.Save_Config_Parameter("ProductForAnalyseAll.Text", "QACPP", pathSourceCfgDlg)
            settings.Save_Config_Parameter("CBAnalyseAll.Checked", "True", pathSourceCfgDlg)
            settings.Save_Config_Parameter("ProductForHeaders.Text", "QACPP", pathUserCfgDlg)
            settings.Save_Config_Parameter("ProductForAnalyseAll.Text", "QACPP", pathUserCfgDlg)
            settings.Save_Config_Parameter("CBAnalyseAll.Checked", "True", pathUserCfgDlg)

            settings.Save_Config_Parameter("CBAnalyseAll.Checked", "False", pathSourceQacPers)
            settings.Save_Config_Parameter("CBAnalyseAll.Checked", "True", pathSourceQacPersPP)
            settings.Save_Config_Parameter("CBAnalyseAll.Checked", "False", strQacPers)
            settings.Save_Config_Parameter("CBAnalyseAll.Checked", "True", strQacPPPers)
        End If


        ' File.Copy without overwrite needs the target to be absent, so the old user copy is
        ' deleted first; File.Delete does not throw for a missing file. The copy carries any paths
        ' blanked above. There is no handler, so errors reach SetUserProfile.
        System.IO.File.Delete(pathUserAddinInit)
        System.IO.File.Copy(patchCfgFile, pathUserAddinInit)

        Return noProductFound

    End Function

    Public Shared Sub SetUserProfile()
        Dim pathSourceAddinInit As String
        Dim pathSourceCfgDlg As String
        Dim applData As Boolean = False
        Dim userDataUpdated As Boolean = False
        Dim noProductFound As Boolean = False
        Dim addinInitSource As String
        Dim strAppPath As String
        Dim pathUserAddinInit As String
        Dim pathUserCfgDlg As String
        Dim strQac As String
        Dim strQacpp As String


        Try

            addinInitSource = VSCommonLib.VSObvitorEnv.GetAddinInitFile()
            strAppPath = VSCommonLib.VSObvitorEnv.GetUserAppFolder
            pathSourceAddinInit = VSCommonLib.VSObvitorEnv.QADllLoc

            pathUserAddinInit = strAppPath + "bin\" + My.Resources.AddinInitFile
            pathUserCfgDlg = strAppPath + "bin\" + My.Resources.ConfigDialogFile
            strQac = strAppPath + "QAC\"
            strQacpp = strAppPath + "QACPP\"

            ' Three outcomes: a fresh profile (applData), a version change (userDataUpdated), or
            ' nothing to copy.
            If System.IO.Directory.Exists(strAppPath) Then

                If System.IO.File.Exists(pathUserAddinInit) Then
                    Dim installedAddinVersion As String = GetAddinVersion(addinInitSource)
                    Dim userAddinVersion As String = GetAddinVersion(pathUserAddinInit)

                    ' Any difference in AddinVersion between the installed and user init files, in
                    ' either direction, replaces both the init file and the config dialog file.
                    ' Edits the user made in those two files are lost.
                    If (Not installedAddinVersion.Equals(userAddinVersion)) Then

                        System.IO.File.Delete(pathUserAddinInit)
                        System.IO.File.Copy(addinInitSource, pathUserAddinInit)
                        System.IO.File.Delete(pathUserCfgDlg)
                        System.IO.File.Copy(pathSourceAddinInit + "bin\" + My.Resources.ConfigDialogFile, pathUserCfgDlg)
                        userDataUpdated = True

                    End If

                Else
                    applData = True
                End If

            Else
                applData = True
            End If

            If userDataUpdated Then

                Dim strSourceCfgQac As String = pathSourceAddinInit + "qac\"
                Dim strSourceCfgQacPP As String = pathSourceAddinInit + "qacpp\"
                ' Each entry pairs a file name with its product folder. The same name can appear
                ' for both products and is then handled once for each folder.
                Dim arrCfg As New ArrayList()
                arrCfg.Add(New DictionaryEntry(My.Resources.addOpt, "qac"))
                arrCfg.Add(New DictionaryEntry(My.Resources.qacfg, "qac"))
                arrCfg.Add(New DictionaryEntry(My.Resources.qaps, "qac"))
                arrCfg.Add(New DictionaryEntry(My.Resources.win32QC05cmp, "qac"))
                arrCfg.Add(New DictionaryEntry(My.Resources.win32QC08cmp, "qac"))
                arrCfg.Add(New DictionaryEntry(My.Resources.win32QC10cmp, "qac"))
                arrCfg.Add(New DictionaryEntry(My.Resources.armQC05cmp, "qac"))
                arrCfg.Add(New DictionaryEntry(My.Resources.armQC08cmp, "qac"))
                arrCfg.Add(New DictionaryEntry(My.Resources.armQC10cmp, "qac"))
                arrCfg.Add(New DictionaryEntry(My.Resources.qadefanl, "qac"))
                arrCfg.Add(New DictionaryEntry(My.Resources.qadefcmp, "qac"))
                arrCfg.Add(New DictionaryEntry(My.Resources.qadefmsg, "qac"))

                arrCfg.Add(New DictionaryEntry(My.Resources.addOpt, "qacpp"))
                arrCfg.Add(New DictionaryEntry(My.Resources.qacfg, "qacpp"))
                arrCfg.Add(New DictionaryEntry(My.Resources.qaps, "qacpp"))
                arrCfg.Add(New DictionaryEntry(My.Resources.armQP05cmp, "qacpp"))
                arrCfg.Add(New DictionaryEntry(My.Resources.armQP08cmp, "qacpp"))
                arrCfg.Add(New DictionaryEntry(My.Resources.armQP10cmp, "qacpp"))
                arrCfg.Add(New DictionaryEntry(My.Resources.arm05fi, "qacpp"))
                arrCfg.Add(New DictionaryEntry(My.Resources.arm08fi, "qacpp"))
                arrCfg.Add(New DictionaryEntry(My.Resources.arm10fi, "qacpp"))
                arrCfg.Add(New DictionaryEntry(My.Resources.qadefanl, "qacpp"))
                arrCfg.Add(New DictionaryEntry(My.Resources.qadefcmp, "qacpp"))
                arrCfg.Add(New DictionaryEntry(My.Resources.qadefmsg, "qacpp"))

                Dim i As Integer

                For i = 0 To arrCfg.Count - 1
                    Dim DictState As System.Collections.DictionaryEntry
                    DictState = CType(arrCfg.Item(i), System.Collections.DictionaryEntry)
                    Dim strsource As String = ""
                    Dim strdest As String = ""

                    If DictState.Value.ToString() = "qac" Then
                        strsource = strSourceCfgQac
                        strdest = strQac
                    Else
                        strsource = strSourceCfgQacPP
                        strdest = strQacpp
                    End If

                    ' ARM personalities live in the WinCE\ subfolder; the fi files live in
                    ' WinCE\fi\.
                    If DictState.Key.ToString.Equals(My.Resources.armQP05cmp) Or _
                            DictState.Key.ToString.Equals(My.Resources.armQP08cmp) Or _
                            DictState.Key.ToString.Equals(My.Resources.armQP10cmp) Or _
                            DictState.Key.ToString.Equals(My.Resources.armQC05cmp) Or _
                            DictState.Key.ToString.Equals(My.Resources.armQC08cmp) Or _
                            DictState.Key.ToString.Equals(My.Resources.armQC10cmp) Then

                        strsource = strsource + "WinCE\"
                        strdest = strdest + "WinCE\"
                    End If

                    If DictState.Key.ToString.Equals(My.Resources.arm05fi) Or _
                        DictState.Key.ToString.Equals(My.Resources.arm08fi) Or _
                        DictState.Key.ToString.Equals(My.Resources.arm10fi) Then
                        strsource = strsource + "WinCE\fi\"
                        strdest = strdest + "WinCE\fi\"
                    End If

                    ' The user's copy is kept as "<name>.old", replacing any older .old. The
                    ' source copy is then brought in if it exists, so a file missing from the
                    ' source leaves the user with only the .old copy.
                    If System.IO.File.Exists(strdest + DictState.Key.ToString()) Then
                        System.IO.File.Delete(strdest + DictState.Key.ToString() + ".old")
                        System.IO.File.Move(strdest + DictState.Key.ToString(), strdest + DictState.Key.ToString() + ".old")
                    End If

                    If System.IO.File.Exists(strsource + DictState.Key.ToString()) Then
                        System.IO.File.Copy(strsource + DictState.Key.ToString(), strdest + DictState.Key.ToString())
                    End If

                Next
            End If

            If applData Then

                ' A fresh profile gets the bin, QAC and QACPP folders plus copies of the init
                ' file, the config dialog file and both product folders.
                System.IO.Directory.CreateDirectory(strAppPath + "bin")
                System.IO.Directory.CreateDirectory(strAppPath + "QAC")
                System.IO.Directory.CreateDirectory(strAppPath + "QACPP")
                System.IO.File.Copy(VSCommonLib.VSObvitorEnv.GetAddinInitFile, strAppPath + "bin\" + My.Resources.AddinInitFile)
                System.IO.File.Copy(pathSourceAddinInit + "bin\" + My.Resources.ConfigDialogFile, strAppPath + "bin\" + My.Resources.ConfigDialogFile)
                My.Computer.FileSystem.CopyDirectory(pathSourceAddinInit + "qac", strAppPath + "QAC")
                My.Computer.FileSystem.CopyDirectory(pathSourceAddinInit + "qacpp", strAppPath + "QACPP")

            End If

            ' This runs after the copying so that the defaults are written into the user files
            ' just created or refreshed.
            noProductFound = CheckProductsInstalled()

            ' If at least one product installed
            If Not noProductFound Then
                ' set default compiler personalities
                SetPersDefault()
            End If

        Catch ex1 As UnauthorizedAccessException
            ' Lack of permission on the user folder is reported to the user as well as logged.
            System.Windows.Forms.MessageBox.Show("You do not have permission to access """ _
            + VSCommonLib.VSObvitorEnv.GetUserAppFolder + """" & Chr(13) & Chr(10) _
                               + "Contact your Administrator.", VsMessage, System.Windows.Forms.MessageBoxButtons.OK, _
                               System.Windows.Forms.MessageBoxIcon.Error)
            LogFile.WriteLog(ex1.ToString)

        Catch ex As Exception
            LogFile.WriteLog("SetUserProfile: " + ex.ToString)

        End Try

    End Sub

    ' for QAC versions >= 8.1, get compiler personality qaccmp10.p_c
    Public Shared Function SetQACCompPersonality(ByVal qacPath As String, _
                                                 ByVal cmpPersDef As String) As String

        Dim strVer As String = ""
        Dim cmpPers As String = ""

        strVer = VSCommonLib.VSObvitorEnv.Get_QACVersion

        ' Default: the bundled copy under the add-in's qac folder, used for versions below 8.1.
        cmpPers = VSCommonLib.VSObvitorEnv.QADllLoc + "qac\" + cmpPersDef

        ' for versions greater or equal than 8.1
        If Val(strVer) >= 8.1 Then

            ' Val reads only the leading number: "8.1" gives 8.1 and uses the install folder,
            ' "8.0.3" gives 8 and keeps the bundled copy, and an empty version gives 0. qacPath
            ' must end with a backslash.
            Dim pathPers As String = qacPath + "personalities\" + cmpPersDef

            ' check qaccmp10.p_c from QAC install folder
            If System.IO.File.Exists(pathPers) = False Then

                Dim pers81 As String = VSCommonLib.VSObvitorEnv.QADllLoc + "qac\" + My.Resources.win32QC10_81cmp
                ' A missing personality file in the install folder is seeded from the bundled
                ' win32QC10_81cmp file, saved under the name cmpPersDef.
                System.IO.File.Copy(pers81, pathPers)

            End If

            cmpPers = pathPers

        End If

        Return cmpPers

    End Function

    ' get the project converter name for the given Visual Studio version
    Public Shared Function ProjectConverter(ByVal value As String) As String

        Dim prjCnv As String = ""


        ' An unknown version key returns "".
        Select Case value

            Case "2003"
                prjCnv = My.Resources.prjConv03

            Case "2005"
                prjCnv = My.Resources.prjConv05

            Case "2008"
                prjCnv = My.Resources.prjConv08

            Case "2010"
                prjCnv = My.Resources.prjConv10

        End Select

        Return prjCnv

    End Function

    ' get Compile As configuration for project or files
    ' from project ->Properties (or configuration)-> C/C++ tab -> Compile As
    Public Shared Function GetCompileAs(Optional ByVal myFile As VCFile = Nothing) As String

        Dim cpa_name As String = ""

        Try

            Dim name_tool As String
            Dim vcprj As VCProject

            ' The active project is always used, even when myFile belongs to another project.
            vcprj = GetActiveVCProject()

            If vcprj Is Nothing Then
                Return ""

            End If

            Dim act_config As ArrayList = GetActiveProjConfig()
            Dim strConfig As String = ""

            If Not act_config Is Nothing Then
                ' Only the configuration name, such as "Debug", is kept; it is the key for the
                ' file's FileConfigurations below.
                strConfig = act_config.Item(0).ToString

            End If

            ' Get the project's Configuration information

            Dim configs As IVCCollection = CType(vcprj.Configurations, IVCCollection)
            Dim activeConfig As VCConfiguration = Nothing

            If Not act_config Is Nothing Then

                Dim config As VCConfiguration

                For Each config In configs

                    Dim strPlatform As String = config.Platform.Name

                    ' The last configuration matching both name and platform wins. If none
                    ' matches, activeConfig stays Nothing, isMakeUtility throws, and the
                    ' NullReferenceException handler returns "".
                    If config.Name.Contains(act_config.Item(0).ToString) And strPlatform.Equals(act_config.Item(1)) Then

                        activeConfig = config

                    End If

                Next

            End If

            Dim tool As VCCLCompilerTool
            Dim VCtoolObj As Object = Nothing
            Dim toolTypeName As String = ""

            ' Make-style configurations have no compiler Compile As setting, so "" is returned;
            ' GetProduct then decides by extension instead.
            If isMakeUtility(activeConfig) Then
                LogFile.WriteLog("GetCompileAs/ MakeUtility: compileAs = """" ")
                Return ""

            End If

            If Not myFile Is Nothing Then
                Dim filesconfigs As IVCCollection = CType(myFile.FileConfigurations, _
                                            IVCCollection)
                Dim Vfileconfig As VCFileConfiguration = filesconfigs.Item(strConfig)

                VCtoolObj = Vfileconfig.Tool

            Else

                Dim vcCollTools As IVCCollection = CType(activeConfig.Tools, IVCCollection)

                VCtoolObj = (vcCollTools.Item("VCCLCompilerTool"))

            End If

            ' Get the kind of tool to convert to a String
            name_tool = VCtoolObj.GetType.InvokeMember("ToolKind", _
                        BindingFlags.GetProperty, Nothing, VCtoolObj, Nothing).ToString()

            ' TypeName gives the runtime class name, which chooses the interface to cast to. The
            ' shim and the plain tool share VCCLCompilerTool. ToString on CompileAs gives the enum
            ' member name, such as "compileAsC", and any other tool type leaves "".
            toolTypeName = TypeName(VCtoolObj)

            Select Case toolTypeName

                Case "VCCLCompilerToolShim"
                    tool = CType(VCtoolObj, VCCLCompilerTool)

                    cpa_name = tool.CompileAs.ToString
                Case "VCCLCompilerTool"
                    tool = CType(VCtoolObj, VCCLCompilerTool)

                    cpa_name = tool.CompileAs.ToString

                Case "VCCLWCEARMCompilerTool"
                    Dim ARMtool As VCProjectWCEPlatformLibrary.VCCLWCEARMCompilerTool
                    ARMtool = CType(VCtoolObj, VCProjectWCEPlatformLibrary.VCCLWCEARMCompilerTool)
                    cpa_name = ARMtool.CompileAs.ToString

                Case "VCCLWCEMIPSCompilerTool"
                    Dim MIPStool As VCProjectWCEPlatformLibrary.VCCLWCEMIPSCompilerTool
                    MIPStool = CType(VCtoolObj, VCProjectWCEPlatformLibrary.VCCLWCEMIPSCompilerTool)
                    cpa_name = MIPStool.CompileAs.ToString

                Case "VCCLWCESHCompilerTool"
                    Dim SHtool As VCProjectWCEPlatformLibrary.VCCLWCESHCompilerTool
                    SHtool = CType(VCtoolObj, VCProjectWCEPlatformLibrary.VCCLWCESHCompilerTool)
                    cpa_name = SHtool.CompileAs.ToString

                Case "VCCLWCEX86CompilerTool"

                    Dim X86tool As VCProjectWCEPlatformLibrary.VCCLWCEX86CompilerTool
                    X86tool = CType(VCtoolObj, VCProjectWCEPlatformLibrary.VCCLWCEX86CompilerTool)
                    cpa_name = X86tool.CompileAs.ToString

            End Select

        Catch ex1 As NullReferenceException
            LogFile.WriteLog("GetCompileAs: NullReferenceException")
            Return cpa_name

        Catch ex As Exception
            LogFile.WriteLog("GetCompileAs: " + ex.ToString())
            Return cpa_name

        End Try

        Return cpa_name

    End Function

    ' Get VCProject from UserSettings. For a given Project creates a not xml file for User Preferences
    ' the name of this file is given by prjFile + "." + Product + "settings"
    Public Shared Function VCProjectUserSettings( _
                            ByVal vcprojName As String, Optional ByVal product As String = Nothing, _
                            Optional ByRef vcProjectTst As VCProject = Nothing, _
                            Optional ByVal cfgPaltform As String = "", _
                            Optional ByVal onlyCfgFile As Boolean = False) As String

        Dim strCfgFileName As String = ""
        Dim strCfgQa As String
        Dim source As String
        Dim vcproj As VCProject = Nothing

        source = VSCommonLib.VSObvitorEnv.GetUserAppFolder()

        ' if no product get the product
        If String.IsNullOrEmpty(product) = True Then

            ' With no product, GetProduct decides from the first selected item. vcproj is still
            ' Nothing here, so GetProduct uses the active project. The result is lowercased, for
            ' example "qac".
            Dim selItems As SelectedItems = dteAddin.SelectedItems
            Dim SelItemObj As SelectedItem = selItems.Item(1)

            product = GetProduct(SelItemObj, vcproj)
            If String.IsNullOrEmpty(product) Then Return ""

            product = product.ToLowerInvariant

        End If

        ' Name-only mode: no project lookup and no file creation. "C:\p\App.vcxproj" with "qac"
        ' gives "C:\p\App.vcxproj.qacsettings"; an empty name gives "".
        If (onlyCfgFile) Then

            ' special case for Options package
            ' get Configuration file from Option Pages, from PRODUCT_DOCK_Control
            If Not String.IsNullOrEmpty(vcprojName) Then

                strCfgFileName = vcprojName + "." + product + "settings"

            End If

            Return strCfgFileName

        End If

        ' Used when no VC project is found; it also serves as the template for new per-project
        ' files.
        strCfgQa = source + product + "\qavs.cfg"

        ' A project passed in vcProjectTst takes precedence over the name and over the active
        ' project.
        If Not (vcProjectTst Is Nothing) Then
            vcproj = vcProjectTst

        Else
            If (String.IsNullOrEmpty(vcprojName)) Then
                vcproj = GetActiveVCProject

            Else
                vcproj = GetVCProjByName(vcprojName)

            End If

        End If

        ' no vc project
        If vcproj Is Nothing Then
            Return strCfgQa

        End If

        Dim fileRes As String = ""
        Dim strCmpPers As String = ""

        ' The per-project settings file sits next to the project file and is named after the
        ' product.
        strCfgFileName = vcproj.ProjectFile + "." + product + "settings"

        If System.IO.File.Exists(strCfgFileName) Then

            fileRes = strCfgFileName

        Else

            Dim settings As New VSCommonLib.MySettings()
            ' First use: the user's qavs.cfg is copied in, with no handler here, so a missing
            ' template reaches the caller. The title is set, and "set" and TBCompiler.Text are
            ' blanked so the personality is worked out afresh below.
            settings.DocumentName = strCfgFileName

            ' create for project the cfg file with parameters from user profile/qavs.cfg
            File.Copy(strCfgQa, strCfgFileName)

            Dim strCfgTitle As String = ""
            strCfgTitle = GetConfigTitle(product) + ": " + vcproj.Name
            settings.Save_Config_Parameter("ConfigurationQA.Text", strCfgTitle, strCfgFileName)

            settings.Save_Config_Parameter("set", "", strCfgFileName)
            settings.Save_Config_Parameter("TBCompiler.Text", "", strCfgFileName)

            fileRes = strCfgFileName

        End If


        ' Runs on every call, not only for new files. Its return value is unused; the call updates
        ' TBCompiler.Text and "set" in the project file for the given or active platform.
        strCmpPers = GetCompilerPersonality(product, vcproj.ProjectFile, strCfgFileName, False, False, cfgPaltform)

        Return fileRes

    End Function


    'Get the active object of solution. This can be a project, files for a project or customization folders
    Public Shared Function GetVCProjSelItem(Optional ByVal SelItem As SelectedItem = Nothing) As String

        Dim strProjNameTst As String = ""

        Try
            Dim vcProj As VCProject = Nothing
            Dim selItems As SelectedItems = dteAddin.SelectedItems

            If SelItem Is Nothing Then
                ' With no item passed, the first selected item is used.
                SelItem = selItems.Item(1)
            End If

            ' Solution-level selections have no project, so the result is "".
            If (isSolutionFolder(SelItem) Or isSolutionRoot(SelItem)) Then
                vcProj = Nothing
                strProjNameTst = ""
                LogFile.WriteLog("GetVCProjSelItem: No project")
                Return strProjNameTst

            Else
                ' try to see if the Active Item is a project
                ' in this case the SelectedItem.Project will point to the project
                ' otherwise is pointing to name of solution

                If (TypeOf SelItem.Project Is EnvDTE.Project) Then

                    ' A project node is accepted only if isVCProject accepts it.
                    If isVCProject(SelItem.Project) Then

                        vcProj = CType(SelItem.Project.Object, VCProject)

                    End If

                Else

                    ' verify if the selected item refers a file within a project
                    ' in this case ProjectItems object will refer to items within project
                    ' Get the active project by convert Project object at selItem.ProjectItem.ContainingProject

                    If TypeOf SelItem.ProjectItem.Object Is VCFile Then

                        ' For a file, the project that contains it must pass isVCProject.
                        If isVCProject(SelItem.ProjectItem.ContainingProject) Then

                            vcProj = CType(SelItem.ProjectItem.ContainingProject.Object, VCProject)

                        End If

                        ' verify if the selected item refers a folder within a project
                        ' in this case ProjectItems object will point to name of the given folder
                        ' use VCProject object to get the project again

                    ElseIf TypeOf SelItem.ProjectItem.Object Is VCFilter Then

                        ' For a folder (VCFilter), the containing project is cast without the
                        ' isVCProject check.
                        vcProj = CType(SelItem.ProjectItem.ContainingProject.Object, VCProject)
                    End If


                End If

                ' If the selection matched no VC project, vcProj is Nothing here. The handler
                ' logs this and the result is "".
                LogFile.WriteLog("GetVCProjSelItem: " + vcProj.Name)
                ' The result is the full path of the project file, as other lookups such as
                ' GetVCProjByName expect.
                strProjNameTst = vcProj.ProjectFile

            End If

        Catch ex As Exception
            LogFile.WriteLog("GetVCProjSelItem: " + ex.ToString())

        End Try

        Return strProjNameTst

    End Function

    'Return the Visual C/C++ active project by it's name. Also is used from ConfigDialog.
    Public Shared Function GetVCProjByName(ByVal projName As String) As VCProject

        Dim vcproj As VCProject = Nothing
        Try
            ' The name must be the path of an existing file; otherwise the result is Nothing and
            ' the missing path is logged.
            If System.IO.File.Exists(projName) Then

                ' Without a DTE, the project engine is created from the class name in
                ' VCProjEngineObj, so that property must first be set with a supported version
                ' key.
                If dteAddin Is Nothing Then
                    ' if this method is called from Options Package DLL
                    Dim vcProjEngine As VCProjectEngine = CreateObject(VCProjEngineObj)

                    Try
                        vcproj = CType(vcProjEngine.LoadProject(projName), VCProject)

                    Catch ex3 As Exception
                        LogFile.WriteLog("GetVCProjByName: " + ex3.ToString)
                        vcproj = Nothing

                    End Try

                    Return vcproj

                End If

                ' search first in solution folders
                For Each prj As EnvDTE.Project In dteAddin.Solution.Projects

                    ' With a DTE, solution projects and their solution folders are searched for an
                    ' exact, case-sensitive ProjectFile match.
                    If Not prj.Object Is Nothing Then

                        Dim vcproj_tmp As VCProject = FindVCProjectInSolFld(prj, projName)
                        If Not vcproj_tmp Is Nothing Then
                            vcproj = vcproj_tmp

                            Return vcproj

                        End If

                    End If

                Next

            Else

                LogFile.WriteLog("GetVCProjByName: Project file " + projName + " could not be found!")
            End If

        Catch ex1 As Exception
            LogFile.WriteLog("GetVCProjByName: name: " + projName + vbNewLine + ex1.ToString)

        End Try

        Return vcproj

    End Function

    'Get the project object from Visual C/C++; also search in normal solution folders
    Public Shared Function FindVCProjectInSolFld(ByVal prj As EnvDTE.Project, _
                                        Optional ByVal name As String = "") As VCProject

        Dim vcproj As VCProject = Nothing

        Try
            If prj IsNot Nothing Then

                ' For a VC project: with no name the first one found is returned; with a name it
                ' must equal ProjectFile exactly. A mismatch gives Nothing without looking
                ' further.
                If isVCProject(prj) Then

                    Dim vcproj_tmp As VCProject = _
                        CType(prj.Object, VCProject)

                    If prj.Object IsNot Nothing Then
                        If String.IsNullOrEmpty(name) Then
                            vcproj = vcproj_tmp
                            Return vcproj_tmp
                        Else
                            If name.Equals(vcproj_tmp.ProjectFile) Then
                                vcproj = vcproj_tmp
                                Return vcproj
                            End If
                        End If

                    End If

                Else
                    ' check Visual Studio documentation for Project.Kind property for more details
                    If prj.Kind.Equals("{66A26720-8FB5-11D2-AA7E-00C04F688DDE}") Then

                        ' For a project of this Kind, each item's SubProject is searched
                        ' recursively. Plain items have no SubProject and return Nothing at entry.
                        ' Projects of other kinds give Nothing.
                        For Each projitem As ProjectItem In prj.ProjectItems

                            ' recursive search for project
                            vcproj = FindVCProjectInSolFld(projitem.SubProject, name)

                            If Not vcproj Is Nothing Then

                                Return vcproj

                            End If

                        Next

                    End If

                End If

            End If

        Catch ex1 As NullReferenceException
            LogFile.WriteLog("FindVCProjectInSolFld: System.NullReferenceException: cannot find " + name)

            Return Nothing

        Catch ex As Exception
            LogFile.WriteLog("FindVCProjectInSolFld: " & ex.ToString)

            Return Nothing

        End Try

        Return vcproj

    End Function

    ' get the configuration title for the given product and Visual Studio version
    Public Shared Function GetConfigTitle(ByVal product As String) As String

        Dim strTitle As String = ""
        Dim strVersion As String = VsVersion

        ' Only "QAC", compared without case, selects the QAC titles; every other product gets the
        ' QACPP titles. An unknown version key gives "".
        If product.ToUpperInvariant.Equals("QAC") Then

            Select Case strVersion
                Case "2003"
                    strTitle = My.Resources.qacConfTxt03

                Case "2005"
                    strTitle = My.Resources.qacConfTxt05

                Case "2008"
                    strTitle = My.Resources.qacConfTxt08

                Case "2010"
                    strTitle = My.Resources.qacConfTxt10

            End Select

        Else

            Select Case strVersion
                Case "2003"
                    strTitle = My.Resources.qacppConfTxt03

                Case "2005"
                    strTitle = My.Resources.qacppConfTxt05

                Case "2008"
                    strTitle = My.Resources.qacppConfTxt08

                Case "2010"
                    strTitle = My.Resources.qacppConfTxt10

            End Select

        End If


        Return strTitle

    End Function


    ' returns the Project Include Directory in String format delimited by ;
    ' and fill-up the exclDir with excluded directories found in project
    Public Shared Function GetIncludeDirProject(ByVal projVC As VCProject, _
                                    ByVal cfgName As String, ByRef exclDir As ArrayList) As String

        Dim incl_dir As String = ""
        Dim referenceDirs As String = ""
        Dim includeDirs As String = ""
        Dim includeArr() As String = Nothing
        Dim libraryDirs As String = ""
        Dim exclDirStr As String = ""
        Dim delim As String = ",;"
        Dim PlatfActive As String = ""

        Dim listIncdir As New ArrayList()
        Dim prjDir As String = ""
        Dim currrDir As String = ""
        Dim platforms As IVCCollection = Nothing
        Dim cfg As VCConfiguration = Nothing
        Dim coll As IVCCollection = Nothing

        Dim i As Integer
        Dim charTrim As String
        Dim platfWinCE As VCProjectWCEPlatformLibrary.VCPlatformWCE
        Dim platform As VCPlatform
        Dim excludedFlds() As String
        Dim tst() As String
        Dim value As String


        Try
            If projVC Is Nothing Then
                ' "none" means no project was given; Nothing means a failure. Otherwise the result
                ' is a ";"-terminated list of directories, possibly "".
                Return "none"
            End If

            prjDir = projVC.ProjectDirectory
            platforms = CType(projVC.Platforms, IVCCollection)
            coll = CType(projVC.Configurations, IVCCollection)
            ' cfgName is the key passed to Configurations.Item, and that configuration's platform
            ' decides which directory lists are read.
            cfg = CType(coll.Item(cfgName), VCConfiguration)

            Dim plat As VCPlatform = CType(cfg.Platform, VCPlatform)
            PlatfActive = plat.Name

            ' For versions other than My.Resources.vs10, Win32 is read from the Win32 platform
            ' object and any other platform through the WinCE platform interface. For that version
            ' the active platform is read generically.
            If Not VsVersion.Equals(My.Resources.vs10) Then
                If (PlatfActive).Equals("Win32") Then

                    platform = platforms.Item("Win32")
                    If Not platform Is Nothing Then
                        includeDirs = platform.IncludeDirectories
                        incl_dir = platform.ExecutableDirectories
                        referenceDirs = platform.ReferenceDirectories
                        libraryDirs = platform.LibraryDirectories
                        exclDirStr = platform.ExcludeDirectories
                    End If

                Else
                    platfWinCE = platforms.Item(PlatfActive)

                    If Not platfWinCE Is Nothing Then

                        If (Not String.IsNullOrEmpty(platfWinCE.IncludeDirectories)) Then
                            includeDirs = platfWinCE.IncludeDirectories
                        End If

                        If Not String.IsNullOrEmpty(platfWinCE.ExecutableDirectories) Then
                            incl_dir = platfWinCE.ExecutableDirectories
                        End If

                        If Not String.IsNullOrEmpty(platfWinCE.ReferenceDirectories) Then
                            referenceDirs = platfWinCE.ReferenceDirectories
                        End If

                        If Not String.IsNullOrEmpty(platfWinCE.LibraryDirectories) Then
                            libraryDirs = platfWinCE.LibraryDirectories
                        End If

                        If Not String.IsNullOrEmpty(platfWinCE.ExcludeDirectories) Then
                            exclDirStr = platfWinCE.ExcludeDirectories
                        End If

                    End If

                End If

            Else
                platform = platforms.Item(PlatfActive)
                If Not platform Is Nothing Then
                    includeDirs = platform.IncludeDirectories
                    incl_dir = platform.ExecutableDirectories
                    referenceDirs = platform.ReferenceDirectories
                    libraryDirs = platform.LibraryDirectories
                    exclDirStr = platform.ExcludeDirectories
                End If
            End If

            ' The four lists are joined with ";". Include "a;b" and three empty lists give
            ' "a;b;;;"; the empty parts are dropped later.
            incl_dir = includeDirs + ";" + incl_dir + ";" + referenceDirs + ";" + libraryDirs

            LogFile.WriteLog("Tool includes: " + incl_dir)

            currrDir = prjDir
            ' Relative entries are resolved by GetFullPath against the project directory. The
            ' process current directory stays changed after this method returns.
            System.IO.Directory.SetCurrentDirectory(currrDir)

            charTrim = Chr(34) + "'"
            i = 0
            'get project includes
            If String.IsNullOrEmpty(incl_dir) = False Then
                includeArr = incl_dir.Split(delim.ToCharArray)

                excludedFlds = Nothing

                If Not String.IsNullOrEmpty(exclDirStr) Then
                    ' Exclusions are macro-expanded first, then split on "," or ";".
                    exclDirStr = cfg.Evaluate(exclDirStr.Trim())
                    excludedFlds = exclDirStr.Split(delim.ToCharArray)
                End If

                ' fill-up ArrayList with excluded dirs from user settings
                If Not excludedFlds Is Nothing Then
                    For i = 0 To excludedFlds.Length - 1

                        ' exclDir is appended to and never cleared, so a list reused across calls
                        ' keeps growing.
                        exclDir.Add(excludedFlds(i).Trim)

                    Next
                End If

                ' Each macro is added both raw and evaluated, so an include entry is excluded
                ' whether it is written with the macro or with the macro's expanded path.
                exclDir.Add("$(WindowsSdkDir)")
                exclDir.Add(cfg.Evaluate("$(WindowsSdkDir)"))
                exclDir.Add("$(VSInstallDir)")
                exclDir.Add(cfg.Evaluate("$(VSInstallDir)"))
                exclDir.Add("$(ProgramFiles)")
                exclDir.Add(cfg.Evaluate("$(ProgramFiles)"))
                exclDir.Add("$(FrameworkSDKDir)")
                exclDir.Add(cfg.Evaluate("$(FrameworkSDKDir)"))
                exclDir.Add("$(FrameworkDir)")
                exclDir.Add(cfg.Evaluate("$(FrameworkDir)"))
                exclDir.Add("$(SystemRoot)")
                exclDir.Add(cfg.Evaluate("$(SystemRoot)"))
                exclDir.Add("$(FxCopDir)")
                exclDir.Add(cfg.Evaluate("$(FxCopDir)"))

                ' clean-up excludedDir from "" values
                While exclDir.Contains("")
                    exclDir.Remove("")
                End While

                For i = 0 To includeArr.Length - 1
                    ' Each entry is macro-expanded and split. An entry that expands to several
                    ' parts, for example a macro holding "x;y", is skipped entirely, and an entry
                    ' that expands to nothing is skipped too.
                    tst = cfg.Evaluate(includeArr(i).Trim).Split(delim.ToCharArray)

                    ' get project specific directories

                    If tst.Length <= 1 Then
                        If tst.Length = 1 AndAlso String.IsNullOrEmpty(tst(0)) Then
                            Continue For
                        Else

                            If (PlatfActive).Equals("Win32") Then

                                ' Win32 keeps an entry only if its raw text avoids the four macros
                                ' and the exclusion list. The kept entry is evaluated, stripped of
                                ' quotes, made absolute, and added once: duplicates are detected
                                ' by exact, case-sensitive match.
                                If includeArr(i).IndexOf("$(VCInstallDir)") < 0 _
                                    And includeArr(i).IndexOf("$(WindowsSdkDir)") < 0 _
                                    And includeArr(i).IndexOf("$(FrameworkSDKDir)") < 0 _
                                    And includeArr(i).IndexOf("$(FxCopDir)") < 0 _
                                    And Not IsExcludedDir(includeArr(i), exclDir, cfg) Then

                                    includeArr(i) = cfg.Evaluate(includeArr(i).Trim())
                                    includeArr(i) = includeArr(i).Trim(charTrim.ToCharArray)

                                    If Not String.IsNullOrEmpty(includeArr(i)) _
                                        And listIncdir.IndexOf( _
                                        System.IO.Path.GetFullPath(includeArr(i))) < 0 Then

                                        listIncdir.Add(System.IO.Path.GetFullPath(includeArr(i)))

                                    End If

                                End If


                            Else
                                ' Other platforms keep every non-empty entry, with no exclusion
                                ' test and no duplicate check.
                                includeArr(i) = cfg.Evaluate(includeArr(i).Trim())
                                includeArr(i) = includeArr(i).Trim(charTrim.ToCharArray)

                                If Not String.IsNullOrEmpty(includeArr(i)) Then
                                    listIncdir.Add(System.IO.Path.GetFullPath(includeArr(i)))
                                End If

                            End If
                        End If
                    End If
                Next

            End If

        Catch ex As Exception
            LogFile.WriteLog(ex.ToString)
            Return Nothing

        End Try

        LogFile.WriteLog("Include directories for project created")

        value = ""
        For i = 0 To listIncdir.Count - 1
            ' For example, "C:\p\inc" and "C:\lib\inc" give "C:\p\inc;C:\lib\inc;", with a
            ' trailing separator.
            value = value & listIncdir(i) & ";"
        Next

        Return value
    End Function

    'given an include directory from project see if it is on the exclusion list
    Public Shared Function IsExcludedDir(ByVal includeDir As String, ByRef exclDir As ArrayList, _
                                ByRef cfg As VCConfiguration) As Boolean

        Dim findFld As Boolean = False
        Dim i As Integer

        ' check only excludeDir. if in Visual Studio the specified folder path is not correct, 
        ' it goes to relative path of vcproj and IsExcludedDir will not recognize it as
        ' the higher folder gets automatically added to the include paths. 
        ' to avoid problem, in user profile the user will set windows CE specific path, not the relative one.

        For i = 0 To exclDir.Count - 1

            ' Substring test on the raw include text, case-sensitive: "$(ProgramFiles)\x\include"
            ' contains "$(ProgramFiles)" and is excluded. The loop runs to the end, but any single
            ' hit makes the result True.
            If (includeDir.IndexOf(exclDir(i).ToString)) >= 0 Then
                findFld = True
            End If

        Next

        Return findFld

    End Function

    'update active configuration in settings storage
    Public Shared Sub UpdateActiveConfigAppSettings()

        Dim ClActConfig As ArrayList = GetActiveProjConfig()
        Dim activeCfg As String = ""
        Dim i As Integer

        ' The stored value is rewritten only when it differs from the configuration now active.
        If Not IsSameActiveConfiguration() Then

            For i = 0 To ClActConfig.Count - 1
                ' The parts are joined with "|", e.g. "Debug|Win32", as IsSameActiveConfiguration
                ' compares them.
                activeCfg = activeCfg + If(i > 0, "|", "") + ClActConfig(i).ToString
            Next

            My.Settings.ActiveConfiguration = activeCfg

        End If

    End Sub

    'compare active configurations from Visual Studio and env settings
    Public Shared Function IsSameActiveConfiguration() As Boolean

        Dim actualConfig As String
        Dim getConfig As ArrayList = GetActiveProjConfig()
        Dim isSame As Boolean = False

        ' Joined in the same "Config|Platform" form, for example "Debug|Win32", and compared
        ' case-sensitively. GetActiveProjConfig must return at least two entries; a Nothing list
        ' throws to the caller, here and in UpdateActiveConfigAppSettings.
        actualConfig = getConfig(0).ToString + "|" + getConfig(1).ToString
        'compare actual configuration with the one given from Visual Studio 
        If (actualConfig.Equals(ActiveConfigAppSettings)) Then

            isSame = True

        End If

        Return isSame

    End Function


    'return active configuration from settings storage
    Public Shared Function ActiveConfigAppSettings() As String
        Return My.Settings.ActiveConfiguration

    End Function


    ' Get Add Options check box
    Public Shared Function GetCBAddOptions(ByVal product As String, _
                                           Optional ByVal fileSettings As String = "") As Boolean
        GetCBAddOptions = False
        Try
            Dim settings As VSCommonLib.MySettings = New VSCommonLib.MySettings()
            Dim box As String = "CBAddOpt.Checked"
            Dim strAddOptsVia As String

            ' An explicit settings file is used as given. Otherwise the project settings are used,
            ' and with an empty product VCProjectUserSettings works the product out from the
            ' selection.
            If Not String.IsNullOrEmpty(fileSettings) Then
                settings.DocumentName = fileSettings
            Else
                settings.DocumentName = VCProjectUserSettings("", product)
            End If

            ' Same fallback chain as IsAnalysingAll: the settings value, then the user's qacfg,
            ' then "False", stored back with MyPut. Unconvertible text gives False through the
            ' handler.
            strAddOptsVia = settings.MyGet(box)
            If String.IsNullOrEmpty(strAddOptsVia) Then
                strAddOptsVia = GetConfigValueOption(product, box)
                If String.IsNullOrEmpty(strAddOptsVia) Then
                    strAddOptsVia = "False"
                End If
                settings.MyPut(box, strAddOptsVia)
            End If
            Return Convert.ToBoolean(strAddOptsVia)
        Catch ex As Exception
            LogFile.WriteLog("Cannot read CBAddOpt!" + vbCrLf + ex.ToString)
            Return GetCBAddOptions

        End Try

    End Function

    ' Get CBRepOutput check box
    Public Shared Function GetCBRepOutput(ByVal product As String, _
                                           Optional ByVal fileSettings As String = "") As Boolean
        GetCBRepOutput = False
        Try
            Dim settings As VSCommonLib.MySettings = New VSCommonLib.MySettings()
            Dim box As String = "CBRepOutput.Checked"

            Dim strCbrep As String

            If Not String.IsNullOrEmpty(fileSettings) Then
                settings.DocumentName = fileSettings
            Else
                settings.DocumentName = VCProjectUserSettings("", product)
            End If

            ' Same chain for CBRepOutput. GetOutputFileDirectory uses the result to decide whether
            ' project folder structure is kept under the output folder.
            strCbrep = settings.MyGet(box)
            If String.IsNullOrEmpty(strCbrep) Then
                strCbrep = GetConfigValueOption(product, box)
                If String.IsNullOrEmpty(strCbrep) Then
                    strCbrep = "False"
                End If
                settings.MyPut(box, strCbrep)
            End If
            Return Convert.ToBoolean(strCbrep)
        Catch ex As Exception
            LogFile.WriteLog("Cannot read CBRepOutput!" + vbCrLf + ex.ToString)
            Return GetCBRepOutput

        End Try

    End Function

    '   Get configuration option from qacfg file in the user profile
    Public Shared Function GetConfigValueOption(ByVal product As String, ByVal optName As String) As String
        Dim settings As VSCommonLib.MySettings
        settings = New VSCommonLib.MySettings()
        ' The defaults file sits in the user profile's product folder: "<userApp>QAC\" followed by
        ' the qacfg resource name.
        settings.DocumentName = VSCommonLib.VSObvitorEnv.GetUserAppFolder() + product + "\" + My.Resources.qacfg
        Return settings.MyGet(optName)
    End Function

    ' update status bar
    Public Shared Sub UpdateStatusBar(ByVal message As String)
        Try
            ' Failures, for example with no DTE set, are only logged.
            Dim sb As EnvDTE.StatusBar = dteAddin.StatusBar
            sb.Text = message
        Catch ex As Exception
            LogFile.WriteLog("No status bar " + ex.ToString())
        End Try
    End Sub

    ' Replace an ENVIRONMENT_VARIABLE at the start of "pathName" with its value.
    ' Accepted formats for ENVIRONMENT Variables:
    ' "%ENVIRONMENT_VARIABLE%\subfolder", "$(ENVIRONMENT_VARIABLE)\subfolder" or "$ENV_VAR\subfolder"
    ' When "expand" is True a path in the "$ENV_VAR\subfolder" format is returned unchanged.
    ' If the variable is not defined an empty string is returned.
    Public Shared Function EvaluatePath(ByVal pathName As String, _
                                     Optional ByVal expand As Boolean = False) As String

        Dim resPath As String = ""

        Try

            If Not String.IsNullOrEmpty(pathName) Then
                Dim strEnvVariable As String = ""
                Dim strKeyLink As String = ""
                Dim fullPath As Boolean = True

                pathName = pathName.Trim()

                ' "%TMP%\x": the variable is "TMP" and the key "%TMP%". Without a closing "%",
                ' IndexOf gives -1, Substring throws, and the handler returns "".
                If pathName.StartsWith("%") Then

                    ' cases "%ENVIRONMENT_VARIABLE%" or "%ENVIRONMENT_VARIABLE%\subfolder or SubKey%"
                    strEnvVariable = pathName.Substring(1, pathName.Length - 1)
                    Dim pos As Integer
                    pos = strEnvVariable.IndexOf("%")
                    strEnvVariable = strEnvVariable.Substring(0, pos)
                    strKeyLink = pathName.Substring(0, pos + 2)
                    fullPath = False


                ElseIf pathName.StartsWith("$") Then

                    ' cases "$(ENVIRONMENT_VARIABLE)\subfolder or SubKey%" or "$ENV_VAR\subfolder or SubKey%"
                    strEnvVariable = pathName.Substring(1, pathName.Length - 1)

                    ' "$(TMP)\x": the variable is "TMP" and the key "$(TMP)". fullPath becomes
                    ' False, so expand never suppresses the replacement in this form.
                    If strEnvVariable.StartsWith("(") Then
                        ' case "$(ENVIRONMENT_VARIABLE)\subfolder or SubKey%"
                        strEnvVariable = strEnvVariable.Substring(1, strEnvVariable.Length - 1)

                        Dim pos As Integer
                        pos = strEnvVariable.IndexOf(")")
                        strEnvVariable = strEnvVariable.Substring(0, pos)
                        strKeyLink = pathName.Substring(0, pathName.IndexOf(")") + 1)
                        fullPath = False

                    Else

                        ' case "$ENVIRONMENT_VARIABLE\subfolder or SubKey%"
                        Dim pos As Integer
                        ' "$TMP\x": pos is 3, the variable is "TMP" and the key "$TMP". "$TMP"
                        ' with no backslash keeps the variable "TMP" and uses the whole path as
                        ' the key.
                        pos = strEnvVariable.IndexOf("\")

                        If pos > 0 Then
                            strEnvVariable = strEnvVariable.Substring(0, pos)
                            strKeyLink = pathName.Substring(0, pos + 1)
                        Else
                            strKeyLink = pathName
                            
                        End If
                    End If
                End If

                If Not String.IsNullOrEmpty(strEnvVariable) Then

                    Dim strEnvLink As String = ""

                    strEnvLink = System.Environment.GetEnvironmentVariable(strEnvVariable)

                    If Not String.IsNullOrEmpty(strEnvLink) Then

                        ' Replace swaps every occurrence of the key, so with TMP set to "C:\T",
                        ' "%TMP%\x" gives "C:\T\x".
                        resPath = pathName.Replace(strKeyLink, strEnvLink)

                        If expand And fullPath Then

                            resPath = pathName

                        End If

                    Else
                        LogFile.WriteLog("Cannot find Env Var %" + strEnvVariable + "%")
                        resPath = ""
                    End If

                Else
                    ' A path that starts with neither "%" nor "$" is returned trimmed but
                    ' otherwise unchanged.
                    resPath = pathName

                End If

            End If

        Catch ex As Exception
            LogFile.WriteLog("Evaluate Path: " + ex.ToString)
            resPath = ""

        End Try

        Return resPath

    End Function

    '   get addin version
    Public Shared Function GetAddinVersion(ByVal xmlFile As String) As String
        Dim settings As New VSCommonLib.MySettings()
        settings.DocumentName = xmlFile
        ' The version string is read from the given init file; SetUserProfile compares the
        ' installed value with the user's copy.
        Return settings.MyGet("AddinVersion")
    End Function

    ' check if the project type is make
    Public Shared Function isMakeUtility(ByVal cfg As VCConfiguration) As Boolean

        Dim res As Boolean = False

        ' typeUnknown and typeGeneric count as make-style. Or evaluates both sides, and a Nothing
        ' cfg throws; GetCompileAs and GetProduct catch the NullReferenceException.
        If cfg.ConfigurationType = ConfigurationTypes.typeUnknown Or _
            cfg.ConfigurationType = ConfigurationTypes.typeGeneric Then
            res = True

        End If

        Return res

    End Function

    '   Get the Precompiled header directory. The folder of Precompiled header will be added
    '   in project include dirs to avoid the error of Inlcide statement "No such file or directory".
    '   This error is get in case of include statement is absolute path and the include path contains solution folders
    Public Shared Function GetPrecompiledHeader(ByRef cfg As VCConfiguration, _
                                                ByVal prjDirectory As String) As String
        Dim pchDir As String = Nothing
        Dim platName As String
        Dim tool As VCCLCompilerTool
        Dim VCPlat As VCPlatform
        Dim toolColl As IVCCollection
        Dim tstDir As String
        Dim cars As String
        Dim currPrjDir As String

        Try
            platName = ""
            tool = Nothing
            VCPlat = Nothing

            If Not cfg Is Nothing Then
                VCPlat = CType(cfg.Platform, VCPlatform)

                If Not VCPlat Is Nothing Then
                    platName = VCPlat.Name
                End If
            End If
            ' Only Win32 configurations are examined. A Nothing cfg or platform leaves platName
            ' "", so the result is Nothing.
            If platName.Equals("Win32") Then
                toolColl = Nothing

                toolColl = CType(cfg.Tools, IVCCollection)

                tool = CType((toolColl.Item("VCCLCompilerTool")), VCCLCompilerTool)

            End If

            ' add the precompiled header directory
            If Not tool Is Nothing AndAlso Not tool.UsePrecompiledHeader.Equals(pchOption.pchNone) Then

                tstDir = ""
                cars = Chr(34) + "'"
                ' PrecompiledHeaderThrough can contain a full path of folder or a relative one
                pchDir = tool.PrecompiledHeaderThrough.Trim()
                ' Quotes and apostrophes are trimmed before macros are expanded.
                pchDir = pchDir.Trim(cars.ToCharArray)
                currPrjDir = prjDirectory.TrimEnd("\"c)

                pchDir = cfg.Evaluate(pchDir)

                ' in the case of a relative path, set-up an absolute path pchDir
                Try
                    ' A bare name such as "stdafx.h" has no directory part, so it is placed under
                    ' the project directory. An invalid path also counts as having no directory
                    ' part.
                    tstDir = Path.GetDirectoryName(pchDir)
                Catch ex1 As ArgumentException
                    tstDir = ""
                Catch ex2 As PathTooLongException
                    tstDir = ""
                End Try


                If tstDir.Length = 0 Then
                    pchDir = currPrjDir + "\" + pchDir
                End If

                ' prjDirectory "C:\p\" with "stdafx.h" gives "C:\p\stdafx.h", then "C:\p". A
                ' relative path with a folder, such as "..\inc\pch.h", is not prefixed and
                ' resolves against the process current directory, which GetIncludeDirProject and
                ' GetActiveVCProject may have changed.
                pchDir = IO.Path.GetFullPath(pchDir)
                pchDir = IO.Path.GetDirectoryName(pchDir)

            End If

        Catch ex As Exception
            LogFile.WriteLog(ex.ToString)
            Return Nothing
        End Try

        ' Also logged when pchDir stays Nothing because no precompiled header is used.
        LogFile.WriteLog("Precompiled header added")

        Return pchDir

    End Function

End Class
