' Command-line entry point that converts Visual C++ projects or solutions into QA C or QA C++
' projects and reports the outcome as a process return code. Main picks resource strings from the
' executable name through SetProfile, checks the product argument, and lets InitiateVariables fill
' the shared fields from the options. It then works out whether this is a solution run or a
' project run and where output goes, and opens a log under that destination. From there it either
' writes only an analyser personality through GeneratePersonality or hands every option to a
' VSProjectConverter that builds the QA project. The shared fields carry state between these
' steps, so InitiateVariables must run before anything reads them; the file also declares the COM
' message filter interface.
Imports System.IO
Imports System.Globalization
Imports System.Reflection
Imports VSCommonLib

Partial Class ProjectConverter
    ''' <summary>
    ''' Set only by --sysinclude and passed as given, with no path evaluation, to both the
    ''' personality writer and the converter.
    ''' </summary>
    Public Shared sysIncludeDir As String = ""
    Private Shared appName As String = ""
    Private Shared vsVer As String = ""
    ''' <summary>
    ''' Filled by SetProfile from resources chosen by the executable name's suffix; it stays empty
    ''' when the name ends in none of 05, 08 or 10.
    ''' </summary>
    Public Shared dteStr As String = ""

    ''' <summary>
    ''' Upper-case product code, either QAC or QACPP once validated; Main clears it to an empty
    ''' string when the name is rejected.
    ''' </summary>
    Public Shared product As String
    Private Shared AnlPersOpt As String, CompPersOpt As String, MsgPersOpt As String

    ''' <summary>
    ''' True only when --ap supplied an analyser personality, so later steps can tell a user
    ''' personality from a generated one.
    ''' </summary>
    Public Shared usrAnlPers As Boolean

    ''' <summary>
    ''' When it comes from --op it is a full path that always ends with a backslash, which lets Main
    ''' append the log file name directly.
    ''' </summary>
    Private Shared destPath As String
    Private Shared repOutput As Boolean
    Private Shared srcFilterOpt As String
    ''' <summary>
    ''' Full paths of --vc projects that existed when parsed, with no duplicates; Main empties it
    ''' when a solution file is found.
    ''' </summary>
    Private Shared vcprojList As ArrayList
    ''' <summary>
    ''' Full paths from every --sln option; Main keeps only existing entries and treats a run as a
    ''' solution run only if one of them is a .sln file.
    ''' </summary>
    Private Shared vcsolutionName As ArrayList

    Public Shared tab As String
    Public Shared indent As String
    Private Shared vccfgName As String
    ''' <summary>
    ''' Gets every --cfg value in order, while vccfgName keeps only the last one.
    ''' </summary>
    Private Shared vcconfList As ArrayList

    Public Shared settingsFileName As String
    Public Shared anlAddOptFileName As String

    ''' <summary>
    ''' Set by --pretok and never cleared in this file.
    ''' </summary>
    Public Shared pretok As Boolean

    Private Shared build As Boolean
    Public Shared buildProject As Boolean

    Private Shared onlyVSPers As Boolean
    Private Shared qaPrjName As String
    Private Shared ideSolName As String
    ''' <summary>
    ''' Output path for the personality written by the --file option.
    ''' </summary>
    Private Shared VSPers As String

    Private Shared usage As String
    Private Shared logWriter As StreamWriter
    ''' <summary>
    ''' Set in Main once the log file is open; while it is False, such as during argument parsing
    ''' and after CloseLog, WriteLog drops its text.
    ''' </summary>
    Private Shared isLog As Boolean
    ''' <summary>
    ''' Set by --ver so that Main returns 0 instead of 2 when the version request leaves other
    ''' required arguments missing.
    ''' </summary>
    Private Shared ver As Boolean
    Private Shared solVCprojectList As ArrayList
    Private Shared dteObject As EnvDTE80.DTE2
    ''' <summary>
    ''' Closed by CloseDTE before the automation instance quits; when it is not Nothing, Main checks
    ''' the requested projects against the solution.
    ''' </summary>
    Private Shared sln As EnvDTE.Solution
    Public Shared isSol As Boolean
    Private Shared argvcprojList As ArrayList

    ''' <summary>
    ''' COM automation of Visual Studio and the OLE message filter need a single-threaded apartment,
    ''' so the entry thread is marked STA.
    ''' </summary>
    <STAThread()> _
    Shared Function Main() As Integer
        ' Process exit codes: 1 too few arguments, 2 bad options, 3 no projects or solution, 4
        ' personality failure, 5 exception, 6 bad product, 7 build failure, and 12 or higher for
        ' converter failures.
        Dim returnCode As Integer = 0
        ' Must come first, because the usage text and the version banner embed appName and vsVer,
        ' which SetProfile sets.
        SetProfile(Path.GetFileNameWithoutExtension(Environment.GetCommandLineArgs()(0)))
        usage = "Usage: " + appName + " <product>" _
            + vbCrLf + vbTab + "--sln OR --vc" _
            + vbCrLf + vbTab + "--sln <SolutionName>" _
            + vbCrLf + vbTab + "--vc <project1.vcproject>" _
            + vbCrLf + vbTab + "--vc <projectN.vcproject>" _
            + vbCrLf + vbTab + "[--name <QA project name>]" _
            + vbCrLf + vbTab + "[--ext ext1;ext2;..;extN]" _
            + vbCrLf + vbTab + "[--mp <message personality>]" _
            + vbCrLf + vbTab + "[--ap <analyser personality>]" _
            + vbCrLf + vbTab + "[--cp <compiler personality>]" _
            + vbCrLf + vbTab + "[--op <destination path>]" _
            + vbCrLf + vbTab + "[--rop ]" _
            + vbCrLf + vbTab + "[--tab <source code tab spacing>]" _
            + vbCrLf + vbTab + "[--build]" _
            + vbCrLf + vbTab + "[--id <code indent level>]" _
            + vbCrLf + vbTab + "[--cfg <VC project configuration>]" _
            + vbCrLf + vbTab + "[--pcf <project configuration file>]" _
            + vbCrLf + vbTab + "[--addopt <analyser personality additional options>]" _
            + vbCrLf + vbTab + "[--buildprj]" _
            + vbCrLf + vbTab + "[--ver]" _
            + vbCrLf + vbTab + "[--file <filename>]" _
            + vbCrLf + vbTab + "[--sysinclude]" _
            + vbCrLf + vbTab + "[--ide <SolutionName>]"
        Try
            Dim argv() As String = Environment.GetCommandLineArgs()
            solVCprojectList = New ArrayList()
            vcprojList = New ArrayList()
            vcconfList = New ArrayList()
            argvcprojList = New ArrayList()
            vcsolutionName = New ArrayList()

            ' argv(0) is the executable path, so at least a product argument is required.
            If argv.Length < 2 Then
                WriteToConsole(usage)
                WriteToConsole("Return Code: 1")
                Return 1
            End If
            ' Surrounding quotes are stripped before the name is compared, so "qac++" in quotes
            ' becomes QAC++ and then QACPP.
            product = argv(1).Trim(New Char() {""""c}).ToUpperInvariant()

            If product.Equals("QAC++") Then
                product = "QACPP"
            End If
            ' --VER is let through so that a bare --ver works: InitiateVariables prints the banner
            ' and finds no product or project, then ver makes Main return 0 instead of 2.
            If (Not (product.Equals("QAC") Or product.Equals("QACPP")) And Not product.Equals("--VER")) Then
                WriteToConsole("Incorrect product name")
                WriteToConsole("Return Code: 6")
                product = ""
                Return 6
            End If

            ' Scans every argument, including argv(1), so the product is found again there and
            ' productOK is set.
            Dim errmsg As String = InitiateVariables(argv)

            If errmsg IsNot Nothing Then
                If Not ver Then
                    WriteToConsole(errmsg + vbCrLf + usage)
                    WriteToConsole("Return Code: 2")
                    Return 2
                Else
                    Return 0
                End If
            End If
            Dim basePath As String = ""
            Dim slnNotExists As New ArrayList()
            isSol = False
            ' Entries that do not exist, such as folders, are collected in slnNotExists so they
            ' can be dropped once a real solution is confirmed.
            For i As Integer = 0 To vcsolutionName.Count - 1
                If vcsolutionName.Item(i).ToString().ToLowerInvariant().EndsWith(".sln") Then
                    vcsolutionName.Item(i) = Path.GetFullPath(vcsolutionName.Item(i))
                End If
                If (Not File.Exists(vcsolutionName.Item(i))) Then
                    slnNotExists.Add(vcsolutionName.Item(i))
                Else
                    ' Only an existing file whose extension is ".sln" in any case marks the run as a
                    ' solution run. Entries that are not existing files are collected in slnNotExists
                    ' as folders.
                    If Path.GetExtension(vcsolutionName.Item(i)).Equals(".sln", StringComparison.OrdinalIgnoreCase) Then
                        isSol = True
                    End If
                End If

            Next
            ' Without a solution file or an --ide solution, all --sln entries are discarded and
            ' the run can only go on with --vc projects.
            If (Not isSol And String.IsNullOrEmpty(ideSolName)) Then
                If vcsolutionName.Count > 0 Then
                    WriteToConsole("No solution file could be found for the associated solution folders")
                End If
                vcsolutionName.Clear()
            End If

            ' A confirmed solution takes precedence: --vc projects are dropped, and output is
            ' based on the first solution's folder.
            If (isSol) Then
                For j As Integer = 0 To slnNotExists.Count - 1
                    vcsolutionName.Remove(slnNotExists.Item(j))
                Next
                argvcprojList.Clear()
                vcprojList.Clear()
                If (vcsolutionName.Count > 0) Then
                    basePath = Path.GetDirectoryName(vcsolutionName.Item(0))
                End If
            Else
                If (vcprojList.Count > 0) Then
                    ' Here basePath is the project file path itself, not its folder, and it is
                    ' passed as is to SetDestPath.
                    basePath = vcprojList.Item(0)
                Else
                    If (vcsolutionName.Count > 0) Then
                        If String.IsNullOrEmpty(ideSolName) Then
                            WriteLog("No solution file could be found for the associated solution folders")
                            WriteToConsole("No solution file could be found for the associated solution folders")
                            WriteLog("Return Code 3")
                            WriteToConsole("Return Code 3")
                            Return 3
                        End If
                        ' The --ide solution stands in for the missing .sln file, and the run is
                        ' treated as a solution run.
                        basePath = Path.GetDirectoryName(Path.GetFullPath(ideSolName))
                        isSol = True
                    End If
                End If
            End If

            slnNotExists.Clear()

            ' Return code 3 here covers both no --vc project existing and every --sln entry being
            ' dropped.
            If (vcsolutionName.Count = 0 And vcprojList.Count = 0) Then
                WriteToConsole("Cannot find any VC projects in the arguments list")
                WriteToConsole("Return Code: 3")
                Return 3
            End If
            InitSolution()
            For i As Integer = 0 To vcprojList.Count - 1
                ' Per-project settings sit beside the project, for example C:\a\b.vcxproj with
                ' QACPP gives C:\a\b.vcxproj.QACPPsettings; they are created only when missing, so
                ' existing ones are kept.
                Dim settingsFile As String = vcprojList(i) & "." & product & "settings"

                If ((Not File.Exists(settingsFile))) Then
                    Dim vcproject As Microsoft.VisualStudio.VCProjectEngine.VCProject = VSProjectConverter.GetVCProject(vcprojList(i))
                    Call VsUtills.VCProjectUserSettings(vcprojList(i), product, vcproject, vccfgName, False)
                End If
            Next

            Dim destLogPath As String = ""

            ' An explicit --op wins; otherwise SetDestPath derives the destination from basePath,
            ' the run type and the QA project name.
            If String.IsNullOrEmpty(destPath) Then
                VSProjectConverter.SetDestPath(basePath, isSol, destPath, product, qaPrjName)
            End If

            ' The log lives in the evaluated destination folder, and any earlier prjConv.log is
            ' deleted so each run starts a fresh one.
            destLogPath = VsUtills.EvaluatePath(destPath, False) + "prjConv.log"
            Try
                Dim logDir As String = Path.GetDirectoryName(destLogPath)
                If Not Directory.Exists(logDir) Then
                    Directory.CreateDirectory(logDir)
                End If
                If (File.Exists(destLogPath)) Then
                    File.Delete(destLogPath)
                End If
                isLog = True
                Call LogFile.CreateLogFile(destLogPath)
            Catch ex As Exception
                isLog = False
                WriteToConsole("No log file.")
            End Try
            WriteLog("Args: " + Environment.CommandLine)

            ' --file stops after writing the personality; any nonzero result from
            ' GeneratePersonality becomes return code 4.
            If (onlyVSPers) Then
                If GeneratePersonality() = 0 Then
                    WriteToConsole("Analyser personality was created: " + VSPers)
                    WriteLog("Analyser personality was created: " + VSPers)
                    WriteLog("Return Code: 0")
                    Call CloseLog()
                    CloseDTE()
                    Return 0
                Else
                    WriteLog("Analyser personality errors")
                    WriteToConsole("Return Code: 4")
                    WriteLog("Return Code: 4")
                    Call CloseLog()
                    CloseDTE()
                    Return 4
                End If
            End If

            Dim vsconv As New VSProjectConverter(product, AnlPersOpt, CompPersOpt, MsgPersOpt, usrAnlPers, _
                destPath, repOutput, srcFilterOpt, vcprojList, vcsolutionName, tab, indent, vccfgName, vcconfList, _
               settingsFileName, anlAddOptFileName, pretok, build, buildProject, onlyVSPers, sysIncludeDir, qaPrjName, _
               ideSolName, sln, destLogPath)
            vsconv.SetLogFileName(destLogPath)
            ' Runs before the solution check so the project lists are already reduced when they
            ' are matched against the solution.
            vsconv.EliminateSubProjects()
            If (sln IsNot Nothing) Then
                Dim retArg As Integer = 0
                ' Return code 3 from the converter ends the run with the same code; any other
                ' value keeps the list it filled.
                retArg = vsconv.GetArgsVCProjectList(argvcprojList)
                If (retArg = 3) Then
                    CloseDTE()
                    Return 3
                Else
                    vsconv.SetArgVCProjList(argvcprojList)
                End If
            Else
                ' With no open solution and no projects, the leftover --sln entries cannot be
                ' converted, so the run fails with code 3 and a message that depends on isSol.
                If (vcprojList.Count = 0 And argvcprojList.Count = 0 And vcsolutionName.Count > 0) Then
                    If (isSol) Then
                        WriteLog("No solution file could be found for the associated solution folders")
                        WriteToConsole("No solution file could be found for the associated solution folders")
                        WriteLog("Return Code 3")
                        WriteToConsole("Return Code 3")
                    Else
                        WriteLog("No solution file could be found.")
                        WriteToConsole("No solution file could be found.")
                        WriteLog("Return Code 3")
                        WriteToConsole("Return Code 3")
                    End If
                    CloseDTE()
                    Return 3
                End If
            End If


            ' Built only when --buildprj is given; a failed build ends the run with code 7 before
            ' any QA project is written.
            If buildProject Then
                If Not VSProjectConverter.BuildProjects() Then
                    returnCode = 7
                    WriteLog("Return Code = " & returnCode & " Build unsuccessfull")
                    WriteToConsole("Return Code = " & returnCode & " Build unsuccessfull")
                    CloseDTE()
                    Return returnCode
                End If
            End If
            ' Converter results are shifted by 10 so they do not clash with Main's own codes; 0
            ' becomes 10 and is turned back into 0, while 2 becomes 12, "configuration not found",
            ' and is returned as 12.
            returnCode = vsconv.CreateQAProject() + 10
            qaPrjName = vsconv.getQAName()
            Select Case returnCode
                Case 10
                    returnCode = 0
                    WriteToConsole("Project file: " + qaPrjName + " was created.")
                    WriteLog("Project file: " + qaPrjName + " was created.")
                Case 12
                    WriteToConsole("Cannot find specified configuration to generate " + qaPrjName)
                    WriteLog("Cannot find specified configuration to generate " + qaPrjName)
                Case 13
                    WriteToConsole("There were errors while trying to load VC projectct file ")
                    WriteLog("There were errors while trying to load VC projectct file ")
                Case 14
                    WriteToConsole("Cannot create QA project. The file " + qaPrjName + " is used by another process.")
                    WriteLog("Cannot create QA project. The file " + qaPrjName + " is used by another process.")
                Case 15
                    WriteToConsole("There is an output path too long for " + qaPrjName)
                    WriteLog("There is an output path too long for " + qaPrjName)
                Case 16
                    WriteToConsole("There were errors generating analyser personality for " + qaPrjName)
                    WriteLog("There were errors generating analyser personality for " + qaPrjName)
                ' Any other converter result keeps its shifted value as the exit code, for example
                ' 1 gives 11.
                Case Else
                    WriteToConsole("There were errors while trying to generate project file: " + qaPrjName)
                    WriteLog("There were errors while trying to generate project file: " + qaPrjName)

            End Select
            CloseDTE()

        Catch ex As System.Runtime.InteropServices.COMException
            WriteToConsole(ex.ToString)
            returnCode = 5
            CloseDTE()
        Catch ex As Exception
            WriteToConsole(ex.ToString)
            WriteLog(ex.ToString)
            ' The general handler also logs the exception and then calls LogFile.SetWrite(True).
            LogFile.SetWrite(True)
            returnCode = 5
            CloseDTE()
        End Try
        ' Written before CloseLog, because CloseLog clears isLog and WriteLog would then drop the
        ' line; the early returns above skip this block.
        WriteLog("Return Code: " & returnCode)
        Call CloseLog()
        LogFile.SetWrite(True)
        WriteToConsole("Return Code: " & returnCode)
        LogFile.CreateLogFile(Nothing)
        Return returnCode
    End Function

    ''' <summary>
    ''' The checks run one after another, so the last matching suffix wins; a name ending in none of
    ''' them leaves appName, vsVer and dteStr empty.
    ''' </summary>
    Private Shared Sub SetProfile(ByVal exeFile As String)

        ' The caller already strips the extension, and doing it again leaves a plain name
        ' unchanged.
        exeFile = Path.GetFileNameWithoutExtension(exeFile)
        If (exeFile.EndsWith("05")) Then
            appName = My.Resources.prjVS05Name
            vsVer = My.Resources.ver05
            dteStr = My.Resources.envdte05
        End If
        If (exeFile.EndsWith("08")) Then
            appName = My.Resources.prjVS08Name
            vsVer = My.Resources.ver08
            dteStr = My.Resources.envdte08
        End If
        If (exeFile.EndsWith("10")) Then
            appName = My.Resources.prjVS10Name
            vsVer = My.Resources.ver10
            dteStr = My.Resources.envdte10
        End If

        VSCommonLib.VsUtills.VsVersion = vsVer
        VSCommonLib.VsUtills.ProductName = vsVer
    End Sub

    ''' <summary>
    ''' Returns Nothing when a product and at least one project or solution were found; otherwise it
    ''' returns the message that Main prints with the usage text.
    ''' </summary>
    Private Shared Function InitiateVariables(ByVal args() As String) As String
        Dim productOK As Boolean = False
        Dim found As Boolean = True

        Dim errMsg As String = Nothing
        Dim vcfile As String = Nothing

        ' These are reset on every call, and settingsFileName and anlAddOptFileName start as empty
        ' strings, so the lower-case comparison below never sees Nothing.
        onlyVSPers = False
        usrAnlPers = False
        buildProject = False
        anlAddOptFileName = ""
        settingsFileName = ""
        For i As Integer = 0 To args.Length - 1
            ' The first argument naming a product sets it; later product names fall through to the
            ' option Select, where they match nothing and are ignored.
            If ((args(i).ToUpper(CultureInfo.InvariantCulture) = "QAC" Or _
                args(i).ToUpper(CultureInfo.InvariantCulture) = "QACPP" Or _
                args(i).ToUpper(CultureInfo.InvariantCulture) = "QAC++") And _
                 Not productOK) Then

                product = args(i).ToUpper(CultureInfo.InvariantCulture).Replace("QAC++", "QACPP")
                productOK = True
            Else
                ' Options are case-sensitive, and unknown arguments are skipped; an option that
                ' needs a value but comes last reads past the array end, and the exception reaches
                ' Main's handler as code 5.
                Select Case args(i)
                    Case "--mp"
                        MsgPersOpt = Path.GetFullPath(args(i + 1))
                        i = i + 1
                        WriteLog("Msg Pers: " + MsgPersOpt)
                    Case "--ap"
                        AnlPersOpt = Path.GetFullPath(args(i + 1))
                        usrAnlPers = True
                        i = i + 1
                        WriteLog("Anl Pers: " + AnlPersOpt)
                    Case "--cp"
                        CompPersOpt = Path.GetFullPath(args(i + 1))
                        i = i + 1
                        WriteLog("Comp Pers: " + CompPersOpt)
                    Case "--op"
                        destPath = Path.GetFullPath(args(i + 1))
                        i = i + 1
                        If Not destPath.EndsWith("\") Then destPath = destPath + "\"
                        WriteLog("Dest Path: " + destPath)
                    Case "--rop"
                        repOutput = True
                        WriteLog("Replicate Project Folder Structure In Output enabled")
                    Case "--ext"
                        srcFilterOpt = args(i + 1)
                        i = i + 1
                        WriteLog("Src filter: " + srcFilterOpt)
                    Case "--vc"
                        vcfile = Path.GetFullPath(args(i + 1))
                        ' IndexOf compares the full paths exactly, so a project given twice in the
                        ' same spelling is added once, and a missing file is reported and skipped.
                        If (vcprojList.IndexOf(vcfile) < 0) Then
                            If (File.Exists(vcfile)) Then
                                vcprojList.Add(vcfile)
                            Else
                                WriteToConsole("File does not exists or wrong path/name: " & vcfile)
                                WriteLog("File does not exists or wrong path/name: " & vcfile)
                            End If
                        End If
                        i = i + 1
                        WriteLog("Vc project Name: " + vcfile)
                    Case "--sln"
                        vcsolutionName.Add(Path.GetFullPath(args(i + 1)))
                        WriteLog("Solution Name: " + Path.GetFullPath(args(i + 1)))
                    Case "--tab"
                        tab = args(i + 1)
                        i = i + 1
                        WriteLog("Tab: " + tab)
                    Case "--id"
                        indent = args(i + 1)
                        i = i + 1
                        WriteLog("Indent: " + indent)
                    Case "--cfg"
                        vccfgName = args(i + 1)
                        vcconfList.Add(vccfgName)
                        i = i + 1
                        WriteLog("VCCfgName: " + vccfgName)
                    Case "--pcf"
                        settingsFileName = Path.GetFullPath(args(i + 1))
                        i = i + 1
                        WriteLog("SettingsFileName: " + settingsFileName)
                    Case "--addopt"
                        anlAddOptFileName = Path.GetFullPath(args(i + 1))
                        i = i + 1
                        WriteLog("Analyser pers Additional Options: " + anlAddOptFileName)
                    Case "--pretok"
                        pretok = True
                        WriteLog("Pretokenization support enabled")
                    Case "--build"
                        build = True
                        WriteLog("ShouldBuild support enabled")
                    Case "--buildprj"
                        buildProject = True
                    Case "--file"
                        onlyVSPers = True
                        VSPers = Path.GetFullPath(args(i + 1))
                    Case "--sysinclude"
                        sysIncludeDir = args(i + 1)
                        i = i + 1
                    Case "--name"
                        qaPrjName = args(i + 1)
                        i = i + 1

                    Case "--ide"
                        ideSolName = Path.GetFullPath(args(i + 1))
                        i = i + 1

                    ' Prints the version built from the assembly's four-part version and the
                    ' executable's last write date, then sets ver so Main can exit with 0.
                    Case "--ver"
                        Dim myAssm As [Assembly] = [Assembly].GetExecutingAssembly
                        Dim myAssmName As AssemblyName = myAssm.GetName
                        Dim lastCompileDate As String = File.GetLastWriteTime(myAssm.Location).ToLongDateString
                        Dim verStr As String = "2.0.0"
                        verStr = myAssmName.Version.Major & "." & _
                              myAssmName.Version.Minor & "." & _
                              myAssmName.Version.Build & "." & _
                              myAssmName.Version.Revision

                        Dim ver_text As String = vbCrLf + "Project Converter " + verStr + " for " + lastCompileDate + vbCrLf + _
                                   "Converts VC " + vsVer + " Projects to QA C/C++ projects." + vbCrLf + _
                                   "Copyright (c) Example Tools 2012" + vbCrLf + vbCrLf + usage
                        WriteToConsole(ver_text)
                        ver = True
                End Select
            End If
        Next

        ' Both paths go through EvaluatePath before being made absolute.
        If (Not String.IsNullOrEmpty(anlAddOptFileName)) Then
            anlAddOptFileName = VsUtills.EvaluatePath(anlAddOptFileName, False)
            anlAddOptFileName = Path.GetFullPath(anlAddOptFileName)
        End If
        If (Not String.IsNullOrEmpty(settingsFileName)) Then
            settingsFileName = VsUtills.EvaluatePath(settingsFileName, False)
            settingsFileName = Path.GetFullPath(settingsFileName)
        End If
        ' A settings file that is the same, ignoring case, as the additional-options file is
        ' cleared so one file is not used for both roles.
        If (settingsFileName.ToLowerInvariant().Equals(anlAddOptFileName.ToLowerInvariant())) Then
            settingsFileName = ""
        End If

        If (vcprojList.Count = 0 And vcsolutionName.Count = 0) Then
            found = False
        End If

        If Not productOK Then
            ' Concatenating Nothing with a string gives the string, so with neither present the
            ' message is " product  VC project or a solution  must be defined."
            errMsg = errMsg + " product "
        End If
        If Not found Then
            errMsg = errMsg + " VC project or a solution "
        End If
        If errMsg Is Nothing Then
            Return Nothing
        Else
            errMsg = errMsg + " must be defined."
        End If
        Return errMsg
    End Function

    ''' <summary>
    ''' Only the first --vc project and the last --cfg name are used. The return values are 1 for
    ''' bad input, 2 for an unexpected error or a personality that was not written and 3 for an I/O
    ''' error.
    ''' </summary>
    Public Shared Function GeneratePersonality() As Integer
        Try
            If vcprojList.Count = 0 Then
                WriteToConsole("Option --file should be used only for VC projects")
                WriteLog("Option --file should be used only for VC projects")
                Return 1
            End If
            Dim vcproject As Microsoft.VisualStudio.VCProjectEngine.VCProject = Nothing
            Dim conf As Microsoft.VisualStudio.VCProjectEngine.VCConfiguration
            Dim vcConfigs As Microsoft.VisualStudio.VCProjectEngine.IVCCollection
            vcproject = VSProjectConverter.GetVCProject(vcprojList(0))
            If vcproject IsNot Nothing Then
                vcConfigs = vcproject.Configurations
                ' Looks up the configuration by the last --cfg name; no match returns 1 with a
                ' message asking for --cfg.
                conf = vcConfigs.Item(vccfgName)
                If conf Is Nothing Then
                    WriteToConsole("--cfg option should be specified for --file option " + vccfgName)
                    WriteLog("--cfg option should be specified for --file option " + vccfgName)
                    Return 1
                Else
                    WriteLog("Only the personality file")
                    Dim anlPersFile As String
                    Dim pers As New VCProjectProperties(vcproject.Platforms, conf, vcproject.ProjectDirectory, vcproject.Name, sysIncludeDir, tab, pretok, usrAnlPers, indent, anlAddOptFileName, destPath, qaPrjName, product)
                    ' The personality is written to the --file path without precompiled headers;
                    ' an empty returned path counts as failure.
                    anlPersFile = pers.CreateVSAnalyserPers(vcproject, False, VSPers, Microsoft.VisualStudio.VCProjectEngine.pchOption.pchNone)
                    If Not String.IsNullOrEmpty(anlPersFile) Then
                        WriteLog("Analyser Personality OK: " + VSPers)
                    Else
                        Return 2
                    End If
                End If
            Else
                WriteToConsole("Option --file: Cannot find the specified project!")
                Return 1
            End If
        Catch ex As IO.IOException
            WriteLog(ex.ToString)
            WriteToConsole(ex.ToString)
            Return 3
        Catch ex As Exception
            WriteLog(ex.ToString)
            WriteToConsole(ex.ToString)
            Return 2
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Errors are only written to the console, so calling this on every exit path in Main cannot
    ''' throw again; the solution is closed without saving before the instance quits.
    ''' </summary>
    Public Shared Sub CloseDTE()
        Try
            If dteObject IsNot Nothing Then
                sln.Close(False)
                dteObject.Quit()
            End If
            MessageFilter.Revoke()
        Catch ex As Exception
            WriteToConsole("CloseDTE: " + ex.ToString)
        End Try
    End Sub

    Public Shared Sub WriteLog(ByVal text As String)
        If (isLog) Then
            VSCommonLib.LogFile.WriteLog(text)
        End If
    End Sub

    ''' <summary>
    ''' Passing Nothing to CreateLogFile ends the current log, and clearing isLog turns later
    ''' WriteLog calls into no-ops.
    ''' </summary>
    Public Shared Sub CloseLog()
        If isLog Then
            LogFile.CreateLogFile(Nothing)
            isLog = False
        End If
    End Sub

    ''' <summary>
    ''' Writes to standard error, so all messages, including the usage text and return codes, stay
    ''' off standard output.
    ''' </summary>
    Public Shared Sub WriteToConsole(ByVal text As String)
        Console.Error.WriteLine(text)
    End Sub
