' Command-line entry point that turns Visual C++ projects or solutions into QA projects for the
' product named in the first argument. It collects the options into shared fields and hands them
' to VSCommonLib.VSProjectConverter. Main picks a profile from the executable name, checks the
' product argument and parses the rest in InitiateVariables. It then settles which solution or
' project list is used and where output and the log go. From there it either writes only an
' analyser personality through GeneratePersonality, or it builds the converter, optionally builds
' the projects, and maps the converter's result to a process return code; CloseDTE and CloseLog
' release the automation session and the log on the way out.
Imports System.IO
Imports System.Reflection
Imports EnvDTE
Imports EnvDTE80
Imports System.Runtime.InteropServices
Imports Microsoft.VisualStudio.VCProjectEngine

Partial Class ProjectConverter

    ''' <summary>
    ''' Product code from the first argument. Main upper-cases it and maps QAC++ to QACPP, so later
    ''' code sees QAC, QACPP or, for a bare version request, --VER. It also forms part of each
    ''' project's user settings file name.
    ''' </summary>
    Public Shared product As String
    Public Shared sysIncludeDir As String = ""

    ''' <summary>
    ''' Full paths from --ap, --cp and --mp. usrAnlPers becomes True only when --ap is given.
    ''' </summary>
    Dim Shared AnlPersOpt As String
    Dim Shared CompPersOpt As String
    Dim Shared MsgPersOpt As String
    Public Shared usrAnlPers As Boolean

    ''' <summary>
    ''' Output folder from --op, made absolute and ending in a backslash. When it is empty, Main
    ''' hands it to SetDestPath before using it.
    ''' </summary>
    Dim Shared destPath As String
    Dim Shared repOutput As Boolean
    Dim Shared srcFilterOpt As String

    ''' <summary>
    ''' Absolute paths of --vc project files that exist, each added once. Main clears this list when
    ''' a usable solution is found.
    ''' </summary>
    Dim Shared vcprojList As ArrayList
    ''' <summary>
    ''' Absolute paths from --sln. Main removes entries that do not exist, or clears the whole list
    ''' when none of them is an existing .sln file.
    ''' </summary>
    Dim Shared vcsolutionName As ArrayList

    Public Shared tab As String
    Public Shared indent As String
    ''' <summary>
    ''' Holds the last --cfg value, while vcconfList keeps every --cfg value in the order given.
    ''' </summary>
    Dim Shared vccfgName As String
    Dim Shared vcconfList As ArrayList

    Public Shared settingsFileName As String
    Public Shared anlAddOptFileName As String

    Public Shared pretok As Boolean
    Dim Shared build As Boolean
    Public Shared buildProject As Boolean

    ''' <summary>
    ''' Set by --file. Main then only writes an analyser personality to the VSPers path and exits.
    ''' </summary>
    Dim Shared onlyVSPers As Boolean
    Dim Shared qaPrjName As String
    Dim Shared ideSolName As String
    Dim Shared VSPers As String

    ''' <summary>
    ''' Filled by SetProfile from the executable name. They stay empty when the name ends in none of
    ''' the known suffixes.
    ''' </summary>
    Dim Shared appName As String = ""
    Dim Shared vsVer As String = ""
    Public Shared dteStr As String = ""

    Dim Shared usage As String

    Dim Shared logFile As System.IO.StreamWriter
    ''' <summary>
    ''' WriteLog and CloseLog act only while this is True. Main sets it True just before creating
    ''' the log file.
    ''' </summary>
    Dim Shared isLog As Boolean

    ''' <summary>
    ''' Set by --ver. When argument errors follow, Main returns 0 instead of printing the usage
    ''' error.
    ''' </summary>
    Dim Shared ver As Boolean

    Dim Shared solVCprojectList As ArrayList
    ''' <summary>
    ''' Automation objects used by CloseDTE, which closes sln and quits the instance only when
    ''' dteObject is set.
    ''' </summary>
    Dim Shared dteObject As DTE2
    Dim Shared sln As Solution

    ''' <summary>
    ''' True when Main settles on a solution, either an existing .sln from --sln or the --ide
    ''' solution. Solution input also clears the --vc lists.
    ''' </summary>
    Public Shared isSol As Boolean

    ''' <summary>
    ''' Handed to the converter's GetArgsVCProjectList when a solution is open, then passed back
    ''' with SetArgVCProjList.
    ''' </summary>
    Dim Shared argvcprojList As ArrayList

    ''' <summary>
    ''' Picks names, version and automation string from resources by the suffix of the executable's
    ''' name. For example, ProjectConverter08 ends with 08 and gets the 08 resources. Path and
    ''' extension are stripped again here, so a full path may also be passed. Each check is a
    ''' separate If, and a name matching none leaves the fields as they were.
    ''' </summary>
    Private Shared Sub SetProfile(ByVal exeFile As String)
        exeFile = Path.GetFileNameWithoutExtension(exeFile)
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

        ' Both VsUtills properties receive vsVer, so the common library works with the same
        ' version as this executable.
        VSCommonLib.VsUtills.VsVersion = vsVer
        VSCommonLib.VsUtills.ProductName = vsVer
    End Sub

    ''' <summary>
    ''' Returns the process exit code: 1 without arguments, 6 for an unknown product, 2 for argument
    ''' errors, 3 when no project or solution can be used, 4 for a failed personality, 7 for a
    ''' failed build and 5 for an exception. Otherwise it returns 0 or the converter result plus 10.
    ''' Early Exit Function returns skip the closing log lines after the Try.
    ''' </summary>
    <STAThread()> _
    Public Shared Function Main() As Integer

        Dim rCode As Integer = 0

        Dim args As String()

        Dim logfileName As String

        Dim slnNotExists As ArrayList

        Try

            ' Element 0 of the command-line arguments is the executable path, so the profile
            ' follows the name the program was started under.
            SetProfile(System.IO.Path.GetFileNameWithoutExtension(Environment.GetCommandLineArgs()(0)))

            ' Built after SetProfile so that appName is already filled in.
            usage = "Usage: " & appName & " <product>" & vbCrLf _
                & vbTab & "--sln OR --vc" & vbCrLf _
                & vbTab & "--sln <SolutionName>" & vbCrLf _
                & vbTab & "--vc <project1.vcproject>" & vbCrLf _
                & vbTab & "--vc <projectN.vcproject>" & vbCrLf _
                & vbTab & "[--name <QA project name>]" & vbCrLf _
                & vbTab & "[--ext ext1;ext2;..;extN]" & vbCrLf _
                & vbTab & "[--mp <message personality>]" & vbCrLf _
                & vbTab & "[--ap <analyser personality>]" & vbCrLf _
                & vbTab & "[--cp <compiler personality>]" & vbCrLf _
                & vbTab & "[--op <destination path>]" & vbCrLf _
                & vbTab & "[--rop ]" & vbCrLf _
                & vbTab & "[--tab <source code tab spacing>]" & vbCrLf _
                & vbTab & "[--build]" & vbCrLf _
                & vbTab & "[--id <code indent level>]" & vbCrLf _
                & vbTab & "[--cfg <VC project configuration>]" & vbCrLf _
                & vbTab & "[--pcf <project configuration file>]" & vbCrLf _
                & vbTab & "[--addopt <analyser personality additional options>]" & vbCrLf _
                & vbTab & "[--buildprj]" & vbCrLf _
                & vbTab & "[--ver]" & vbCrLf _
                & vbTab & "[--file <filename>]" & vbCrLf _
                & vbTab & "[--sysinclude]" & vbCrLf _
                & vbTab & "[--ide <SolutionName>]"

            args = Environment.GetCommandLineArgs()
            solVCprojectList = New ArrayList()
            vcprojList = New ArrayList()
            vcconfList = New ArrayList()
            argvcprojList = New ArrayList()
            vcsolutionName = New ArrayList()

            ' Only the executable name is present, so there is no product; the run ends with 1.
            If args.Length < 2 Then

                WriteToConsole(usage)
                WriteToConsole("Return Code: 1")
                Main = 1
                Exit Function
            End If

            ' Surrounding quotes are trimmed and case is ignored, so "qac++" ends up as QACPP.
            product = args(1).Trim(Chr(34)).ToUpperInvariant()

            If product.Equals("QAC++") Then
                product = "QACPP"
            End If

            ' --VER is accepted in the product position so that a bare version request still
            ' reaches InitiateVariables.
            If Not (product.Equals("QAC") Or product.Equals("QACPP")) And Not product.Equals("--VER") Then
                WriteToConsole("Incorrect product name")
                WriteToConsole("Return Code: 6")
                product = ""
                Main = 6
                Exit Function
            End If

            ' InitiateVariables returns Nothing when both a product and a project or solution were
            ' named; otherwise it returns the error text.
            Dim errormsg As String = InitiateVariables(args)

            If Not errormsg Is Nothing Then


                ' With --ver the version text has already been printed, so missing arguments end
                ' with 0 rather than the usage error.
                If Not ver Then
                    WriteToConsole(errormsg & vbCrLf & usage)
                    WriteToConsole("Return Code: 2")
                    Main = 2
                    Exit Function
                Else
                    Main = 0
                    Exit Function

                End If
            End If

            Dim projDir As String = ""
            Dim rmIndex As Integer
            slnNotExists = New ArrayList()

            isSol = False
            ' Each --sln entry ending in .sln is made absolute. Missing entries are collected for
            ' removal, and any existing .sln file sets isSol. An existing path with another
            ' extension is kept but does not set isSol.
            For rmIndex = 0 To vcsolutionName.Count - 1

                If vcsolutionName.Item(rmIndex).ToString().ToLowerInvariant().EndsWith(".sln") Then
                    vcsolutionName.Item(rmIndex) = IO.Path.GetFullPath(CStr(vcsolutionName.Item(rmIndex)))
                End If

                If Not File.Exists(CStr(vcsolutionName.Item(rmIndex))) Then
                    slnNotExists.Add(vcsolutionName.Item(rmIndex))
                Else

                    If (Path.GetExtension(CStr(vcsolutionName.Item(rmIndex))).Equals(".sln", StringComparison.OrdinalIgnoreCase)) Then
                        isSol = True
                    End If
                End If
            Next

            ' Without a usable .sln and without --ide, the solution list is dropped and only --vc
            ' projects remain.
            If isSol = False And String.IsNullOrEmpty(ideSolName) Then

                If vcsolutionName.Count > 0 Then
                    WriteToConsole("No solution file could be found for the associated solution folders")

                End If

                vcsolutionName.Clear()
            End If

            Dim rmindx As Integer
            ' With a solution, missing entries are removed and both --vc lists are cleared, so
            ' solution input wins over --vc. projDir becomes the first solution's folder.
            If isSol Then
                For rmindx = 0 To slnNotExists.Count - 1

                    vcsolutionName.Remove(slnNotExists.Item(rmindx))
                Next

                argvcprojList.Clear()
                vcprojList.Clear()

                If vcsolutionName.Count > 0 Then
                    projDir = System.IO.Path.GetDirectoryName(CStr(vcsolutionName.Item(0)))
                End If

            Else
                ' projDir here is the first project's file path, not its folder.
                If vcprojList.Count > 0 Then
                    projDir = CStr(vcprojList.Item(0))
                Else
                    ' Solution names still present here fall back on --ide: its folder becomes
                    ' projDir and the run continues as a solution run.
                    If vcsolutionName.Count > 0 Then
                        If String.IsNullOrEmpty(ideSolName) Then
                            WriteLog("No solution file could be found for the associated solution folders")
                            WriteToConsole("No solution file could be found for the associated solution folders")
                            WriteLog("Return Code 3")
                            WriteToConsole("Return Code 3")
                            Main = 3
                            Exit Function
                        Else
                            projDir = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(ideSolName))
                            isSol = True
                        End If
                    End If

                End If
            End If

            slnNotExists.Clear()

            ' For example, --sln naming a missing file with no --vc empties both lists and gives
            ' exit code 3.
            If vcsolutionName.Count = 0 And vcprojList.Count = 0 Then
                WriteToConsole("Cannot find any VC projects in the arguments list")
                WriteToConsole("Return Code: 3")
                Main = 3
                Exit Function
            End If

            ' Runs once the input lists are final and before any VCProject is loaded below.
            InitSolution()

            Dim projIndex As Integer
            ' Each project without a user settings file beside it gets one. For C:\p\a.vcproj and
            ' product QAC, the file checked is C:\p\a.vcproj.QACsettings. Existing settings files
            ' are left untouched.
            For projIndex = 0 To vcprojList.Count - 1

                Dim userSettingsFile As String = vcprojList.Item(projIndex) & "." & product & "settings"
                If Not System.IO.File.Exists(userSettingsFile) Then

                    Dim vcProj1 As VCProject = VSCommonLib.VSProjectConverter.GetVCProject(CStr(vcprojList.Item(projIndex)))
                    VSCommonLib.VsUtills.VCProjectUserSettings(CStr(vcprojList.Item(projIndex)), product, vcProj1, vccfgName, False)

                End If
            Next

            logfileName = ""
            ' Without --op, destPath goes to SetDestPath together with projDir and isSol before it
            ' is used for the log path.
            If String.IsNullOrEmpty(destPath) Then
                VSCommonLib.VSProjectConverter.SetDestPath(projDir, isSol, destPath, product, qaPrjName)
            End If

            ' The file name is appended directly, so destPath needs a trailing separator, which
            ' --op guarantees.
            logfileName = VSCommonLib.VsUtills.EvaluatePath(destPath, False) & "prjConv.log"

            ' A fresh log is made each run: the folder is created if needed and an old prjConv.log
            ' is deleted. Any failure only turns logging off, after which WriteLog writes nothing.
            Try 'creates the log file

                Dim pathName As String = System.IO.Path.GetDirectoryName(logfileName)
                If System.IO.Directory.Exists(pathName) = False Then
                    System.IO.Directory.CreateDirectory(pathName)
                End If

                If System.IO.File.Exists(logfileName) Then
                    System.IO.File.Delete(logfileName)
                End If

                isLog = True
                VSCommonLib.LogFile.CreateLogFile(logfileName)
            Catch ex As Exception
                isLog = False
                WriteToConsole("No log file.")
            End Try

            WriteLog("Args: " + System.Environment.CommandLine)

            ' With --file the run ends after the personality: 0 on success, 4 otherwise. The log
            ' and automation session are closed before returning.
            If onlyVSPers Then
                If GeneratePersonality() = 0 Then
                    ' operation OK
                    WriteToConsole("Analyser personality was created: " & VSPers)
                    WriteLog("Analyser personality was created: " & VSPers)
                    WriteLog("Return Code: 0")
                    CloseLog()

                    CloseDTE()
                    Main = 0
                    Exit Function
                Else
                    WriteLog("Analyser personality errors")
                    WriteToConsole("Return Code: 4")
                    WriteLog("Return Code: 4")
                    CloseLog()

                    CloseDTE()
                    Main = 4
                    Exit Function
                End If
            End If

            ' The converter receives every parsed option, the solution object and the log name in
            ' one constructor call, so all option handling must be finished before this point.
            Dim vsPrjConv As VSCommonLib.VSProjectConverter = New VSCommonLib.VSProjectConverter(product, AnlPersOpt, CompPersOpt, MsgPersOpt, usrAnlPers, _
                                                                                               destPath, repOutput, srcFilterOpt, vcprojList, vcsolutionName, _
                                                                                               tab, indent, vccfgName, vcconfList, settingsFileName, anlAddOptFileName, _
                                                                                               pretok, build, buildProject, onlyVSPers, sysIncludeDir, qaPrjName, ideSolName, sln, logfileName)

            vsPrjConv.SetLogFileName(logfileName)

            vsPrjConv.EliminateSubProjects()

            ' With an open solution, the converter fills argvcprojList from it. A result of 3 ends
            ' the run with exit code 3; otherwise the list is passed back with SetArgVCProjList.
            If Not sln Is Nothing Then

                Dim pRes As Integer = 0

                pRes = vsPrjConv.GetArgsVCProjectList(argvcprojList)

                If pRes = 3 Then
                    CloseDTE()
                    Main = 3
                    Exit Function
                End If

                vsPrjConv.SetArgVCProjList(argvcprojList)
            Else
                ' Without a solution object, a run that has solution names but no projects in
                ' either list ends with 3. The message depends on whether isSol was set through
                ' --ide.
                If vcprojList.Count = 0 And argvcprojList.Count = 0 And vcsolutionName.Count > 0 Then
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
                    Main = 3
                    Exit Function
                End If

            End If

            ' --buildprj builds before conversion. A failed build stops with 7, and no QA project
            ' is written.
            If buildProject Then
                If Not VSCommonLib.VSProjectConverter.BuildProjects() Then
                    rCode = 7
                    WriteLog("Return Code = " & rCode & " Build unsuccessfull")
                    WriteToConsole("Return Code = " & rCode & " Build unsuccessfull")

                    CloseDTE()
                    Main = rCode
                    Exit Function
                End If
            End If

            ' Adding 10 keeps converter results apart from Main's own codes. A converter result of
            ' 0 gives 10 and is reported as 0. A result of 2 gives 12, the missing-configuration
            ' case, which is also the exit code.
            rCode = vsPrjConv.CreateQAProject() + 10
            ' The name is read back from the converter after CreateQAProject and used in every
            ' message below.
            qaPrjName = vsPrjConv.getQAName()

            Select Case rCode
                Case 10
                    rCode = 0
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
        Catch exCom As COMException

            ' COM failures are reported on the console only and give 5.
            WriteToConsole(exCom.ToString())
            rCode = 5
            CloseDTE()

        Catch ex As Exception

            ' Other exceptions are printed and logged, the common log is set writable again, and
            ' the result is 5.
            WriteToConsole(ex.ToString())
            WriteLog(ex.ToString())
            VSCommonLib.LogFile.SetWrite(True)
            rCode = 5
            CloseDTE()
        End Try

        ' Reached after the Try ends normally or after an exception. The log is closed,
        ' VSCommonLib's log is set writable and reset with Nothing, and the code printed to
        ' standard error is the one returned.
        WriteLog("Return Code: " & rCode)
        CloseLog()
        VSCommonLib.LogFile.SetWrite(True)
        WriteToConsole("Return Code: " & rCode)
        VSCommonLib.LogFile.CreateLogFile(Nothing)

        Main = rCode

    End Function

    ''' <summary>
    ''' Walks every argument, including the executable name at index 0, and stores options in shared
    ''' fields. Most options that take a value read the next argument and step the index past it; an
    ''' option given last without its value raises an exception that Main turns into 5. Returns
    ''' Nothing when a product and at least one kept --vc project or --sln entry exist. Otherwise it
    ''' returns text such as " product  VC project or a solution  must be defined." when both are
    ''' missing.
    ''' </summary>
    Private Shared Function InitiateVariables(ByVal args As String()) As String

        Dim argIndex As Integer
        Dim product_defined As Boolean = False
        Dim project_defined As Boolean = True
        Dim errormsg As String = Nothing
        Dim vcProjName As String = Nothing

        ' These are reset on each call. anlAddOptFileName and settingsFileName start as empty
        ' strings so the comparison after the loop always has values.
        onlyVSPers = False
        usrAnlPers = False
        buildProject = False
        anlAddOptFileName = ""
        settingsFileName = ""

        For argIndex = 0 To args.Length - 1

            ' Only the first product word is taken. It is compared case-insensitively, and QAC++
            ' is stored as QACPP.
            If (args(argIndex).ToUpper(System.Globalization.CultureInfo.InvariantCulture) = "QAC" Or _
                args(argIndex).ToUpper(System.Globalization.CultureInfo.InvariantCulture) = "QACPP" Or _
                args(argIndex).ToUpper(System.Globalization.CultureInfo.InvariantCulture) = "QAC++") _
                And product_defined = False Then

                product = args(argIndex).ToUpper(System.Globalization.CultureInfo.InvariantCulture).Replace("QAC++", "QACPP")
                product_defined = True

            ElseIf args(argIndex) = "--mp" Then

                ' Path options are resolved against the current directory with GetFullPath.
                MsgPersOpt = System.IO.Path.GetFullPath(args(argIndex + 1))
                argIndex = argIndex + 1
                WriteLog("Msg Pers: " & MsgPersOpt)

            ElseIf args(argIndex) = "--ap" Then

                AnlPersOpt = System.IO.Path.GetFullPath(args(argIndex + 1))
                usrAnlPers = True
                argIndex = argIndex + 1
                WriteLog("Anl Pers: " & AnlPersOpt)

            ElseIf args(argIndex) = "--cp" Then

                CompPersOpt = System.IO.Path.GetFullPath(args(argIndex + 1))
                argIndex = argIndex + 1
                WriteLog("Comp Pers: " & CompPersOpt)

            ElseIf args(argIndex) = "--op" Then

                destPath = System.IO.Path.GetFullPath(args(argIndex + 1))
                argIndex = argIndex + 1
                If (destPath.EndsWith("\") = False) Then
                    destPath = destPath + "\"
                End If
                WriteLog("Dest Path: " & destPath)

            ElseIf args(argIndex) = "--rop" Then

                repOutput = True
                WriteLog("Replicate Project Folder Structure In Output enabled")

            ElseIf args(argIndex) = "--ext" Then

                srcFilterOpt = args(argIndex + 1)
                argIndex = argIndex + 1
                WriteLog("Src filter: " & srcFilterOpt)

            ElseIf args(argIndex) = "--vc" Then

                vcProjName = System.IO.Path.GetFullPath(args(argIndex + 1))

                ' Duplicates are skipped by exact comparison of full paths. A missing file is
                ' reported but not added, and its value argument is still consumed.
                If vcprojList.IndexOf(vcProjName) < 0 Then

                    If File.Exists(vcProjName) Then
                        vcprojList.Add(vcProjName)
                    Else
                        WriteToConsole("File does not exists or wrong path/name: " & vcProjName)
                        WriteLog("File does not exists or wrong path/name: " & vcProjName)
                    End If
                End If

                argIndex = argIndex + 1
                WriteLog("Vc project Name: " & vcProjName)

            ElseIf args(argIndex) = "--sln" Then

                ' --sln entries are only made absolute here; Main later checks whether they exist.
                vcsolutionName.Add(System.IO.Path.GetFullPath(args(argIndex + 1)))
                WriteLog("Solution Name: " & System.IO.Path.GetFullPath(args(argIndex + 1)))

            ElseIf args(argIndex) = "--tab" Then

                tab = args(argIndex + 1)
                argIndex = argIndex + 1
                WriteLog("Tab: " & tab)

            ElseIf args(argIndex) = "--id" Then

                indent = args(argIndex + 1)
                argIndex = argIndex + 1
                WriteLog("Indent: " & indent)

            ElseIf args(argIndex) = "--cfg" Then

                ' Each --cfg is appended to vcconfList, while vccfgName keeps only the latest
                ' value.
                vccfgName = args(argIndex + 1)
                vcconfList.Add(vccfgName)
                argIndex = argIndex + 1
                WriteLog("VCCfgName: " & vccfgName)

            ElseIf args(argIndex) = "--pcf" Then

                settingsFileName = System.IO.Path.GetFullPath(args(argIndex + 1))
                argIndex = argIndex + 1
                WriteLog("SettingsFileName: " & settingsFileName)

            ElseIf args(argIndex) = "--addopt" Then

                anlAddOptFileName = System.IO.Path.GetFullPath(args(argIndex + 1))
                argIndex = argIndex + 1
                WriteLog("Analyser pers Additional Options: " & anlAddOptFileName)

            ElseIf args(argIndex) = "--pretok" Then

                pretok = True
                WriteLog("Pretokenization support enabled")

            ElseIf args(argIndex) = "--build" Then

                build = True
                WriteLog("ShouldBuild support enabled")

            ElseIf args(argIndex) = "--buildprj" Then
                buildProject = True


            ElseIf args(argIndex) = "--file" Then

                onlyVSPers = True
                VSPers = System.IO.Path.GetFullPath(args(argIndex + 1))

            ElseIf args(argIndex) = "--sysinclude" Then
                sysIncludeDir = args(argIndex + 1)
                argIndex = argIndex + 1
            ElseIf args(argIndex) = "--name" Then

                qaPrjName = args(argIndex + 1)
                argIndex = argIndex + 1

            ElseIf args(argIndex) = "--ide" Then

                ideSolName = System.IO.Path.GetFullPath(args(argIndex + 1))
                argIndex = argIndex + 1

            ElseIf args(argIndex) = "--ver" Then

                ' Prints a version built from the executing assembly's four version parts and the
                ' file's last write date, followed by the usage text. It also sets ver for Main.
                Dim projConv As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
                Dim an As AssemblyName
                an = projConv.GetName()
                Dim FileLWT As DateTime = System.IO.File.GetLastWriteTime(projConv.Location)
                Dim Tstamp As String = FileLWT.ToLongDateString()
                Dim asembVer As String = "2.0.0"
                asembVer = an.Version.Major & "." & an.Version.Minor & "." & an.Version.Build & "." & an.Version.Revision

                Dim messageOUT As String = "" & vbCrLf & _
                                    "Project Converter " & asembVer & " for " & Tstamp & vbCrLf & _
                                    "Converts VC " & vsVer & " Projects to QA C/C++ projects." & vbCrLf & _
                                    "Copyright (c) Example Tools 2012" & vbCrLf & vbCrLf & _
                                    usage

                WriteToConsole(messageOUT)
                ver = True
            End If

        Next

        ' Paths from --addopt and --pcf are expanded with EvaluatePath and made absolute again
        ' after the loop, so each is processed once whatever the argument order.
        If Not String.IsNullOrEmpty(anlAddOptFileName) Then
            anlAddOptFileName = VSCommonLib.VsUtills.EvaluatePath(anlAddOptFileName, False)
            anlAddOptFileName = System.IO.Path.GetFullPath(anlAddOptFileName)
        End If


        If Not String.IsNullOrEmpty(settingsFileName) Then
            settingsFileName = VSCommonLib.VsUtills.EvaluatePath(settingsFileName, False)
            settingsFileName = System.IO.Path.GetFullPath(settingsFileName)
        End If

        ' A settings file equal to the additional options file, ignoring case, is dropped. For
        ' example, --pcf and --addopt both naming C:\cfg\a.txt leave only anlAddOptFileName set.
        If settingsFileName.ToLowerInvariant().Equals(anlAddOptFileName.ToLowerInvariant()) Then
            settingsFileName = ""
        End If

        ' Counts only what was kept: --vc files that exist and any --sln entry.
        If vcprojList.Count = 0 And vcsolutionName.Count = 0 Then
            project_defined = False
        End If

        ' Each missing item adds its phrase, and the closing words are appended only when
        ' something was missing.
        If product_defined = False Then
            errormsg = errormsg & " product "
        End If

        If project_defined = False Then
            errormsg = errormsg & " VC project or a solution "
        End If

        If errormsg Is Nothing Then
            InitiateVariables = Nothing
        Else
            errormsg = errormsg & " must be defined."
            InitiateVariables = errormsg
        End If

    End Function

    ''' <summary>
    ''' Returns 0 on success, 1 for unusable arguments, 3 for I/O errors and 2 for any other
    ''' exception or a personality that was not written. Only the first --vc project is used.
    ''' </summary>
    Public Shared Function GeneratePersonality() As Integer

        Try
            ' --file needs a --vc project. In a solution run Main has already cleared vcprojList,
            ' so this returns 1.
            If vcprojList.Count = 0 Then
                WriteToConsole("Option --file should be used only for VC projects")
                WriteLog("Option --file should be used only for VC projects")
                GeneratePersonality = 1
                Exit Function
            End If

            Dim vcProj1 As VCProject = Nothing
            vcProj1 = VSCommonLib.VSProjectConverter.GetVCProject(CStr(vcprojList.Item(0)))

            If Not vcProj1 Is Nothing Then

                ' The configuration is looked up by the --cfg name; when none is found, the
                ' function returns 1.
                Dim configs As IVCCollection = CType(vcProj1.Configurations, IVCCollection)
                Dim conf As VCConfiguration = CType(configs.Item(vccfgName), VCConfiguration)
                If conf Is Nothing Then
                    WriteToConsole("--cfg option should be specified for --file option " & vccfgName)
                    WriteLog("--cfg option should be specified for --file option " & vccfgName)
                    GeneratePersonality = 1
                    Exit Function
                End If

                WriteLog("Only the personality file")
                ' The properties object combines the project's platforms, the chosen configuration
                ' and the shared options. It writes the personality to VSPers without precompiled
                ' header handling.
                Dim VSProperties As VSCommonLib.VCProjectProperties = New VSCommonLib.VCProjectProperties(CType(vcProj1.Platforms, IVCCollection), conf, vcProj1.ProjectDirectory, _
                                                                                                           vcProj1.Name, sysIncludeDir, tab, _
                                                                                                           pretok, usrAnlPers, indent, anlAddOptFileName, _
                                                                                                           destPath, qaPrjName, product)

                Dim createP As String = VSProperties.CreateVSAnalyserPers(vcProj1, False, VSPers, pchOption.pchNone)

                ' An empty result means the personality was not written, and 2 is returned without
                ' a log line.
                If Not String.IsNullOrEmpty(createP) Then

                    WriteLog("Analyser Personality OK: " & VSPers)

                Else

                    GeneratePersonality = 2
                    Exit Function
                End If
            Else
                WriteToConsole("Option --file: Cannot find the specified project!")
                GeneratePersonality = 1
                Exit Function
            End If

        Catch exi As IOException

            ' I/O failures give 3 and other exceptions give 2; both are logged and printed.
            WriteLog(exi.ToString())
            WriteToConsole(exi.ToString())
            GeneratePersonality = 3
            Exit Function

        Catch ex As Exception

            WriteLog(ex.ToString())
            WriteToConsole(ex.ToString())
            GeneratePersonality = 2
            Exit Function
        End Try

        GeneratePersonality = 0

    End Function

    ''' <summary>
    ''' Closes the solution without saving and quits the automation instance when one exists, then
    ''' revokes the message filter. Errors are printed rather than thrown, so callers on error paths
    ''' carry on to set their return code.
    ''' </summary>
    Public Shared Sub CloseDTE()
        Try
            If Not dteObject Is Nothing Then
                sln.Close(False)
                dteObject.Quit()
            End If
            MessageFilter.Revoke()
        Catch ex As Exception
            WriteToConsole("CloseDTE: " + ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing while logging is off, for example after CloseLog or when creating the log
    ''' failed.
    ''' </summary>
    Public Shared Sub WriteLog(ByVal text As String)
        If isLog Then
            VSCommonLib.LogFile.WriteLog(text)
        End If

    End Sub

    ''' <summary>
    ''' Passing Nothing to CreateLogFile is how the log is closed here. Clearing isLog then turns
    ''' later WriteLog calls into no-ops.
    ''' </summary>
    Public Shared Sub CloseLog()
        If isLog Then
            VSCommonLib.LogFile.CreateLogFile(Nothing)
            isLog = False
        End If
    End Sub

    ''' <summary>
    ''' All messages, including return codes, go to standard error rather than standard output.
    ''' </summary>
    Public Shared Sub WriteToConsole(ByVal text As String)
        Console.Error.WriteLine(text)
    End Sub

End Class
