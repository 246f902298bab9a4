' Converts Visual Studio C++ projects or solutions, named on the command line, into a QA project
' through the Visual Studio automation model. Main picks a version profile from the executable's
' name suffix and builds the usage text. It then checks the product argument, and
' InitiateVariables turns the remaining arguments into the shared fields that every other method
' reads. Main then chooses between solution and project input, creates missing per-project
' settings files and opens the log. Finally it either writes only an analyser personality through
' GeneratePersonality or passes every parsed field to VSProjectConverter to build and convert.
' Every exit path calls CloseDTE and reports a numeric return code on standard error.
Imports EnvDTE
Imports VSCommonLib
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports EnvDTE80
Imports System.Reflection
Imports System.Runtime.InteropServices.ComTypes
Imports Microsoft.VisualStudio.VCProjectEngine

Partial Friend Class ProjectConverter

    Public Shared product As String 'vc++
    ''' <summary>
    ''' Taken verbatim from --sysinclude, unlike most path options, which go through GetFullPath.
    ''' </summary>
    Public Shared sysIncludeDir As String = ""

    Private Shared appName As String = ""
    Private Shared vsVer As String = ""

    ''' <summary>
    ''' Filled by SetProfile from resources chosen by the executable name's suffix; it stays empty
    ''' when no suffix matches.
    ''' </summary>
    Public Shared dteStr As String = ""

    ''' <summary>
    ''' These three hold full paths from --ap, --cp and --mp; only --ap also sets usrAnlPers.
    ''' </summary>
    Private Shared AnlPersOpt As String
    Private Shared CompPersOpt As String
    Private Shared MsgPersOpt As String
    Public Shared usrAnlPers As Boolean

    Private Shared destPath As String

    Private Shared repOutput As Boolean

    Private Shared srcFilterOpt As String
    ''' <summary>
    ''' Holds full paths of --vc projects that existed when parsed, with repeats skipped by
    ''' ArrayList.IndexOf, which compares strings case-sensitively.
    ''' </summary>
    Private Shared vcprojList As ArrayList
    ''' <summary>
    ''' Holds full paths from --sln, including ones that do not exist; Main removes or clears those
    ''' before conversion.
    ''' </summary>
    Private Shared vcsolutionName As ArrayList
    Public Shared tab As String 'code tab spacing
    Public Shared indent As String 'code indent level
    ''' <summary>
    ''' Holds only the last --cfg value, while vcconfList keeps every --cfg value in order.
    ''' </summary>
    Private Shared vccfgName As String
    Private Shared vcconfList As ArrayList
    Public Shared settingsFileName As String
    Public Shared anlAddOptFileName As String

    Public Shared pretok As Boolean
    Private Shared build As Boolean
    Public Shared buildProject As Boolean
    ''' <summary>
    ''' Set by --file; Main then stops after GeneratePersonality instead of creating a QA project.
    ''' </summary>
    Private Shared onlyVSPers As Boolean

    Private Shared qaPrjName As String

    Private Shared ideSolName As String

    ''' <summary>
    ''' Output path of the analyser personality for --file mode.
    ''' </summary>
    Private Shared VSPers As String

    Private Shared usage As String

    Private Shared logStream As IO.StreamWriter
    Private Shared isLog As Boolean
    ''' <summary>
    ''' Set by --ver so Main can return 0 when version output was requested but required parameters
    ''' are missing.
    ''' </summary>
    Private Shared ver As Boolean

    Private Shared solVCprojectList As ArrayList

    ''' <summary>
    ''' Closed and quit by CloseDTE together with sln.
    ''' </summary>
    Private Shared dteObject As DTE2 'VS environment OM object!
    Private Shared sln As Solution

    Public Shared isSol As Boolean
    ''' <summary>
    ''' Filled by VSProjectConverter.GetArgsVCProjectList when a solution object exists, then handed
    ''' back through SetArgVCProjList.
    ''' </summary>
    Private Shared argvcprojList As ArrayList

    ''' <summary>
    ''' The suffix picks the resource set; for example "ProjectConverter08" matches "08", so the 08
    ''' name, version and DTE strings are used. With no matching suffix, appName, vsVer and dteStr
    ''' keep their previous values, empty on first use. The results are also copied into VsUtills
    ''' for shared use.
    ''' </summary>
    Private Shared Sub SetProfile(ByVal exeFile As String)
        exeFile = IO.Path.GetFileNameWithoutExtension(exeFile)
        If exeFile.EndsWith("05") Then
            appName = My.Resources.prjVS05Name
            vsVer = My.Resources.ver05
            dteStr = My.Resources.envdte05
        End If
        If exeFile.EndsWith("08") Then
            appName = My.Resources.prjVS08Name
            vsVer = My.Resources.ver08
            dteStr = My.Resources.envdte08
        End If
        If exeFile.EndsWith("10") Then
            appName = My.Resources.prjVS10Name
            vsVer = My.Resources.ver10
            dteStr = My.Resources.envdte10
        End If
        VsUtills.VsVersion = vsVer
        VsUtills.ProductName = vsVer
    End Sub

    ''' <summary>
    ''' Returns Nothing when a product and at least one project or solution were given. Otherwise it
    ''' returns a message built from pieces; with neither given, the message is " product  VC
    ''' project or a solution  must be defined.", because VB treats the initial Nothing as an empty
    ''' string when concatenating.
    ''' </summary>
    Private Shared Function InitiateVariables(ByVal args() As String) As String
        Dim index As Integer

        Dim productOK As Boolean = False

        Dim vcprojOK As Boolean = True

        Dim missingParams As String = Nothing
        Dim projName As String = Nothing

        'Init values
        onlyVSPers = False

        'set user analyser personality
        usrAnlPers = False

        buildProject = False

        anlAddOptFileName = ""
        settingsFileName = ""
        ' The scan starts at index 0, so the executable path in args(0) is seen too; it matches
        ' neither the product test nor any option. Unknown arguments are ignored without a
        ' message.
        For index = 0 To args.Length - 1
            ' Only the first product-like argument is taken, compared case-insensitively; later
            ' ones fall into the Select Case, where they match nothing.
            If (args(index).ToUpper(System.Globalization.CultureInfo.InvariantCulture) = "QAC" Or args(index).ToUpper(System.Globalization.CultureInfo.InvariantCulture) = "QACPP" Or
            args(index).ToUpper(System.Globalization.CultureInfo.InvariantCulture) = "QAC++") And productOK = False Then
                product = args(index).ToUpper(System.Globalization.CultureInfo.InvariantCulture).Replace("QAC++", "QACPP")
                productOK = True
            Else
                ' Option names are matched case-sensitively, so "--VC" is ignored. Options that
                ' take a value read args(index + 1) and then advance index past it; a value-taking
                ' option given last throws, and Main's general handler turns that into return code
                ' 5.
                Select Case args(index)
                    Case "--mp"
                        ' GetFullPath resolves relative paths against the current directory.
                        MsgPersOpt = IO.Path.GetFullPath(args(index + 1))
                        index += 1
                        WriteLog("Msg Pers: " & MsgPersOpt)
                    Case "--ap"
                        AnlPersOpt = IO.Path.GetFullPath(args(index + 1))
                        usrAnlPers = True
                        index += 1
                        WriteLog("Anl Pers: " & AnlPersOpt)
                    Case "--cp"
                        CompPersOpt = IO.Path.GetFullPath(args(index + 1))
                        index += 1
                        WriteLog("Comp Pers: " & CompPersOpt)
                    Case "--op"
                        destPath = IO.Path.GetFullPath(args(index + 1))
                        index += 1
                        ' For example, "--op out" run from C:\w gives "C:\w\out\".
                        If Not destPath.EndsWith("\") Then destPath &= "\"
                        WriteLog("Dest Path: " & destPath)
                    Case "--rop"
                        repOutput = True
                        WriteLog("Replicate Project Folder Structure In Output enabled")
                    Case "--ext"
                        srcFilterOpt = args(index + 1)
                        index += 1
                        WriteLog("Src filter: " & srcFilterOpt)
                    Case "--vc"
                        projName = IO.Path.GetFullPath(args(index + 1))
                        ' A project that does not exist is reported but still logged as the
                        ' project name below; it is not added, so it can make the "VC project or a
                        ' solution" check fail.
                        If vcprojList.IndexOf(projName) < 0 Then
                            If IO.File.Exists(projName) Then
                                vcprojList.Add(projName)
                            Else
                                WriteToConsole("File does not exists or wrong path/name: " & projName)
                                WriteLog("File does not exists or wrong path/name: " & projName)
                            End If
                        End If
                        index += 1
                        WriteLog("Vc project Name: " & projName)
                    Case "--sln"
                        vcsolutionName.Add(IO.Path.GetFullPath(args(index + 1)))
                        WriteLog("Solution Name: " & IO.Path.GetFullPath(args(index + 1)))
                    Case "--tab"
                        tab = args(index + 1)
                        index += 1
                        WriteLog("Tab: " & tab)
                    Case "--id"
                        indent = args(index + 1)
                        index += 1
                        WriteLog("Indent: " & indent)
                    Case "--cfg"
                        vccfgName = args(index + 1)
                        ' Every --cfg is kept in vcconfList, but vccfgName is overwritten each
                        ' time, so GeneratePersonality and the settings-file step use only the
                        ' last one.
                        vcconfList.Add(vccfgName)
                        index += 1
                        WriteLog("VCCfgName: " & vccfgName)
                    Case "--pcf"
                        settingsFileName = IO.Path.GetFullPath(args(index + 1))
                        index += 1
                        WriteLog("SettingsFileName: " & settingsFileName)
                    Case "--addopt"
                        anlAddOptFileName = IO.Path.GetFullPath(args(index + 1))
                        index += 1
                        WriteLog("Analyser pers Additional Options: " & anlAddOptFileName)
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
                        VSPers = IO.Path.GetFullPath(args(index + 1))
                    Case "--sysinclude"
                        sysIncludeDir = args(index + 1)
                        index += 1
                    Case "--name"
                        qaPrjName = args(index + 1)
                        index += 1
                    Case "--ide"
                        ideSolName = IO.Path.GetFullPath(args(index + 1))
                        index += 1
                    ' Builds the version from the assembly's four version parts and the assembly
                    ' file's last write time, then prints it with the usage text to standard
                    ' error. Parsing continues afterwards.
                    Case "--ver"
                        Dim assem As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()

                        Dim assemName As System.Reflection.AssemblyName = assem.GetName()

                        ' --- Read the compiliation date
                        Dim dateCreation As DateTime = System.IO.File.GetLastWriteTime(assem.Location)
                        Dim sdateCreation As String = dateCreation.ToLongDateString()

                        Dim verString As String = "2.0.0"
                        verString = assemName.Version.Major.ToString() & "." & assemName.Version.Minor.ToString() & "." & _
                        assemName.Version.Build.ToString() & "." & assemName.Version.Revision.ToString()

                        Dim str As String = vbCrLf & "Project Converter " & verString & " for " & sdateCreation & vbCrLf & "Converts VC " & vsVer & " Projects to QA C/C++ projects." & vbCrLf & "Copyright (c) Example Software Ltd 2012" & vbCrLf + vbCrLf & usage
                        WriteToConsole(str)
                        ver = True
                End Select
            End If
        Next

        ' The two option files are expanded by VsUtills.EvaluatePath and then made absolute again,
        ' so the comparison below sees normalised paths.
        If Not String.IsNullOrEmpty(anlAddOptFileName) Then
            anlAddOptFileName = VsUtills.EvaluatePath(anlAddOptFileName, False)
            anlAddOptFileName = IO.Path.GetFullPath(anlAddOptFileName)
        End If
        If Not String.IsNullOrEmpty(settingsFileName) Then
            settingsFileName = VsUtills.EvaluatePath(settingsFileName, False)
            settingsFileName = IO.Path.GetFullPath(settingsFileName)
        End If
        ' When the project configuration file and the additional-options file resolve to the same
        ' path, ignoring case, the settings file is dropped so one file is not used for both
        ' roles. When both are empty, the comparison also matches and settingsFileName simply
        ' stays empty.
        If settingsFileName.ToLowerInvariant.Equals(anlAddOptFileName.ToLowerInvariant) Then
            settingsFileName = ""
        End If

        ' Solutions are counted even if their files do not exist; Main checks existence later.
        If vcprojList.Count = 0 And vcsolutionName.Count = 0 Then
            vcprojOK = False
        End If
        If Not productOK Then
            missingParams &= " product "
        End If
        If Not vcprojOK Then
            missingParams &= " VC project or a solution "
        End If
        If missingParams Is Nothing Then Return Nothing
        missingParams &= " must be defined."
        Return missingParams
    End Function


    ''' <summary>
    ''' Returns 0 on success, 1 when there is no --vc project or the project or configuration
    ''' cannot be found, 3 on an I/O error and 2 on any other exception or a personality that was
    ''' not written. Only the first --vc project is used.
    ''' </summary>
    Public Shared Function GeneratePersonality() As Integer

        Try
            If vcprojList.Count = 0 Then
                WriteToConsole("Option --file should be used only for VC projects")
                WriteLog("Option --file should be used only for VC projects")
                Return 1
            End If
            Dim vcproject As VCProject = Nothing
            ' Only the first --vc project is loaded, even when several were given.
            vcproject = VSProjectConverter.GetVCProject(CType(vcprojList(0), String))

            If vcproject IsNot Nothing Then
                Dim vcCollection As IVCCollection = CType(vcproject.Configurations, IVCCollection)
                ' The configuration is looked up by the last --cfg value.
                Dim vcConf As VCConfiguration = CType(vcCollection.Item(vccfgName), VCConfiguration)

                If vcConf Is Nothing Then
                    WriteToConsole("--cfg option should be specified for --file option " & vccfgName)
                    WriteLog("--cfg option should be specified for --file option " & vccfgName)
                    Return 1
                End If

                WriteLog("Only the personality file")

                'Set analyser options here
                Dim vsProjSettings As New VCProjectProperties(vcproject.Platforms, vcConf, vcproject.ProjectDirectory, _
                vcproject.Name, sysIncludeDir, tab, pretok, usrAnlPers, indent, anlAddOptFileName, destPath, qaPrjName, product)

                ' No precompiled-header handling is requested, and the result is written to the
                ' --file path. Any non-empty string returned counts as success.
                Dim res As String = vsProjSettings.CreateVSAnalyserPers(vcproject, False, VSPers, pchOption.pchNone)
                If Not String.IsNullOrEmpty(res) Then
                    WriteLog("Analyser Personality OK: " & VSPers)
                Else
                    Return 2
                End If
            Else
                WriteToConsole("Option --file: Cannot find the specified project!")
                Return 1
            End If
        Catch ex As IO.IOException
            WriteLog(ex.ToString())
            WriteToConsole(ex.ToString())
            Return 3
        Catch ex As Exception
            WriteLog(ex.ToString())
            WriteToConsole(ex.ToString())
            Return 2
        End Try
        Return 0
    End Function


    ''' <summary>
    ''' Closes the solution without saving before quitting the IDE, then revokes the message filter
    ''' even when no DTE object exists. Exceptions are only printed, so callers still go on to
    ''' report their return code.
    ''' </summary>
    Public Shared Sub CloseDTE()
        Try
            If dteObject IsNot Nothing Then
                sln.Close(False)
                dteObject.Quit()
            End If
            MessageFilter.Revoke()
        Catch ex As Exception
            WriteToConsole("CloseDTE: " & ex.ToString())
        End Try
    End Sub


    ''' <summary>
    ''' Does nothing until isLog is set, so calls made before the log is opened, or after CloseLog,
    ''' are lost.
    ''' </summary>
    Public Shared Sub WriteLog(ByVal text As String)
        If isLog Then
            LogFile.WriteLog(text)
        End If
    End Sub
    ''' <summary>
    ''' Clears isLog after the call so later WriteLog calls are ignored.
    ''' </summary>
    Public Shared Sub CloseLog()
        If isLog Then
            LogFile.CreateLogFile(Nothing)
            isLog = False
        End If
    End Sub

    ''' <summary>
    ''' All user-facing messages, including the usage text and return codes, go to standard error
    ''' rather than standard output.
    ''' </summary>
    Public Shared Sub WriteToConsole(ByVal text As String)
        Console.Error.WriteLine(text)
    End Sub

    ' ------------
    ' MAIN
    ' ------------
    <STAThread()> _
    Public Shared Function Main() As Integer
        Dim index As Integer

        Dim returnValue As Integer = 0

        Try
            ' This runs before the usage text, which names appName, and before InitiateVariables
            ' because --ver prints vsVer.
            SetProfile(IO.Path.GetFileNameWithoutExtension(Environment.GetCommandLineArgs()(0)))

            usage = "Usage: " & appName & " <product>" & vbCrLf &
           vbTab & "--sln OR --vc" & vbCrLf &
           vbTab & "--sln <SolutionName>" & vbCrLf &
           vbTab & "--vc <project1.vcproject>" & vbCrLf &
           vbTab & "--vc <projectN.vcproject>" & vbCrLf &
           vbTab & "[--name <QA project name>]" & vbCrLf &
           vbTab & "[--ext ext1;ext2;..;extN]" & vbCrLf &
           vbTab & "[--mp <message personality>]" & vbCrLf &
           vbTab & "[--ap <analyser personality>]" & vbCrLf &
           vbTab & "[--cp <compiler personality>]" & vbCrLf &
           vbTab & "[--op <destination path>]" & vbCrLf &
           vbTab & "[--rop ]" & vbCrLf & 'Replicate Project Folder Structure In Output
           vbTab & "[--tab <source code tab spacing>]" & vbCrLf &
           vbTab & "[--build]" & vbCrLf &
           vbTab & "[--id <code indent level>]" & vbCrLf &
           vbTab & "[--cfg <VC project configuration>]" & vbCrLf &
           vbTab & "[--pcf <project configuration file>]" & vbCrLf &
           vbTab & "[--addopt <analyser personality additional options>]" & vbCrLf &
           vbTab & "[--buildprj]" & vbCrLf &
           vbTab & "[--ver]" & vbCrLf &
           vbTab & "[--file <filename>]" & vbCrLf &
           vbTab & "[--sysinclude]" & vbCrLf &
           vbTab & "[--ide <SolutionName>]"


            ' args(0) is the executable path, so a call with no user arguments has length 1 and
            ' gets the usage text.
            Dim args() As String = Environment.GetCommandLineArgs()

            solVCprojectList = New ArrayList
            vcprojList = New ArrayList
            vcconfList = New ArrayList

            argvcprojList = New ArrayList
            vcsolutionName = New ArrayList

            If args.Length < 2 Then
                WriteToConsole(usage)
                WriteToConsole("Return Code: 1")
                Return 1
            End If

            ' The first user argument must be the product, or --ver. For example, "qac++" in
            ' quotes becomes "QAC++" and then "QACPP".
            product = args(1).Trim(""""c).ToUpperInvariant()
            If product.Equals("QAC++") Then
                product = "QACPP"
            End If

            If Not (product.Equals("QAC") Or product.Equals("QACPP")) And Not product.Equals("--VER") Then
                WriteToConsole("Incorrect product name")
                WriteToConsole("Return Code: 6")
                product = ""
                Return 6
            End If

            'Check the parameters 
            Dim missingParams As String = InitiateVariables(args)
            ' With --ver plus a valid product and project, missingParams is Nothing, so the
            ' conversion still runs after the version is printed.
            If missingParams IsNot Nothing Then
                If ver Then
                    Return 0
                Else
                    WriteToConsole(missingParams & vbCrLf & usage)
                    WriteToConsole("Return Code: 2")
                    Return 2
                End If
            End If
            Dim solutionDir As String = ""

            Dim notVcsln As New ArrayList
            isSol = False
            ' Missing entries are collected in notVcsln; directories also land there, because
            ' File.Exists is false for them. isSol becomes true when at least one existing entry
            ' has a .sln extension.
            For index = 0 To vcsolutionName.Count - 1
                'Convert solution name to full path if given with relative path
                If vcsolutionName(index).ToString().ToLowerInvariant().EndsWith(".sln") Then
                    vcsolutionName(index) = IO.Path.GetFullPath(vcsolutionName(index))
                End If
                If Not IO.File.Exists(vcsolutionName(index)) Then
                    notVcsln.Add(vcsolutionName(index))
                ElseIf IO.Path.GetExtension(CType(vcsolutionName(index), String)).Equals(".sln", StringComparison.OrdinalIgnoreCase) Then
                    isSol = True
                End If
            Next

            ' Without a real .sln file or an --ide solution, all solution names are discarded and
            ' only --vc projects remain.
            If isSol = False And String.IsNullOrEmpty(ideSolName) Then
                If vcsolutionName.Count > 0 Then
                    WriteToConsole("No solution file could be found for the associated solution folders")
                End If
                vcsolutionName.Clear()
            End If

            ' When a solution is present, it takes precedence: missing names are removed and every
            ' --vc project is dropped. solutionDir then becomes the folder of the first remaining
            ' solution.
            If isSol Then
                For index = 0 To notVcsln.Count - 1
                    vcsolutionName.Remove(notVcsln.Item(index))
                Next
                argvcprojList.Clear()
                vcprojList.Clear()
                If vcsolutionName.Count > 0 Then
                    solutionDir = IO.Path.GetDirectoryName(vcsolutionName(0))
                End If
            ElseIf vcprojList.Count > 0 Then
                ' In this case solutionDir receives the project file path itself, not its folder.
                solutionDir = CType(vcprojList(0), String)
            ElseIf vcsolutionName.Count > 0 Then
                If String.IsNullOrEmpty(ideSolName) Then
                    WriteLog("No solution file could be found for the associated solution folders")
                    WriteToConsole("No solution file could be found for the associated solution folders")
                    WriteLog("Return Code 3")
                    WriteToConsole("Return Code 3")
                    Return 3
                Else
                    ' The --ide solution supplies the folder and marks the run as solution-based,
                    ' even though no .sln file was found among the --sln names.
                    solutionDir = IO.Path.GetDirectoryName(IO.Path.GetFullPath(ideSolName))
                    isSol = True
                End If
            End If
            notVcsln.Clear()

            If vcsolutionName.Count = 0 And vcprojList.Count = 0 Then
                WriteToConsole("Cannot find any VC projects in the arguments list")
                WriteToConsole("Return Code: 3")
                Return 3
            End If

            InitSolution()

            Dim prjSettingsRef As VCProject
            Dim userPrjSettingsFname As String
            Dim i As Integer

            'Check for _settings file
            For i = 0 To vcprojList.Count - 1
                userPrjSettingsFname = vcprojList.Item(i) & "." & product & "settings"
                If Not IO.File.Exists(userPrjSettingsFname) Then
                    prjSettingsRef = VSProjectConverter.GetVCProject(CType(vcprojList.Item(i), String))
                    VsUtills.VCProjectUserSettings(CType(vcprojList.Item(i), String), product, prjSettingsRef, vccfgName, False)
                End If
            Next

            Dim logName As String = ""
            ' Without --op, SetDestPath receives the solution or project location, isSol, the
            ' product and the --name value; the log path is built from destPath afterwards.
            If String.IsNullOrEmpty(destPath) Then
                VSProjectConverter.SetDestPath(solutionDir, isSol, destPath, product, qaPrjName)
            End If
            logName = VsUtills.EvaluatePath(destPath, False) & "prjConv.log"
            ' An old log is deleted so each run starts a fresh file. If anything here fails,
            ' logging stays off and the conversion continues with console output only.
            Try
                Dim logdirectory As String = IO.Path.GetDirectoryName(logName)
                If Not IO.Directory.Exists(logdirectory) Then
                    IO.Directory.CreateDirectory(logdirectory)
                End If
                If IO.File.Exists(logName) Then
                    IO.File.Delete(logName)
                End If
                isLog = True

                LogFile.CreateLogFile(logName)
            Catch ex As Exception
                isLog = False
                WriteToConsole("No log file.")
            End Try
            ' This is the first line that can reach the log, since logging has just been enabled.
            WriteLog("Args: " & Environment.CommandLine)

            ' --file mode writes only the analyser personality. Every non-zero result from
            ' GeneratePersonality (1, 2 or 3) is reported as 4.
            If onlyVSPers Then
                If GeneratePersonality() = 0 Then
                    WriteToConsole("Analyser personality was created: " & VSPers)
                    WriteLog("Analyser personality was created: " & VSPers)
                    WriteLog("Return Code: 0")
                    CloseLog()
                    CloseDTE()
                    Return 0
                Else
                    WriteLog("Analyser personality errors")
                    WriteToConsole("Return Code: 4")
                    WriteLog("Return Code: 4")
                    CloseLog()
                    CloseDTE()
                    Return 4
                End If
            End If

            Dim vsPrjConv As New VSProjectConverter(product, AnlPersOpt, CompPersOpt, MsgPersOpt, usrAnlPers, destPath, repOutput, srcFilterOpt, vcprojList, _
            vcsolutionName, tab, indent, vccfgName, vcconfList, settingsFileName, anlAddOptFileName, pretok, build, buildProject, onlyVSPers,
            sysIncludeDir, qaPrjName, ideSolName, sln, logName)
            vsPrjConv.SetLogFileName(logName)
            vsPrjConv.EliminateSubProjects()

            ' With a solution object, the projects named in the arguments are resolved against it;
            ' a result of 3 aborts the run.
            If sln IsNot Nothing Then
                index = 0
                index = vsPrjConv.GetArgsVCProjectList(argvcprojList)
                If index = 3 Then
                    CloseDTE()
                    Return 3
                End If
                vsPrjConv.SetArgVCProjList(argvcprojList)

            ElseIf (vcprojList.Count = 0 And argvcprojList.Count = 0 And vcsolutionName.Count > 0) Then
                If isSol Then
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

            'Build project
            If buildProject Then
                If Not VSProjectConverter.BuildProjects() Then
                    returnValue = 7
                    WriteLog("Return Code = " & returnValue & " Build unsuccessfull")
                    WriteToConsole("Return Code = " & returnValue & " Build unsuccessfull")
                    CloseDTE()
                    Return returnValue
                End If
            End If
            ' Adding 10 maps CreateQAProject's result into 10 and above. For example, a result of
            ' 4 becomes 14, "used by another process", and that value is returned as is. Only 10
            ' is mapped back to 0.
            returnValue = vsPrjConv.CreateQAProject() + 10
            qaPrjName = vsPrjConv.getQAName()
            Select Case returnValue
                Case 10
                    returnValue = 0
                    WriteToConsole("Project file: " & qaPrjName & " was created.")
                    WriteLog("Project file: " & qaPrjName & " was created.")
                Case 12
                    WriteToConsole("Cannot find specified configuration to generate " & qaPrjName)
                    WriteLog("Cannot find specified configuration to generate " & qaPrjName)
                Case 13
                    WriteToConsole("There were errors while trying to load VC projectct file ")
                    WriteLog("There were errors while trying to load VC projectct file ")
                Case 14
                    WriteToConsole("Cannot create QA project. The file " & qaPrjName & " is used by another process.")
                    WriteLog("Cannot create QA project. The file " & qaPrjName & " is used by another process.")
                Case 15
                    WriteToConsole("There is an output path too long for " & qaPrjName)
                    WriteLog("There is an output path too long for " & qaPrjName)
                Case 16
                    WriteToConsole("There were errors generating analyser personality for " & qaPrjName)
                    WriteLog("There were errors generating analyser personality for " & qaPrjName)
                Case Else
                    WriteToConsole("There were errors while trying to generate project file: " & qaPrjName)
                    WriteLog("There were errors while trying to generate project file: " & qaPrjName)
            End Select
            CloseDTE()


        Catch ex As COMException
            ' COM errors are printed but not logged, unlike the general handler below; both return
            ' 5 and close the IDE.
            WriteToConsole(ex.ToString())
            returnValue = 5
            CloseDTE()

        Catch ex As Exception
            WriteToConsole(ex.ToString())
            WriteLog(ex.ToString())
            LogFile.SetWrite(True)
            returnValue = 5
            CloseDTE()
        End Try

        ' The return code must be logged before CloseLog, since WriteLog ignores calls afterwards.
        WriteLog("Return Code: " & returnValue)
        CloseLog()
        LogFile.SetWrite(True)
        WriteToConsole("Return Code: " & returnValue)
        LogFile.CreateLogFile(Nothing)

        Return returnValue
    End Function

End Class