End Class


''' <summary>
''' COM import of the standard OLE message filter interface by its fixed IID; a registered filter
''' lets a single-threaded client retry calls that a busy server such as Visual Studio rejects.
''' </summary>
<System.Runtime.InteropServices.ComImportAttribute(), _
 System.Runtime.InteropServices.Guid("00000016-0000-0000-C000-000000000046"), _
 System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)> _
Interface IOleMessageFilter
    ''' <summary>
    ''' PreserveSig makes each method return its raw integer result instead of turning failures into
    ''' exceptions, as COM expects from a filter.
    ''' </summary>
    <System.Runtime.InteropServices.PreserveSig()> _
 Function HandleInComingCall( _
     ByVal dwCallType As Integer, _
     ByVal hTaskCaller As IntPtr, _
     ByVal dwTickCount As Integer, _
     ByVal lpInterfaceInfo As IntPtr) As Integer

    ''' <summary>
    ''' The returned value tells COM whether to retry the rejected call, and after how long, or to
    ''' cancel it.
    ''' </summary>
    <System.Runtime.InteropServices.PreserveSig()> _
    Function RetryRejectedCall( _
    ByVal hTaskCallee As IntPtr, _
    ByVal dwTickCount As Integer, _
    ByVal dwRejectType As Integer) As Integer

    ''' <summary>
    ''' Called while an outgoing call waits and messages arrive; the result tells COM how to handle
    ''' them.
    ''' </summary>
    <System.Runtime.InteropServices.PreserveSig()> _
    Function MessagePending( _
    ByVal hTaskCallee As IntPtr, _
    ByVal dwTickCount As Integer, _
    ByVal dwPendingType As Integer) As Integer

End Interface
