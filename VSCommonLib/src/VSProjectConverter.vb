Imports Microsoft.VisualStudio.VCProjectEngine
Imports EnvDTE
Imports EnvDTE80
Imports VCProjectWCEPlatformLibrary

''' <summary>
''' All fields are Shared, so each constructor call overwrites the state of any earlier instance.
''' The shared methods read whatever the last constructor, CreateQAProject or GetProjectsSolution
''' left behind. The project file is a line format: each folder is a StartProjectMarker block of
''' key=value lines and file lines closed by EndContainedFilesMarker. A folder's children sit
''' between StartSubProjectMarker and EndSubProjectMarker.
''' </summary>
Public Class VSProjectConverter

#Region "Private fields"
    Private Shared product As String
    Public Shared AnlPersOpt As String
    Public Shared CompPersOpt As String
    Public Shared MsgPersOpt As String
    Private Shared usrAnlPers As Boolean
    Private Shared destPath As String
    Private Shared repOutput As Boolean
    Private Shared srcFilterOpt As String
    Private Shared vcprojList As ArrayList
    Private Shared vcsolutionName As ArrayList
    Private Shared tab As String
    Private Shared indent As String
    Private Shared vccfgName As String
    Private Shared vcconfList As ArrayList
    Private Shared settingsFileName As String
    Private Shared anlAddOptFileName As String
    Private Shared pretok As Boolean
    Private Shared build As Boolean
    Public Shared buildProject As Boolean
    Private Shared onlyVSPers As Boolean
    Private Shared qaProjectName As String
    Private Shared ideSolName As String

    Private Shared settingsFile As System.IO.StreamWriter
    Private Shared swPrjFile As System.IO.StreamWriter
    Private Shared prjName As String
    Private Shared sysIncludeDir As String = ""
    Private Shared output As String
    Public Shared AnlPers As String
    Public Shared CompPers As String
    Public Shared MsgPers As String
    Private Shared srcFilter As String
    Private Shared vcprojFileName As String
    Private Shared prjFilesCol As Microsoft.VisualStudio.VCProjectEngine.IVCCollection
    Private Shared cfg As Microsoft.VisualStudio.VCProjectEngine.VCConfiguration
    Private Shared cfgName As String
    Private Shared platformName As String
    Private Shared outPretok As String
    Private Shared outputPath As String

    Private Shared topFolder As Boolean
    Private Shared iter As Integer
    Private Shared solVCprojectList As New ArrayList
    Public Shared argvcprojList As New ArrayList
    Private Shared sln As EnvDTE.Solution
    Private Shared logFileName As String
    Public Shared returnCode As Integer
    Public Shared isIDE As Boolean
#End Region

#Region "Public constructors"

    Public Sub New(ByVal productStr As String, ByVal AnlPersOptStr As String, _
        ByVal CompPersOptStr As String, ByVal MsgPersOptStr As String, _
        ByVal usrAnlPersStr As Boolean, _
        ByVal destPathStr As String, ByVal repOutputStr As Boolean, _
        ByVal srcFilterOptStr As String, ByRef vcprojListStr As ArrayList, _
        ByRef vcsolutionNameStr As ArrayList, ByVal tabStr As String, ByVal indentStr As String, _
        ByVal vccfgNameStr As String, ByVal vcconfListStr As ArrayList, _
        ByVal settingsFileNameStr As String, ByVal anlAddOptFileNameStr As String, _
        ByVal pretokStr As Boolean, ByVal buildStr As Boolean, ByVal buildProjectStr As Boolean, _
        ByVal onlyVSPersStr As Boolean, ByVal sysIncludeDirStr As String, ByRef qaPrjNameStr As String, _
        ByVal ideSolNameStr As String, ByRef solStr As EnvDTE.Solution, Optional ByRef logFileStr As String = "")

        returnCode = 0
        isIDE = False
        LogFile.WriteLog("New VSProjectConverter")
        '' look whether we are in IDE or not
        '' there is no way to have a project opened simultaneously in IDE 
        '' and as a command line tool
        If Not VsUtills.dteAddin Is Nothing Then                          ' =>  we are in IDE
            ' In the IDE the solution passed in solStr is ignored and the add-in's open solution
            ' is used.
            sln = VsUtills.dteAddin.Solution
            isIDE = True
        Else                                                              ' =>  we are in command line
            sln = solStr
        End If
        logFileName = logFileStr

        '' product variable
        product = productStr

        '' AnlPers variable
        AnlPersOpt = AnlPersOptStr

        '' CompPers variable
        CompPersOpt = CompPersOptStr

        '' MsgPers variable
        MsgPersOpt = MsgPersOptStr

        '' usrAnlPers variable
        usrAnlPers = usrAnlPersStr

        '' destPath variable
        destPath = destPathStr

        '' repOutput variable
        repOutput = repOutputStr

        '' srcFilterOpt variable
        srcFilterOpt = srcFilterOptStr

        '' vcprojList variable
        vcprojList = vcprojListStr

        '' vcsolutionName variable
        vcsolutionName = vcsolutionNameStr

        '' tab variable
        tab = tabStr

        '' indent variable
        indent = indentStr

        '' vccfgName variable
        vccfgName = vccfgNameStr

        '' vcconfList variable
        vcconfList = vcconfListStr

        '' settingsFileName variable
        settingsFileName = settingsFileNameStr

        '' anlAddOptFileName
        anlAddOptFileName = anlAddOptFileNameStr

        '' pretok variable
        pretok = pretokStr

        '' build variable
        build = buildStr

        '' buildProject variable
        buildProject = buildProjectStr

        '' when -build is enabled consider to build the project
        build = build Or buildProject

        '' onlyVSPers
        onlyVSPers = onlyVSPersStr

        '' sysIncludeDirStr variable
        sysIncludeDir = sysIncludeDirStr

        '' ide solution name variable
        ideSolName = ideSolNameStr

        '' qaPrjNameStr
        ' GetQAProjectName derives the name when none is given, and reads vcsolutionName, vcprojList,
        ' argvcprojList, destPath, product, onlyVSPers and ideSolName, so it must stay below the
        ' assignments of those fields. It may also create the project folder on disk.
        qaProjectName = GetQAProjectName(qaPrjNameStr)
    End Sub

#End Region

#Region "Public methods"

    '' Set argvcprojList variable
    Public Sub SetArgVCProjList(ByRef arrgs As ArrayList)
        ' Only the reference is stored; CreateQAProject later clears this same list.
        argvcprojList = arrgs
    End Sub

    '' Set logFile variable
    Public Sub SetLogFileName(ByRef logFileStr As String)
        logFileName = logFileStr
    End Sub

    '' Get the QA project name
    Public Function getQAName() As String
        Return qaProjectName
    End Function

    '' Create QA structure project
    Public Function CreateQAProject() As Integer
        ' Return codes: 0 success, 1 COM or other exception, 2 a single project with no matching
        ' configuration, 3 a project could not be loaded, 4 the project file could not be created,
        ' 5 a path too long, 6 an analyser personality came back empty. Codes 3 and 6, and 1 or 5
        ' for an exception while listing, arrive through the ByRef retCode of ListQAPrjStructure,
        ' and a later project can overwrite an earlier code.
        Dim ret As Integer = 0
        Try
            ''looking for the qa project file
            Dim qaPrjName As String = qaProjectName
            Dim noProj As Boolean = False
            Dim nocfg As Boolean = False

            '' create new qa Project
            Try
                '' try and create the project folder
                Dim prjDir As String
                prjDir = System.IO.Path.GetDirectoryName(qaPrjName)
                If Not System.IO.Directory.Exists(prjDir) Then
                    System.IO.Directory.CreateDirectory(prjDir)
                End If

                '' try and create the project file
                swPrjFile = New System.IO.StreamWriter(qaPrjName, False, System.Text.Encoding.Default)
                ' Each line reaches the file as soon as it is written, so lines produced before an
                ' exception are kept.
                swPrjFile.AutoFlush = True
            Catch IoExcep As Exception
                LogFile.WriteLog(IoExcep.ToString)
                WriteToConsole(IoExcep.ToString)
                Return 4
            End Try

            ''Info from procject file
            prjName = System.IO.Path.GetFileNameWithoutExtension(qaPrjName)
            LogFile.WriteLog("Start creating QA project file: " + prjName)

            '' set project options
            SetProjectOptions("", "")
            ' For destPath "C:\Work\" and prjName "App_QAC" this gives "C:\Work\App_QAC\output\".
            output = destPath & prjName & "\output\"
            ' This is saved so WriteProjectFolder and ListQAPrjStructure can reset output to this
            ' root after appending project and folder names.
            My.Settings.Output = output
            CreateOutputDir(output)

            ' The version tag has to be the first line of the project file.
            swPrjFile.WriteLine("VersionTag45")

            If pretok Then
                '' create settings.via file to store complete options
                Dim via As String = System.IO.Path.GetFullPath(VsUtills.EvaluatePath(output, False))
                ' The file is rewritten, so a settings.via left by an earlier run keeps none of
                ' its old lines.
                settingsFile = New System.IO.StreamWriter(via & "settings.via", False, System.Text.Encoding.Default)
                swPrjFile.WriteLine("ProjectConfigFile=" & output & "settings.via")
                LogFile.WriteLog("ProjectConfigFile=" & output & "settings.via")
            Else
                If Not String.IsNullOrEmpty(settingsFileName) Then
                    '' look into settings file to extend macros
                    settingsFileName = System.IO.Path.GetFullPath(VsUtills.EvaluatePath(settingsFileName, False))

                    '' extend macros in addopt file
                    Dim addoptExt As String
                    addoptExt = System.IO.Path.GetDirectoryName(qaPrjName)
                    ' For qaPrjName "C:\Work\App_QAC\App_QAC.prj" this is
                    ' "C:\Work\App_QAC\App_QAC_ProjSettings.via".
                    addoptExt = addoptExt & "\" & prjName & "_ProjSettings.via"
                    Dim addopt As New ArrayList
                    VCProjectProperties.ExtendAddOpt(settingsFileName, addopt, addoptExt)
                    ' From here on settingsFileName names the macro-expanded copy.
                    settingsFileName = addoptExt

                    settingsFile = New System.IO.StreamWriter(settingsFileName, True, System.Text.Encoding.Default)
                    swPrjFile.WriteLine("ProjectConfigFile=" & settingsFileName)
                    LogFile.WriteLog("ProjectConfigFile=" & settingsFileName)
                End If
            End If

            '' list Qa Project Root
            ListProjectRoot(prjName, destPath)

            '' write QA project structure
            ListQAPrjStructure(nocfg, noProj, ret)

            ' In pretok mode the generated settings.via pulls in the user options through a -via
            ' line placed after the -pph lines added during listing.
            If (pretok And Not String.IsNullOrEmpty(settingsFileName)) Then
                '' write in settings file include options from settings file
                settingsFile.WriteLine("-via " & settingsFileName)
            End If
            ' settingsFile stays Nothing when pretok is off and no settings file was given.
            If Not settingsFile Is Nothing Then
                settingsFile.Close()
            End If

            If nocfg Then
                WriteToConsole("One project, no configuration.")
                swPrjFile.Close()
                Return 2
            End If

            ' These lists are the caller's ArrayList objects, held by reference, so clearing them
            ' here also empties them for the caller and for any later call.
            If solVCprojectList.Count > 0 Then solVCprojectList.Clear()
            If argvcprojList.Count > 0 Then argvcprojList.Clear()
            If vcprojList.Count > 0 Then vcprojList.Clear()
            If vcsolutionName.Count > 0 Then vcsolutionName.Clear()
            If vcconfList.Count > 0 Then vcconfList.Clear()

            LogFile.WriteLog("Project created <CreateQAProject>: " + qaPrjName)
        Catch e As System.Runtime.InteropServices.COMException
            LogFile.WriteLog(e.ToString)
            ret = 1
        Catch e As System.IO.PathTooLongException
            LogFile.WriteLog(e.ToString)
            ret = 5
        Catch e As Exception
            LogFile.WriteLog(e.ToString)
            ret = 1
        End Try
        ' The project file is also closed after any caught exception.
        swPrjFile.Close()

        '' return code : QA_EXIT_SUCCESS 
        Return ret
    End Function

    '' create the output directory if it does not exist
    Private Shared Sub CreateOutputDir(ByVal path As String)
        ' Exceptions are logged and rethrown; a PathTooLongException that reaches CreateQAProject
        ' becomes return code 5.
        Try
            LogFile.WriteLog(path)
            'If output directory does not exist: create it
            If Not System.IO.Directory.Exists(path) Then
                System.IO.Directory.CreateDirectory(path)
            End If
        Catch PTLException As System.IO.PathTooLongException
            LogFile.WriteLog("Create dir: " + PTLException.ToString)
            '' PathTooLongException
            Throw PTLException
        Catch e As Exception
            LogFile.WriteLog("Create dir: " + e.ToString)
            Throw e
        End Try
        LogFile.WriteLog("Output dir created: " + path)
    End Sub

    '' create default analyser personality
    Private Shared Function GetAnalyserPers() As String
        CreatePersonalityFolder()
        Dim analyserPers As String = ""
        Try
            ' Without -pers an empty Default.p_a in the product's user application folder is used,
            ' created if missing. With -pers the option is only made absolute, not checked for
            ' existence. Any exception is logged and an empty string is returned.
            If String.IsNullOrEmpty(AnlPersOpt) Then                        ' => -pers not specified
                analyserPers = VSObvitorEnv.GetUserAppFolder & "\" & product & "\Default.p_a"
                If Not System.IO.File.Exists(analyserPers) Then
                    Dim swAnlyserPers As New System.IO.StreamWriter(analyserPers, False, System.Text.Encoding.Default)
                    swAnlyserPers.Close()
                End If
            Else                                                            ' => -pers specified
                analyserPers = System.IO.Path.GetFullPath(AnlPersOpt)
            End If
        Catch e As Exception
            LogFile.WriteLog(e.ToString)
        End Try
        LogFile.WriteLog("Default Analyser Personality created: " + analyserPers)
        Return analyserPers                                   ' => full name for the analyser personality for the project
    End Function

    '' create default message personality
    Private Shared Function GetMessagePers(Optional ByVal projName As String = "") As String
        CreatePersonalityFolder()

        Dim messagePers As String = ""
        '' look in settings file to find message personality
        Try
            ' The order is the -spers option, then TBMessage.Text from the project settings file,
            ' then an empty Default.p_s created when missing.
            If String.IsNullOrEmpty(MsgPersOpt) Then                    ' => -spers not specified 
                '' look in the project settings file
                If Not String.IsNullOrEmpty(projName) Then
                    ' The settings file name is the project path plus "." plus the product plus
                    ' "settings", e.g. "C:\Src\App.vcproj.QACsettings" for product "QAC".
                    Dim settingsFile As String = projName & "." & product & "settings"
                    If System.IO.File.Exists(settingsFile) Then
                        messagePers = GetOptionSettingsFile(settingsFile, "TBMessage.Text")
                    End If
                End If
                If String.IsNullOrEmpty(messagePers) Then
                    '' create default msgPers
                    messagePers = VSObvitorEnv.GetUserAppFolder & "\" & product & "\Default.p_s"
                    If Not System.IO.File.Exists(messagePers) Then
                        Dim swMsgPers As New System.IO.StreamWriter(messagePers, False, System.Text.Encoding.Default)
                        swMsgPers.Close()
                    End If
                End If

            Else                                                      ' => -spers specified
                messagePers = System.IO.Path.GetFullPath(MsgPersOpt)
            End If
        Catch e As Exception
            LogFile.WriteLog(e.ToString)
        End Try

        LogFile.WriteLog("Message personality: " + messagePers)
        Return messagePers                  ' => full name for the message personality for the project
    End Function

    '' create default compiler personality
    Private Shared Function GetCompilerPers(Optional ByVal projName As String = "", _
    Optional ByVal cfgPlatform As String = "") As String
        CreatePersonalityFolder()
        Dim compilerPers As String = ""
        '' look in settings file to find compiler personality

        Try
            ' The order is the -cpers option, then TBCompiler.Text from the project settings file,
            ' then VsUtills.GetCompilerPersonality (reached only when the settings file exists),
            ' then an empty Default.p_c created when missing.
            If String.IsNullOrEmpty(CompPersOpt) Then                         ' => -cpers not specified 
                '' look in the project settings file
                If Not String.IsNullOrEmpty(projName) Then
                    Dim settingsFile As String = projName & "." & product & "settings"
                    If System.IO.File.Exists(settingsFile) Then
                        compilerPers = GetOptionSettingsFile(settingsFile, "TBCompiler.Text")
                        '' if compiler personality is not specified in settings file look into vcprojfile
                        If String.IsNullOrEmpty(compilerPers) Then
                            compilerPers = VsUtills.GetCompilerPersonality(product, projName, settingsFile, False, False, cfgPlatform)
                        End If
                    End If
                End If
                ''create default compPers
                If String.IsNullOrEmpty(compilerPers) Then
                    compilerPers = VSObvitorEnv.GetUserAppFolder & "\" & product & "\Default.p_c"
                    If Not System.IO.File.Exists(compilerPers) Then
                        Dim swCompPers As New System.IO.StreamWriter(compilerPers, False, System.Text.Encoding.Default)
                        swCompPers.Close()
                    End If
                End If
            Else                                                              ' => -cpers specified
                compilerPers = System.IO.Path.GetFullPath(CompPersOpt)
            End If
        Catch e As Exception
            LogFile.WriteLog(e.ToString)
        End Try
        LogFile.WriteLog("Compiler Personality: " + compilerPers)
        Return compilerPers                           ' => full name for the compiler personality for the project
    End Function

    '' create new personality Folder
    Public Shared Function CreatePersonalityFolder() As String
        '' set the analyser personality path
        Dim persFolder As String
        ''Info from procject file
        Dim prjName As String = System.IO.Path.GetFileNameWithoutExtension(qaProjectName)
        ' For destPath "C:\Work\" and qaProjectName "C:\Work\App_QAC\App_QAC.prj" this is
        ' "C:\Work\App_QAC\personalities\". The path is returned even when creating the folder
        ' failed.
        persFolder = destPath & prjName & "\personalities\"
        Try
            If Not System.IO.Directory.Exists(persFolder) Then
                System.IO.Directory.CreateDirectory(persFolder)
                LogFile.WriteLog("Personality Folder created: " + persFolder)
            End If
        Catch e As Exception
            LogFile.WriteLog(e.ToString)
            WriteToConsole("Cannot create personalities directory for project " & e.ToString)
        End Try
        Return persFolder
    End Function

    '' read OptionSettings File
    Private Shared Function GetOptionSettingsFile(ByVal settingsFile As String, ByVal keyName As String) As String
        Dim optionValue As String = ""
        '' settings file is an xml file, use MySettings object to extract parameters
        Dim settingsDoc As New MySettings
        ' The settings file is XML, and the stored value may hold macros that EvaluatePath
        ' expands.
        settingsDoc.DocumentName = settingsFile
        optionValue = settingsDoc.MyGet(keyName, False)

        optionValue = VsUtills.EvaluatePath(optionValue, False)

        Return optionValue
    End Function

    '' set default personalities file, default source Filter, default file output path.
    Private Shared Sub SetProjectOptions(Optional ByVal projName As String = "", Optional ByVal cfgPlatform As String = "")

        '' set default output path
        SetDestPath(projName, False)
        '' set default src filter
        SetSrcFilter(projName)
        '' set default personality
        Dim anlPersFile As String = System.IO.Path.GetFullPath(GetAnalyserPers())
        ' SetDestPath and SetSrcFilter run first because CreatePersonalityFolder, called by each
        ' personality getter, builds its path from destPath.
        Dim compPersFile As String = System.IO.Path.GetFullPath(GetCompilerPers(projName, cfgPlatform))
        Dim msgPersFile As String = System.IO.Path.GetFullPath(GetMessagePers(projName))

        ' These shared fields are replaced on every call, so each configuration in
        ' WriteProjectFolder writes the personalities resolved for its own project.
        AnlPers = anlPersFile
        CompPers = compPersFile
        MsgPers = msgPersFile
        LogFile.WriteLog("Default personalities are created.")
    End Sub

    '' set the default source filter file
    Private Shared Sub SetSrcFilter(Optional ByVal projName As String = "")
        '' create default source Filter
        Dim res As String = ""
        Dim src As String = ""
        '' look in settings file to find source filter
        If String.IsNullOrEmpty(srcFilterOpt) Then                                        ' => -src not specified 
            Dim defaulsrcFilter As String = ""
            ' Only the exact product string "QAC" selects the C filter resource; any other product
            ' gets the C++ one.
            If product = "QAC" Then
                defaulsrcFilter = My.Resources.qacsrc
            Else
                defaulsrcFilter = My.Resources.qacppsrc
            End If
            '' look in the project settings file
            If Not String.IsNullOrEmpty(projName) Then
                Dim settingsFile As String = projName & "." & product & "settings"
                If System.IO.File.Exists(settingsFile) Then
                    res = VSObvitorEnv.GetSrcFilter(product, projName, False, settingsFile)
                End If
            End If
            ' The -src option overrides both the settings file and the default. The filter is a
            ' semicolon-separated list of extensions, compared case-insensitively in
            ' AddFileToProject and CheckFolderFilter.
            If Not String.IsNullOrEmpty(res) Then
                src = res
            Else
                src = defaulsrcFilter
            End If
        Else                                                                              ' => -src specified
            src = srcFilterOpt
        End If
        srcFilter = src
        LogFile.WriteLog("Source Filter: " + srcFilter)
    End Sub

    '' sets the destination path for each file 
    Public Shared Sub SetDestPath(Optional ByVal projName As String = "", Optional ByVal isSol As Boolean = False, Optional ByRef resPath As String = "", _
                                  Optional ByVal prodVar As String = "", Optional ByVal qaPrjRes As String = "")

        ' With no product yet, prodVar supplies it. If that is empty too, destPath becomes
        ' projName's folder, which skips the lookup below.
        If String.IsNullOrEmpty(product) Then
            If Not String.IsNullOrEmpty(prodVar) Then
                product = prodVar
            Else
                destPath = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(projName))
            End If
        End If
        ' destPath is derived only while it is empty. Once set, later calls for other projects
        ' keep it and only expand macros and make it absolute. Lookup order: TBOutputPath.Text in
        ' the project settings file, the folder of qaPrjRes, the project's folder, the solution
        ' folder, and finally a recursive call with the first entry of vcprojList.
        If String.IsNullOrEmpty(destPath) Then
            ''look for settings file if desPath is specified.
            If Not String.IsNullOrEmpty(projName) And Not isSol Then
                Dim settingsFile As String = projName & "." & product & "settings"
                If System.IO.File.Exists(settingsFile) Then
                    destPath = GetOptionSettingsFile(settingsFile, "TBOutputPath.Text")
                End If
                If String.IsNullOrEmpty(destPath) Then
                    If Not String.IsNullOrEmpty(qaPrjRes) Then
                        destPath = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(qaPrjRes))
                    Else
                        destPath = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(projName))
                    End If
                End If
            End If
            If String.IsNullOrEmpty(destPath) Then
                '' in case -sln option is invoked.
                If Not sln Is Nothing Or isSol Then
                    ' With isSol set but no solution object, projName itself is taken as the
                    ' folder.
                    If sln Is Nothing Then   ''	In case of hiden IDE
                        destPath = projName
                    Else
                        destPath = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(sln.FullName))
                    End If
                Else                                                '' in case -vcp option is invoked.
                    ' Reached only without projName: the recursive call fills destPath from the first
                    ' listed project and adds the trailing backslash, so the steps below find it set.
                    SetDestPath(System.IO.Path.GetFullPath(vcprojList(0).ToString))
                End If
            End If
        Else
            destPath = VsUtills.EvaluatePath(destPath, False)
            destPath = System.IO.Path.GetFullPath(destPath)
        End If

        ' Every path built from destPath appends names directly, so it must end with a backslash.
        If Not destPath.EndsWith("\") Then
            destPath = destPath & "\"
        End If

        ' Nothing is created on disk when only personalities are wanted.
        If Not System.IO.Directory.Exists(VsUtills.EvaluatePath(destPath, False)) And Not onlyVSPers Then
            System.IO.Directory.CreateDirectory(destPath)
        End If
        resPath = destPath
        LogFile.WriteLog("Destination Path created: " + destPath)
    End Sub

    Public Shared Function GetQAProjectName(Optional ByVal qaprjName As String = "") As String
        '' look for the qa project name into the corresponding settingsFile.
        Dim outprjName As String = Nothing
        Dim qaCurrentprj As String = Nothing

        Try
            ' Naming with product "QAC": several projects and no IDE solution give
            ' "VCProjects_QAC". With IDE solution "App.sln" and every command-line project found
            ' in vcprojList, the name is "App_Projects_QAC"; an empty argvcprojList also counts as
            ' all included. One project "Core.vcxproj" gives "Core_QAC". A ".sln" entry "App.sln"
            ' gives "App_Projects_QAC". A solution-folder entry uses the text before its first
            ' "{".
            If String.IsNullOrEmpty(qaprjName) Then
                If vcsolutionName Is Nothing OrElse vcsolutionName.Count = 0 Then
                    If vcprojList.Count > 1 Then
                        If String.IsNullOrEmpty(ideSolName) Then
                            outprjName = "VCProjects_" & product
                        Else
                            Dim allincl As Boolean = True
                            For iter As Integer = 0 To argvcprojList.Count - 1
                                If vcprojList.IndexOf(argvcprojList(iter)) < 0 Then
                                    allincl = False
                                End If
                            Next
                            If allincl Then
                                outprjName = System.IO.Path.GetFileNameWithoutExtension(ideSolName) & "_Projects_" & product
                            Else
                                outprjName = "VCProjects_" & product
                            End If
                        End If
                    Else
                        outprjName = System.IO.Path.GetFileNameWithoutExtension(vcprojList(0).ToString()) & "_" & product
                    End If
                Else
                    If vcsolutionName.Count > 1 And Not String.IsNullOrEmpty(ideSolName) Then
                        outprjName = System.IO.Path.GetFileNameWithoutExtension(ideSolName) & "_Projects_" & product
                    Else
                        Dim sub_sol As String = ""
                        If vcsolutionName(0).ToString.EndsWith(".sln", StringComparison.OrdinalIgnoreCase) Then
                            '' -sln option is given but no project is in the solution configuration 	
                            outprjName = System.IO.Path.GetFileNameWithoutExtension(vcsolutionName(0).ToString()) & "_Projects_" & product
                        Else
                            ''  -sfp option is given
                            sub_sol = vcsolutionName(0).ToString.Substring(0, vcsolutionName(0).ToString.IndexOf("{"))
                            outprjName = System.IO.Path.GetFileNameWithoutExtension(sub_sol) & "_" & product
                        End If
                    End If
                End If

                ' The result is destPath\name\name.prj, e.g. "C:\Work\App_QAC\App_QAC.prj" for
                ' destPath "C:\Work\" and name "App_QAC".
                qaCurrentprj = destPath & outprjName
                ''Create the folder if it does not exist :
                If Not System.IO.Directory.Exists(qaCurrentprj) And Not onlyVSPers Then
                    System.IO.Directory.CreateDirectory(qaCurrentprj)
                End If

                qaCurrentprj = qaCurrentprj & "\" & outprjName & ".prj"
                Return qaCurrentprj
            End If

            ' For an explicit name, the name is trimmed and ".prj" is added only when there is no
            ' extension. A bare file name is put under destPath, so "MyQa" becomes
            ' "C:\Work\MyQa.prj". A name with a relative folder is left relative.
            qaprjName = qaprjName.Trim
            Dim prjDir, prjExt As String
            '' try and create the project folder
            prjDir = System.IO.Path.GetDirectoryName(qaprjName)
            prjExt = System.IO.Path.GetExtension(qaprjName)
            If String.IsNullOrEmpty(prjExt) Then
                qaprjName += ".prj"
            End If
            If Not String.IsNullOrEmpty(prjDir) Then
                If Not System.IO.Directory.Exists(prjDir) Then
                    If Not onlyVSPers Then
                        System.IO.Directory.CreateDirectory(prjDir)
                    End If
                End If
            Else
                qaprjName = destPath + qaprjName
            End If
            qaCurrentprj = qaprjName
        Catch e As Exception
            ' On an exception the value assigned so far, initially Nothing, is returned.
            LogFile.WriteLog(e.ToString)
        End Try
        Return qaCurrentprj
    End Function

    '' Function list each element of a Project Root on the qa project.
    Private Shared Sub ListProjectRoot(ByVal name As String, ByVal pathStr As String)
        ' The root block carries no file lines, and its SourcePath is the expanded, absolute
        ' destPath.
        Try
            '' start new project marker 
            swPrjFile.WriteLine("StartProjectMarker")
            '' write project name
            swPrjFile.WriteLine("FolderName=" & name)
            '' write project location
            swPrjFile.WriteLine("SourcePath=" & System.IO.Path.GetFullPath(VsUtills.EvaluatePath(pathStr, False)))
            '' write project output
            swPrjFile.WriteLine("OutputPath=" & output)
            '' write project msg personality
            swPrjFile.WriteLine("SubsPers=" & MsgPers)
            '' write project analyser personality
            swPrjFile.WriteLine("AnalPers=" & AnlPers)
            '' write project compiler personality
            swPrjFile.WriteLine("CompPers=" & CompPers)
            ''write end container marker
            swPrjFile.WriteLine("EndContainedFilesMarker")
            LogFile.WriteLog("ListProjectRoot: FolderName = " & name & _
                    vbCrLf & "AP = " & AnlPers & vbCrLf & "SP = " & _
                    System.IO.Path.GetDirectoryName(pathStr) & vbCrLf & "OP = " & output)
        Catch e As Exception
            LogFile.WriteLog(e.ToString)
        End Try
    End Sub

    '' Function write the structure of each vc project in solution folder.
    Public Shared Sub WriteProjectFolder(ByRef nocfg As Boolean, ByRef noProj As Boolean, ByRef retCode As Integer, Optional ByVal projectList As ArrayList = Nothing, Optional ByVal subSolFld As Boolean = False, Optional ByVal outSolFld As String = "")
        Dim createPers As String = ""
        Dim myColCfg As System.Collections.ArrayList = Nothing

        ' An empty or missing projectList falls back to vcprojList.
        Dim RealProjectList As ArrayList = Nothing
        If Not projectList Is Nothing AndAlso projectList.Count > 0 Then
            RealProjectList = projectList
        Else
            RealProjectList = vcprojList
        End If
        For i As Integer = 0 To RealProjectList.Count - 1
            ' output is reset for each project, to the solution-folder output when one is given,
            ' else to the root saved in My.Settings.Output.
            If subSolFld Then
                If Not String.IsNullOrEmpty(outSolFld) Then
                    output = outSolFld
                Else
                    output = My.Settings.Output
                End If
            Else
                output = My.Settings.Output
            End If
            Dim prj As VCProject = Nothing
            '' get the vc project project engine.
            prj = GetVCProject(RealProjectList(i).ToString())

            If Not prj Is Nothing Then
                vcprojFileName = prj.ProjectFile
                prjFilesCol = prj.Files
                Dim myColItem As IVCCollection = prj.Items
                LogFile.WriteLog("VC Project = " & prj.Name.ToString & " Items " & myColItem.Count.ToString)
                ' Relative paths resolved later in this iteration, such as by Path.GetFullPath in
                ' SetProjectOptions, are taken against the project folder.
                System.IO.Directory.SetCurrentDirectory(prj.ProjectDirectory)
                Dim settingsFile As String = RealProjectList(i).ToString() & "." & product & "settings"
                ' repOutput is shared: once one project's settings file turns it on, it stays on
                ' for the rest of the list.
                If Not repOutput Then
                    repOutput = VsUtills.GetCBRepOutput(product, settingsFile)
                End If
                Dim prjName As String = prj.Name
                '' List project root if there are more than one project root.
                If RealProjectList.Count > 1 Or subSolFld Then
                    swPrjFile.WriteLine("StartProjectMarker")
                    swPrjFile.WriteLine("FolderName=" & prjName)
                    swPrjFile.WriteLine("SourcePath=" & prj.ProjectDirectory)
                    ' e.g. output "C:\Work\App_QAC\output\Libs\" with project "Core" becomes
                    ' "C:\Work\App_QAC\output\Libs\Core\".
                    If subSolFld And (Not String.IsNullOrEmpty(outSolFld) Or argvcprojList.Count > 0) Then
                        output = output + prjName + "\"
                    End If
                    swPrjFile.WriteLine("OutputPath=" & output)
                    swPrjFile.WriteLine("SubsPers=" & MsgPers)
                    swPrjFile.WriteLine("AnalPers=" & AnlPers)
                    swPrjFile.WriteLine("CompPers=" & CompPers)
                    swPrjFile.WriteLine("EndContainedFilesMarker")
                    swPrjFile.WriteLine("StartSubProjectMarker")
                    'If output directory does not exist: create it
                    CreateOutputDir(output)
                End If
                myColCfg = GetProjectConfiguration(prj)

                'Loop for all configurations in the project
                If myColCfg.Count = 0 Then
                    WriteToConsole("For project " & prj.Name & " cannot find specified configuration.")
                    'Nothing for this configuration
                    LogFile.WriteLog("For project " & prj.Name & " cannot find specified configuration.")
                    ' nocfg marks only a lone project; with several projects a missing
                    ' configuration just leaves that project empty.
                    If RealProjectList.Count = 1 Then
                        nocfg = True
                    End If
                End If
                LogFile.WriteLog("Configurations = " & myColCfg.Count)
                ' This is kept so each configuration's folder is appended to the project's base
                ' path, not to the previous configuration's folder.
                Dim outPath As String = output
                For index As Integer = 0 To myColCfg.Count - 1
                    ''Applying configuration
                    cfg = myColCfg(index)
                    LogFile.WriteLog("Cfg to analyse = " & index & " " & cfg.Name)
                    '' projName is used to fetch the srcfilter from the project settings file
                    cfgName = cfg.ConfigurationName
                    ' SetProjectOptions is called per configuration with the project file and the
                    ' "Config|Platform" name, so this project's settings-file personalities and
                    ' source filter apply.
                    SetProjectOptions(prj.ProjectFile, cfg.Name)
                    Dim vcprojProp As VCProjectProperties
                    vcprojProp = New VCProjectProperties(prj.Platforms, cfg, prj.ProjectDirectory, prj.Name, _
                     sysIncludeDir, tab, pretok, usrAnlPers, indent, anlAddOptFileName, destPath, qaProjectName, product)
                    platformName = vcprojProp.platformVCName

                    If Not pretok Then
                        ' With outPath "C:\Work\App_QAC\output\", project "Core", platform "Win32"
                        ' and configuration "Debug", several projects give
                        ' "C:\Work\App_QAC\output\Core\Win32Debug\" and one project gives
                        ' "C:\Work\App_QAC\output\Win32Debug\".
                        If RealProjectList.Count > 1 Then
                            If subSolFld Then
                                output = outPath + "\" & platformName & cfgName & "\"
                            Else
                                output = outPath + prjName + "\" & platformName & cfgName & "\"
                            End If
                        Else
                            output = outPath & platformName & cfgName & "\"
                        End If
                    Else
                        ' In pretok mode ListItems builds the phase folders under this base.
                        outPretok = outPath
                    End If
                    LogFile.WriteLog("VC Project = " & prj.Name & vbCrLf & vbTab & "Configuration : " & cfg.Name)
                    '' create analyser personality
                    If pretok Then
                        '' create analyser pers for the creation phase
                        createPers = vcprojProp.CreateVSAnalyserPers(prj, True, Nothing, pchOption.pchCreateUsingSpecific)
                    Else
                        '' create analyser pers and return the output path includes in options
                        createPers = vcprojProp.CreateVSAnalyserPers(prj, True, Nothing, pchOption.pchNone)
                    End If
                    If Not usrAnlPers Then
                        AnlPers = createPers
                    End If
                    LogFile.WriteLog("Create Analyser Pers: " & AnlPers)
                    ' Pretok makes three passes over the same project. The first lists files that
                    ' create the precompiled header, copied under "0_create_". The second lists
                    ' files that use it, under "1_use_". The third lists files with neither. Each
                    ' pass regenerates the analyser personality for its phase first, and AnlPers
                    ' is replaced only when the user did not supply one.
                    If pretok Then
                        LogFile.WriteLog("Pretok mode")
                        '' Creating .pph (non-prepassed) files.
                        ListItems(prj, pchOption.pchCreateUsingSpecific, prj.ProjectDirectory, False)

                        '' creating comands file
                        createPers = vcprojProp.CreateVSAnalyserPers(prj, True, Nothing, pchOption.pchUseUsingSpecific)

                        ''Creating .cpph (compiler-prepassed) files.
                        createPers = vcprojProp.CreateVSAnalyserPers(prj, True, Nothing, pchOption.pchNone)
                        If Not usrAnlPers Then
                            AnlPers = createPers
                        End If
                        ListItems(prj, pchOption.pchUseUsingSpecific, prj.ProjectDirectory)

                        ''Analyzing .pph (non-prepassed) files.
                        createPers = vcprojProp.CreateVSAnalyserPers(prj, True, Nothing, pchOption.pchNone)
                        If Not usrAnlPers Then
                            AnlPers = createPers
                        End If
                        ListItems(prj, pchOption.pchNone, prj.ProjectDirectory, True)


                        ''create the cpph and via files 
                        '' set the analyser personality path
                        pretok = True
                        vcprojProp.CreateVSAnalyserPers(prj, False, Nothing, pchOption.pchCreateUsingSpecific)
                        vcprojProp.CreateVSAnalyserPers(prj, False, Nothing, pchOption.pchUseUsingSpecific)
                        vcprojProp.CreateVSAnalyserPers(prj, False, Nothing, pchOption.pchNone)

                    Else
                        LogFile.WriteLog("Creating analyser personality")
                        ListItems(prj, pchOption.pchNone, prj.ProjectDirectory)
                        createPers = vcprojProp.CreateVSAnalyserPers(prj, False, Nothing, pchOption.pchNone)
                    End If
                    '' correct return code for Create QA Project
                    If String.IsNullOrEmpty(createPers) And Not usrAnlPers Then
                        retCode = 6
                        LogFile.WriteLog("Error generating analyser personality for project : " & prjName)
                    End If
                Next
                '' end project marker
                If RealProjectList.Count > 1 Or subSolFld Then
                    swPrjFile.WriteLine("EndSubProjectMarker")
                End If
                '' for a solution folder
                If subSolFld Then
                    output = outSolFld
                End If
            Else
                LogFile.WriteLog("Cannot load the project specified: " & RealProjectList(i).ToString())
                WriteToConsole("Cannot load the project specified: " & RealProjectList(i).ToString())
                ' The loop goes on with the next project, and noProj and code 3 stay set.
                noProj = True
                retCode = 3
            End If
        Next
    End Sub

    '' Function to get specific project configurations
    Public Shared Function GetProjectConfiguration(ByRef prj As VCProject) As ArrayList
        Dim res As New ArrayList
        Try
            Dim myColCfg As IVCCollection = prj.Configurations
            Dim iter As Integer = 0
            LogFile.WriteLog("Configurations for project: " & prj.ProjectFile)
            For Each cfg As VCConfiguration In myColCfg
                LogFile.WriteLog("Cfg to add = " & iter & " " & cfg.Name)
                iter = iter + 1
                '' if -config option is set include configurations corresponding to -config option
                Dim cfgExpr As String = ""
                Dim addConfig As Boolean = False
                Dim cfgName As String = cfg.Name.ToString
                ' -config matches a case-insensitive prefix of the full name, e.g. "rel" selects
                ' "Release|Win32" and "Release|x64".
                If String.IsNullOrEmpty(vccfgName) Then
                    cfgExpr = cfgName
                    addConfig = True
                Else
                    If cfgName.ToLowerInvariant.StartsWith(vccfgName.ToLowerInvariant) And Not String.IsNullOrEmpty(cfgName) Then
                        cfgExpr = cfgName
                        addConfig = True
                    End If
                End If

                '' include configuration depending on -cfgs option
                If (Not vcconfList Is Nothing) AndAlso (vcconfList.Count > 0) Then
                    addConfig = False
                    For index As Integer = 0 To vcconfList.Count - 1
                        If cfgExpr.StartsWith(vcconfList(index).ToString()) Then
                            addConfig = True
                        End If
                    Next
                End If

                If addConfig Then
                    res.Add(cfg)
                End If
            Next
        Catch e As Exception
            ' Any exception gives an empty list, which callers treat as no matching configuration.
            LogFile.WriteLog("GetProjectConfiguration: " & e.ToString)
            res.Clear()
        End Try
        Return res
    End Function

    '' Function to list Project Configuration and all elements of each project folder.
    Public Shared Sub ListQAPrjStructure(ByRef nocfg As Boolean, ByRef noProj As Boolean, ByRef retCode As Integer)
        Try
            '' check if sln option is set
            Dim sln_op As Boolean = False

            ' sln_op means the first entry names something other than the open solution file, that
            ' is, a solution folder.
            If (Not sln Is Nothing AndAlso _
                 (Not String.IsNullOrEmpty(sln.FullName)) AndAlso (vcsolutionName.Count > 0) _
                 AndAlso (Not String.IsNullOrEmpty(vcsolutionName(0).ToString)) AndAlso _
                  (Not sln.FullName.Equals(vcsolutionName(0)))) Then
                sln_op = True
            End If
            If sln_op Then
                '' look for solution folder recursively
                Dim solProject As EnvDTE.Project = GetSolFldProject(vcsolutionName(0).ToString)
                Dim solPrjList As New ArrayList
                '' check if a vc project is added into the solFolder
                FindVCProjectsinPrj(solProject, solPrjList)
                '' if there it is a vc project included in the solution folder
                If solPrjList.Count > 0 Then
                    ' output is saved and restored so the folder name appended here does not reach
                    ' later writes.
                    Dim outOfficial As String = output
                    output = My.Settings.Output
                    output = output + solProject.Name & "\"
                    CreateOutputDir(output)
                    swPrjFile.WriteLine("StartSubProjectMarker")

                    ListSolFldProjects(solProject, nocfg, noProj, retCode, output)

                    swPrjFile.WriteLine("EndSubProjectMarker")
                    output = outOfficial
                    Exit Sub
                End If
            ElseIf Not vcsolutionName.Count = 0 Then
                If Not String.IsNullOrEmpty(vcsolutionName(0).ToString) Then
                    '' start new solution folder marker 
                    swPrjFile.WriteLine("StartSubProjectMarker")

                    ' For the whole solution, each top-level entry gets its own output subfolder.
                    ' The subfolder is created even for a solution folder without VC projects,
                    ' whose block is then skipped.
                    For Each prj As EnvDTE.Project In sln.Projects

                        Dim outOfficial As String = output
                        output = output + prj.Name & "\"
                        CreateOutputDir(output)
                        ''  loop into solution projects 
                        If (prj.Kind.Equals(Constants.vsProjectKindSolutionItems)) Then

                            Dim solPrjList As New ArrayList
                            '' get the list of the vc project located on a solution folder.
                            FindVCProjectsinPrj(prj, solPrjList)

                            If solPrjList.Count > 0 Then

                                swPrjFile.WriteLine("StartProjectMarker")
                                swPrjFile.WriteLine("FolderName=" & prj.Name)
                                swPrjFile.WriteLine("SourcePath=" & System.IO.Path.GetDirectoryName(sln.FullName))
                                swPrjFile.WriteLine("OutputPath=" & output)
                                swPrjFile.WriteLine("SubsPers=" & MsgPers)
                                swPrjFile.WriteLine("AnalPers=" & AnlPers)
                                swPrjFile.WriteLine("CompPers=" & CompPers)
                                swPrjFile.WriteLine("EndContainedFilesMarker")

                                ListSolFldProjects(prj, nocfg, noProj, retCode, output)

                            End If
                        Else
                            swPrjFile.WriteLine("StartProjectMarker")
                            swPrjFile.WriteLine("FolderName=" & prj.Name)
                            swPrjFile.WriteLine("SourcePath=" & System.IO.Path.GetDirectoryName(sln.FullName))
                            swPrjFile.WriteLine("OutputPath=" & output)
                            swPrjFile.WriteLine("SubsPers=" & MsgPers)
                            swPrjFile.WriteLine("AnalPers=" & AnlPers)
                            swPrjFile.WriteLine("CompPers=" & CompPers)
                            swPrjFile.WriteLine("EndContainedFilesMarker")

                            ListSolFldProjects(prj, nocfg, noProj, retCode, output)
                        End If
                        output = outOfficial
                    Next
                    '' end solution folder marker
                    swPrjFile.WriteLine("EndSubProjectMarker")
                End If
            Else
                ' With no solution entries, the command-line projects are written inside one
                ' sub-project list.
                swPrjFile.WriteLine("StartSubProjectMarker")
                WriteProjectFolder(nocfg, noProj, retCode, argvcprojList)
                swPrjFile.WriteLine("EndSubProjectMarker")
            End If
        Catch e As Exception
            ' Exceptions are logged and printed, and give retCode 5 for a path too long, else 1.
            LogFile.WriteLog("ListQAPrjStructure: " & e.ToString)
            WriteToConsole("ListQAPrjStructure: " & e.ToString)
            retCode = If(TypeOf e Is System.IO.PathTooLongException, 5, 1)
        End Try
    End Sub

    '' Function to list solution folder projects in the qa project
    Public Shared Function ListSolFldProjects(ByVal prj As EnvDTE.Project, ByRef nocfg As Boolean, ByRef noProj As Boolean, ByRef retCode As Integer, Optional ByVal outSolFld As String = "") As ArrayList
        Dim foundVcProjects As New ArrayList
        Dim solFldCount As Integer = 0
        Try
            If Not prj Is Nothing Then
                If Not prj.ProjectItems Is Nothing Then
                    For Each projItem As EnvDTE.ProjectItem In prj.ProjectItems
                        '' check only vc Projects
                        If Not projItem.SubProject Is Nothing Then
                            If VsUtills.isVCProject(projItem.SubProject) Then
                                foundVcProjects.Add(projItem.SubProject.FullName)
                            End If
                            ' solFldCount counts child solution folders. Any of them opens a
                            ' sub-project list even when there are no direct VC projects.
                            If projItem.SubProject.Kind.Equals(Constants.vsProjectKindSolutionItems) Then
                                '' increase number of child solution folders
                                solFldCount = solFldCount + 1
                            End If
                        End If
                    Next
                End If
                ''check if prj is a vc project
                If VsUtills.isVCProject(prj) Then
                    ' prj itself, when it is a VC project, is listed together with its direct
                    ' children.
                    foundVcProjects.Add(prj.FullName)
                End If
                If foundVcProjects.Count > 0 Or solFldCount > 0 Then
                    '' start a new project
                    swPrjFile.WriteLine("StartSubProjectMarker")
                    If foundVcProjects.Count > 0 Then
                        WriteProjectFolder(nocfg, noProj, retCode, foundVcProjects, True, outSolFld)
                    End If
                End If
                ''Loop into child projects for solution folders
                If Not prj.ProjectItems Is Nothing Then
                    For Each projItem As EnvDTE.ProjectItem In prj.ProjectItems
                        '' call recursively the corresponding projects
                        If (Not projItem.SubProject Is Nothing) AndAlso (projItem.SubProject.Kind.Equals(Constants.vsProjectKindSolutionItems)) Then
                            Dim vcprjList As New ArrayList
                            FindVCProjectsinPrj(projItem.SubProject, vcprjList)
                            '' write solution folder name and solution folder 
                            If vcprjList.Count > 0 Then
                                vcprjList.Clear()
                                Dim solFldPrj As EnvDTE.Project = projItem.SubProject
                                Dim outOfficial As String = output
                                output = output & solFldPrj.Name & "\"
                                swPrjFile.WriteLine("StartProjectMarker")
                                swPrjFile.WriteLine("FolderName=" & solFldPrj.Name)
                                swPrjFile.WriteLine("SourcePath=" & System.IO.Path.GetDirectoryName(sln.FullName))
                                swPrjFile.WriteLine("OutputPath=" & output)
                                swPrjFile.WriteLine("SubsPers=" & MsgPers)
                                swPrjFile.WriteLine("AnalPers=" & AnlPers)
                                swPrjFile.WriteLine("CompPers=" & CompPers)
                                swPrjFile.WriteLine("EndContainedFilesMarker")

                                ListSolFldProjects(solFldPrj, nocfg, noProj, retCode, output)
                                '' create folder 
                                CreateOutputDir(output)
                                output = outOfficial
                            End If
                        End If
                    Next
                End If

                If foundVcProjects.Count > 0 Or solFldCount > 0 Then
                    '' end a project
                    swPrjFile.WriteLine("EndSubProjectMarker")
                    foundVcProjects.Clear()
                End If
            End If
        Catch e As Exception
            LogFile.WriteLog("ListSolFldProjects: " & e.ToString)
            WriteToConsole("ListSolFldProjects: " + e.ToString)
            retCode = If(TypeOf e Is System.IO.PathTooLongException, 5, 1)
        End Try
        Return foundVcProjects
    End Function

    '' return the value ust precompiled header value for the give file related to configuration cfg
    Public Shared Function UsePrecompiledHeader(ByRef file As VCFile) As Integer
        ' Returns the compiler tool's UsePrecompiledHeader value, as a pchOption, for the file
        ' configuration named like the current cfg. Only the "Win32" platform is inspected; other
        ' platforms and any exception give 0.
        Dim ret = 0

        Try
            ret = 0
            Dim platfName As String = ""
            Dim platf As VCPlatform = Nothing
            If Not cfg Is Nothing Then
                platf = cfg.Platform
                If Not platf Is Nothing Then
                    platfName = platf.Name
                End If
            End If
            If Not file.FileConfigurations Is Nothing Then
                For Each fileConf As VCFileConfiguration In file.FileConfigurations
                    If platfName.Equals("Win32") Then
                        LogFile.WriteLog("UsePrecompiledHeader: " & file.Name)
                        Dim ClTool As VCCLCompilerTool = fileConf.Tool
                        If String.Equals(fileConf.Name, cfg.Name) Then
                            ret = ClTool.UsePrecompiledHeader
                        End If
                    End If
                Next
            End If
        Catch e As System.Runtime.InteropServices.COMException
            LogFile.WriteLog(e.ToString)
        Catch e As Exception
            LogFile.WriteLog(e.ToString)
            WriteToConsole(e.ToString)
        End Try
        Return ret
    End Function

    '' to check if the item is created or used by the create value of pchOption
    Public Shared Function IsSamePrecompilationPhase(ByRef file As VCFile, ByVal create As pchOption, ByVal prjDir As String) As Boolean
        Dim ret As Boolean = False
        Try
            '' if there is no prepassed file then create = pchNone
            ret = (create = pchOption.pchNone)
            If Not product = "QAC" Then
                If Not VsUtills.GetPrecompiledHeader(cfg, prjDir) Is Nothing Then
                    ret = (create = UsePrecompiledHeader(file))
                End If
            End If

        Catch e As Exception
            LogFile.WriteLog(e.ToString)
        End Try
        Return ret
    End Function
#End Region

#Region "Private methods"

    '' Function to list the project item files.
    Private Shared Sub ListItems(ByVal item As VCProjectItem, ByVal create As pchOption, ByVal prjDir As String, Optional ByVal noPretok As Boolean = False)


        LogFile.WriteLog("ListItems: " & item.ItemName)
        Try
            If item Is Nothing Then
                Exit Sub
            End If
            Dim Folder As String = ""
            Dim myColFilters As IVCCollection = Nothing
            Dim myColFiles As IVCCollection = Nothing

            If pretok Then
                outputPath = outPretok
            Else
                outputPath = output
            End If
            ''Case 2 : the item is project
            Select Case item.Kind
                Case "VCProject"

                    topFolder = True
                    LogFile.WriteLog("ListItems: project root")
                    '' get project name, and projectitem
                    Folder = platformName & cfgName

                    '' set default output path
                    outputPath = output

                    ' Platform "Win32" and configuration "Debug" give folder "Win32Debug", or
                    ' "0_create_Win32Debug" in the create pass, so output becomes
                    ' "...\output\0_create_Win32Debug\". outPretok keeps this path so nested
                    ' filters build under it.
                    If pretok Or noPretok Then
                        If create = pchOption.pchCreateUsingSpecific Then
                            Folder = "0_create_" & Folder
                        ElseIf create = pchOption.pchUseUsingSpecific Then
                            Folder = "1_use_" & Folder
                        End If
                        outputPath = output + Folder + "\"
                        outPretok = outputPath
                    End If

                    ' Only the create pass writes cpph.via, which holds just "-cpph", and each
                    ' create pass rewrites it.
                    If (create = pchOption.pchCreateUsingSpecific And pretok) Then
                        Dim createPers As New System.IO.StreamWriter(CreatePersonalityFolder() & "cpph.via", False, System.Text.Encoding.Default)
                        createPers.WriteLine("-cpph")
                        createPers.Close()
                    End If

                    '' list every file covered in the filter
                Case "VCFilter"
                    LogFile.WriteLog("ListItems: VCFilter: " & item.ItemName)
                    Dim folder1 As VCFilter = item
                    myColFiles = folder1.Files
                    Folder = folder1.Name.ToString

                    If pretok Then
                        If create = pchOption.pchCreateUsingSpecific Then
                            Folder = "0_create_" & Folder
                        ElseIf create = pchOption.pchUseUsingSpecific Then
                            Folder = "1_use_" & Folder
                        End If
                    End If

                    ' Each filter appends its canonical name to the path inherited from its
                    ' parent.
                    outputPath = outputPath + folder1.CanonicalName.ToString + "\"

            End Select
            LogFile.WriteLog("Prepare for check folder filter: " & item.ItemName)
            ''check folder filter: avoid listing of a folder with filter "" such as predefined macros
            If CheckFolderFilter(item, create, prjDir) Then
                myColFilters = CObj(item).Filters
                myColFiles = CObj(item).Files
                Dim myColOutFiles As New ArrayList
                LogFile.WriteLog("reach here: myColFiles = folder.Files" & myColFiles.Count)
                If Not myColFiles Is Nothing Then
                    For Each file As VCFile In myColFiles
                        Dim AddFile As String = AddFileToProject(file, outputPath, create, prjDir)
                        If (Not String.IsNullOrEmpty(AddFile)) Then
                            myColOutFiles.Add(AddFile)
                        End If
                    Next
                End If

                ''write folders in qa project
                swPrjFile.WriteLine("StartProjectMarker")
                swPrjFile.WriteLine("FolderName=" & Folder)
                swPrjFile.WriteLine("SourcePath=" & prjDir)
                swPrjFile.WriteLine("OutputPath=" & outputPath)
                swPrjFile.WriteLine("SubsPers=" & MsgPers)
                swPrjFile.WriteLine("AnalPers=" & AnlPers)
                LogFile.WriteLog("VCProject ListProjectRoot: " & AnlPers)
                swPrjFile.WriteLine("CompPers=" & CompPers)

                '' create output folder in output path directory if item name is a folder
                CreateOutputDir(outputPath)
                LogFile.WriteLog("Project Root" & vbCrLf & "Folder = " & Folder & vbCrLf & "SourcePath = " & prjDir & vbCrLf & "Output = " & outputPath)
                For i As Integer = 0 To myColOutFiles.Count - 1
                    swPrjFile.WriteLine(myColOutFiles(i))
                Next

                swPrjFile.WriteLine("EndContainedFilesMarker")
                LogFile.WriteLog("reach here: myColFiles = folder.Filters " & myColFilters.Count)
                ' Sub-filters become nested blocks only with repOutput. Without it, only the
                ' project root block is written, listing the project's files directly.
                If repOutput Then
                    If Not myColFilters Is Nothing AndAlso myColFilters.Count > 0 Then
                        swPrjFile.WriteLine("StartSubProjectMarker")
                        topFolder = False
                        For Each myFilter As VCProjectItem In myColFilters
                            ' iter only tracks recursion depth for the log.
                            iter = iter + 1
                            LogFile.WriteLog("ListItems: In (" & iter & ") " & myFilter.ItemName)
                            ' Recursive calls drop noPretok, which then defaults to False.
                            ListItems(myFilter, create, prjDir)
                            iter = iter - 1
                            LogFile.WriteLog("ListItems: Out (" & iter & ") " & myFilter.ItemName)
                        Next
                        swPrjFile.WriteLine("EndSubProjectMarker")
                    End If
                End If
            Else
                LogFile.WriteLog("No check for this item : " & item.ItemName & " " & create)
            End If

            LogFile.WriteLog("Proccessed item: " & item.ItemName)


        Catch PTLException As System.IO.PathTooLongException
            '' PathTooLongException
            Throw PTLException

        Catch e As Exception
            ' Other exceptions are logged here, while PathTooLongException is rethrown so
            ' CreateQAProject can return 5.
            LogFile.WriteLog("ListItems: " & e.ToString)
            WriteToConsole(e.ToString)
        End Try
    End Sub

    '' verify if file ust be added to the project
    Private Shared Function AddFileToProject(ByVal file As VCFile, ByVal output As String, ByVal create As pchOption, ByVal prjDir As String, Optional ByVal defaultCase As Boolean = False) As String
        Dim AddFile As String = ""

        If String.IsNullOrEmpty(srcFilter) Then
            If product = "QAC" Then
                srcFilter = My.Resources.qacsrc
            Else
                srcFilter = My.Resources.qacppsrc
            End If
        End If


        Dim myConfig As VCFileConfiguration = Nothing
        Dim myColFilesCfg As IVCCollection = file.FileConfigurations
        ' cfg is the shared configuration set by WriteProjectFolder, and the file configuration is
        ' looked up by its name.
        myConfig = myColFilesCfg.Item(cfg.Name)

        ' Files excluded from build in this configuration are never listed.
        If myConfig.ExcludedFromBuild Then
            Return AddFile
        End If

        ' defaultCase skips the phase check and lists any file that matches the filter.
        If pretok And Not defaultCase Then
            '' add all petok files with the creation value specified by "create" variable
            If Array.IndexOf(Split(srcFilter.ToLowerInvariant, ";"), file.Extension.ToLowerInvariant) >= 0 And _
                        IsSamePrecompilationPhase(file, create, prjDir) Then
                ' In the create pass the source is copied, overwriting any existing copy, into the
                ' phase folder, and settings.via gets a -pph line naming a .pph file beside it.
                ' With output "C:\W\0_create_Win32Debug\" and "stdafx.cpp", the copy is
                ' "C:\W\0_create_Win32Debug\stdafx.cpp" and the line names
                ' "C:\W\0_create_Win32Debug\stdafx.pph". settingsFile must be open, which
                ' CreateQAProject ensures when pretok is set.
                If (create = pchOption.pchCreateUsingSpecific) Then
                    If Not System.IO.Directory.Exists(output) Then
                        System.IO.Directory.CreateDirectory(output)
                    End If
                    Dim outputFile As String = output & file.Name
                    settingsFile.WriteLine("-pph """ & outputFile.Substring(0, outputFile.LastIndexOf(file.Extension)) & ".pph""")
                    System.IO.File.Copy(file.FullPath, outputFile, True)
                    AddFile = outputFile
                    LogFile.WriteLog("File: " + outputFile)
                Else
                    ' Other passes list the file at its original location.
                    AddFile = file.FullPath
                    LogFile.WriteLog("File: " + file.FullPath)
                End If
            End If
        Else
            If Array.IndexOf(Split(srcFilter.ToLowerInvariant, ";"), file.Extension.ToLowerInvariant) >= 0 Then
                AddFile = file.FullPath
                LogFile.WriteLog("File: " + file.FullPath)
            End If
        End If

        Return AddFile
    End Function

    '' check if the folder filter contains items including the source filter after taking into consideration the create value
    Private Shared Function CheckFolderFilter(ByVal folder As VCProjectItem, ByVal create As pchOption, ByVal prjDir As String) As Boolean

        Try
            Dim contains As Boolean = False

            Dim myColItem As IVCCollection = CObj(folder).Items

            ' Without repOutput every item checks the whole project's file collection, so any
            ' matching file in the project makes it qualify.
            If Not repOutput Then
                myColItem = prjFilesCol
            End If

            LogFile.WriteLog("CheckFolderFilter: (+1)" & myColItem.Count)

            '' create default source Filter
            If String.IsNullOrEmpty(srcFilter) Then
                If product = "QAC" Then
                    srcFilter = My.Resources.qacsrc
                Else
                    srcFilter = My.Resources.qacppsrc
                End If
            End If

            ' Returns True on the first file whose extension is in the filter and, in pretok mode,
            ' that belongs to the phase create; non-file items are searched recursively.
            For Each item As VCProjectItem In myColItem
                LogFile.WriteLog("CheckFolderFilter Item: " & item.ItemName)
                If item.Kind = "VCFile" Then
                    Dim currentFile As VCFile = item
                    If Not Array.IndexOf(Split(srcFilter.ToLowerInvariant, ";"), currentFile.Extension.ToLowerInvariant) >= 0 Then
                        Continue For
                    End If
                    If pretok AndAlso Not IsSamePrecompilationPhase(currentFile, create, prjDir) Then
                        Continue For
                    End If
                    contains = True
                    Return contains
                Else
                    LogFile.WriteLog("CheckFolderFilter (-1) : " & item.ItemName)
                    contains = contains Or CheckFolderFilter(item, create, prjDir)
                End If
            Next
            Return contains
        Catch e As Exception
            LogFile.WriteLog(e.ToString)
            ' An exception counts as no match, so the item is skipped.
            Return False
        End Try
    End Function

    '' Function to find vc project in a project 
    Public Shared Sub FindVCProjectsinPrj(ByRef prj As EnvDTE.Project, ByRef pvRes As ArrayList)
        ' Depth-first: full paths of VC projects are added, and only solution folders are
        ' descended into.
        If Not prj Is Nothing Then
            ''Case 1, the item is a vc project or a solution folder
            If VsUtills.isVCProject(prj) = True Then
                pvRes.Add(prj.FullName)
            Else
                ''Loop into child projects for solution folders
                If prj.Kind.Equals(Constants.vsProjectKindSolutionItems) Then
                    For Each projItem As EnvDTE.ProjectItem In prj.ProjectItems
                        ''call recursively the corresponding projects
                        FindVCProjectsinPrj(projItem.SubProject, pvRes)
                    Next
                End If

            End If
        End If
    End Sub

    '' Find the project that corresponds to a solution folder
    Public Shared Function GetSolFldProject(ByVal prjFld As String) As EnvDTE.Project
        Dim foundPrj As EnvDTE.Project = Nothing
        Try
            ' Without a solution Nothing is returned; otherwise the first match in solution order
            ' wins.
            If Not sln Is Nothing Then
                For Each prj As EnvDTE.Project In sln.Projects
                    LogFile.WriteLog("GetSolFldProject: " & prj.Name)
                    foundPrj = SearchForSolFld(prj, prjFld)
                    If Not foundPrj Is Nothing Then
                        Return foundPrj
                    End If
                Next
            End If
        Catch e As Exception
            LogFile.WriteLog("GetSolFldProject: " & e.ToString)
        End Try
        Return foundPrj
    End Function

    '' Search for a specific solution/solution folder
    Public Shared Function SearchForSolFld(ByVal prj As EnvDTE.Project, ByVal name As String) As EnvDTE.Project
        Dim foundPrj As EnvDTE.Project = Nothing
        Try
            If Not prj Is Nothing Then
                LogFile.WriteLog("SearchForSolFld: " & prj.Name)
                If prj.Kind.Equals(Constants.vsProjectKindSolutionItems) Then
                    ' A folder matches when the given entry ends with its UniqueName.
                    If name.EndsWith(prj.UniqueName) Then
                        foundPrj = prj
                        Return foundPrj
                    Else
                        For Each projItem As EnvDTE.ProjectItem In prj.ProjectItems
                            foundPrj = SearchForSolFld(projItem.SubProject, name)
                            If Not foundPrj Is Nothing Then
                                Return foundPrj
                            End If
                        Next
                    End If
                End If
            End If
        Catch e As Exception
            LogFile.WriteLog("SearchForSolFld: " & e.ToString)
        End Try
        Return foundPrj
    End Function

    '' Functions to get the list of all projects included in the solution file.
    Public Shared Function GetProjectsSolution() As Boolean
        Dim ret As Boolean = True

        Try
            Dim slnBuild As SolutionBuild = sln.SolutionBuild
            Dim slnCfg As SolutionConfiguration = Nothing
            Dim slCfgs As SolutionConfigurations = Nothing

            '' get projects included into the solution (beginning with Sol folder)
            Dim projCol As New ArrayList
            ' VCProject objects are collected from every top-level entry and from nested solution
            ' folders.
            For Each prj As EnvDTE.Project In sln.Projects
                Dim VCProjects As New ArrayList
                GetSolutionFolderVCProjects(prj, VCProjects)
                For index As Integer = 0 To VCProjects.Count - 1
                    projCol.Add(VCProjects(index))
                Next
            Next

            ' With build, each solution configuration context marked to build adds its
            ' "Config|Platform" to vcconfList, which then narrows GetProjectConfiguration to those
            ' names, and adds its own VC project to vcprojList once.
            If build Then
                slCfgs = slnBuild.SolutionConfigurations
                For index As Integer = 0 To slCfgs.Count - 1
                    ' SolutionConfigurations is indexed from 1.
                    slnCfg = slCfgs.Item(index + 1)
                    '' found the correct configuration
                    Dim ctxs As SolutionContexts = slnCfg.SolutionContexts

                    '' verify if vc project is included on the correct solution configuration.
                    For Each ctx As SolutionContext In ctxs
                        Dim InclProj As Boolean = False
                        Dim solcfg As String = ctx.ConfigurationName + "|" + ctx.PlatformName
                        ' If build and the project is checked to be built: add it
                        If build Then
                            If ctx.ShouldBuild Then
                                InclProj = True
                            End If
                        Else
                            '' When not -build : add all projects in the list whose configuration is recorded in .sln file
                            InclProj = True
                        End If
                        ''   fill in vcconfList with the solution configurations
                        If InclProj And vcconfList.IndexOf(solcfg) < 0 Then
                            vcconfList.Add(solcfg)
                        End If
                        For i As Integer = 0 To projCol.Count - 1
                            ''project name
                            Dim BuildThis As Boolean = build
                            Dim prjVC As VCProject = projCol(i)
                            Dim projName As String = prjVC.ProjectFile
                            If BuildThis Then
                                ' A context builds only its own project, whose unique name ends
                                ' with the project's file name.
                                BuildThis = ctx.ShouldBuild AndAlso System.IO.Path.GetFileName(ctx.ProjectName).Equals( _
                                    System.IO.Path.GetFileName(projName), StringComparison.OrdinalIgnoreCase)
                            Else
                                BuildThis = True
                            End If
                            If BuildThis Then
                                If vcprojList.IndexOf(projName) < 0 And Not String.IsNullOrEmpty(projName) Then
                                    '' add project name (including its path) at the end of the array "projList"
                                    vcprojList.Add(projName)
                                    solVCprojectList.Add(projCol(i))
                                End If
                            End If
                        Next
                    Next
                Next
            Else
                ' Without build all VC projects are added with no duplicate check, and vcconfList
                ' is left as given.
                For index As Integer = 0 To projCol.Count - 1
                    Dim projVC As VCProject = projCol(index)
                    vcprojList.Add(projVC.ProjectFile)
                    solVCprojectList.Add(projCol(index))
                Next
            End If
            '' takes the vcproject as active project when there is no startup project
            If onlyVSPers And (vcprojList.Count = 0) Then
                Dim activPrj As VCProject = VsUtills.GetActiveVCProject("")
                vcprojList.Add(activPrj.ProjectFile)
                solVCprojectList.Add(activPrj)
            End If

            If projCol.Count <> 0 Then
                projCol.Clear()
            End If
            ' False makes GetArgsVCProjectList return 3.
            If vcprojList.Count = 0 Then
                ret = False
                Exit Function
            End If
            For projNb As Integer = 0 To vcprojList.Count - 1
                LogFile.WriteLog("VC Project List: " & vcprojList(projNb).ToString)
            Next

        Catch eAE As System.ArgumentException
            LogFile.WriteLog("GetProjectsSolution: " & eAE.Message)
            ret = False
        Catch eCEx As System.Runtime.InteropServices.COMException
            WriteToConsole("GetProjectsSolution: slcfgs: " & eCEx.ToString)
            ret = False
        Catch e As Exception
            LogFile.WriteLog("GetProjectsSolution: " & e.ToString)
            WriteToConsole("GetProjectsSolution: " & e.ToString)
            ret = False
        End Try
        Return ret
    End Function

    '' Function to get vc projects in a solution folder
    Public Shared Sub GetSolutionFolderVCProjects(ByVal prj As EnvDTE.Project, ByRef res As ArrayList)

        '' get the vc Projects in a solution folder
        Try
            If Not prj Is Nothing Then
                If VsUtills.isVCProject(prj) Then

                    If Not prj.Object Is Nothing Then
                        Dim vcprj As VCProject = prj.Object
                        ' Projects whose file is missing on disk are skipped.
                        If System.IO.File.Exists(prj.FullName) Then
                            res.Add(vcprj)
                        End If
                    End If

                ElseIf prj.Kind.Equals(Constants.vsProjectKindSolutionItems) Then
                    For Each prjItem As EnvDTE.ProjectItem In prj.ProjectItems
                        GetSolutionFolderVCProjects(prjItem.SubProject, res)
                    Next
                End If
            End If
        Catch e As Exception
            LogFile.WriteLog("GetSolutionFolderVCProjects: " & e.ToString)
        End Try
    End Sub

    '' Function to get the list of vc project folders in a solution folder
    Public Shared Function GetSolFolderSubProjects(ByVal prj As EnvDTE.Project) As ArrayList
        Dim resList As New ArrayList
        Try

            If Not prj Is Nothing Then
                ' Returns every nested solution folder, each parent before its descendants;
                ' non-folder items are not included.
                For Each prjItem As EnvDTE.ProjectItem In prj.ProjectItems
                    If (Not prjItem.SubProject Is Nothing) AndAlso (prjItem.SubProject.Kind.Equals(Constants.vsProjectKindSolutionItems)) Then
                        Dim subPrj As EnvDTE.Project = prjItem.SubProject
                        resList.Add(subPrj)
                        Dim subSolFld As ArrayList = GetSolFolderSubProjects(subPrj)
                        For Each solFld As EnvDTE.Project In subSolFld
                            resList.Add(solFld)
                        Next
                    End If
                Next
            End If
        Catch e As Exception
            LogFile.WriteLog("GetSolFolderSubProjects: " & e.ToString)
        End Try
        Return resList
    End Function

    '' In case the whole solution is chosen for conversion eliminate subprojects from the project list object

    Public Sub EliminateSubProjects()
        Dim subsolProjects As New ArrayList
        Dim wholeSol As Boolean = False

        '' look for hidden entries
        For Each solName As String In vcsolutionName
            If Not String.IsNullOrEmpty(solName) Then
                If Not solName.EndsWith(".sln", StringComparison.OrdinalIgnoreCase) Then
                    subsolProjects.Add(solName)
                Else
                    '' the whole solution is chuse to be converted.
                    wholeSol = True
                End If
            End If
        Next
        '' eliminate entries of sub solution
        If wholeSol Then
            For sub_sol_pos As Integer = 0 To subsolProjects.Count - 1
                vcsolutionName.Remove(subsolProjects(sub_sol_pos))
            Next
        End If
    End Sub
    '' Build projects
    Public Shared Function BuildProjects() As Boolean
        ''Return false is QA project creation fails
        Dim res As Boolean = True
        '' look into solution because of hidden projects
        Dim prjsToBuild As New ArrayList
        Try
            '' build Command Line Projects
            LogFile.WriteLog("Build projects started ...")
            ' The build list holds the command-line projects plus the VC projects of named
            ' solution folders, without duplicates.
            For i As Integer = 0 To argvcprojList.Count - 1
                prjsToBuild.Add(argvcprojList(i))
            Next
            '' build Command Line Solution Folders
            For i As Integer = 0 To vcsolutionName.Count - 1
                Dim prj As EnvDTE.Project = GetSolFldProject(vcsolutionName(i).ToString)
                If Not prj Is Nothing Then
                    Dim vcprjList As New ArrayList
                    GetSolutionFolderVCProjects(prj, vcprjList)
                    For Each vcPrj1 As VCProject In vcprjList
                        Dim pNewName As String = vcPrj1.ProjectFile
                        If prjsToBuild.IndexOf(pNewName) < 0 Then
                            prjsToBuild.Add(pNewName)
                        End If
                    Next
                End If
            Next
            '' look for failure cases
            Dim failList As New ArrayList
            ' Projects not in vcprojList were not written to the project file, so they are not
            ' built.
            For i As Integer = 0 To prjsToBuild.Count - 1
                If vcprojList.IndexOf(prjsToBuild(i)) < 0 Then
                    failList.Add(prjsToBuild(i))
                End If
            Next
            '' remove from build list the item that are not to be built
            '' namely : the ones that that failed to be included into the .prj file
            ''         or the ones that may not be converted due to unusual project kind
            For i As Integer = 0 To failList.Count - 1
                prjsToBuild.Remove(failList(i))
            Next
            failList.Clear()
            '' add to the build list all vc projects if no project or solution folder were associated
            If argvcprojList.Count = 0 Then
                If vcsolutionName.Count = 0 OrElse (vcsolutionName.Count = 1 And vcsolutionName(0).ToString.EndsWith(".sln", StringComparison.OrdinalIgnoreCase)) Then
                    '' add all projects into the build list
                    For i As Integer = 0 To vcprojList.Count - 1
                        prjsToBuild.Add(vcprojList(i))
                    Next
                End If
            End If

            '' Check if only the projects with -build_project are to be built or all projects to be built when -build is set
            If Not buildProject Then
                ' Without -build_project, only projects whose settings file enables building stay
                ' in the list.
                For i As Integer = 0 To prjsToBuild.Count - 1
                    Dim setting As String = prjsToBuild(i).ToString + "." + product + "settings"
                    Dim persCB As Boolean = VsUtills.GetCBBuildProject(product, setting)
                    If (Not persCB) Then
                        failList.Add(prjsToBuild(i))
                    End If
                Next
                For i As Integer = 0 To failList.Count - 1
                    prjsToBuild.Remove(failList(i))
                Next
                failList.Clear()
            End If

            '' START BUILDING PROJECTS
            If Not sln Is Nothing Then
                Dim slnB As SolutionBuild = sln.SolutionBuild
                Dim iter As Integer = 0
                ' Each selected configuration is built as "Config|Platform", e.g. "Debug|Win32",
                ' and each build finishes before the next starts.
                For iter = 0 To prjsToBuild.Count - 1
                    LogFile.WriteLog("Build project: " & prjsToBuild(iter).ToString)

                    Dim presProj As VCProject = GetVCProject(prjsToBuild(iter).ToString)
                    Dim cfgList As System.Collections.ArrayList = GetProjectConfiguration(presProj)

                    For Each cfg As VCConfiguration In cfgList
                        Dim vcprojProp As VCProjectProperties
                        vcprojProp = New VCProjectProperties(presProj.Platforms, cfg, presProj.ProjectDirectory, presProj.Name, _
                         sysIncludeDir, tab, pretok, usrAnlPers, indent, anlAddOptFileName, destPath, qaProjectName, product)
                        Dim NewSConfig As String = cfg.ConfigurationName + "|" + vcprojProp.platformVCName
                        slnB.BuildProject(NewSConfig, prjsToBuild(iter).ToString, True)
                    Next
                Next
            Else
                ' Without a solution nothing can be built, so a non-empty list gives False.
                If prjsToBuild.Count <> 0 Then
                    res = False
                End If
            End If
            '' END BUILDING PROJECTS
        Catch e As Exception
            LogFile.WriteLog("Buildproject: " & e.ToString)
            res = False
        End Try
        LogFile.WriteLog("Build projects ended ...")
        Return res
    End Function

    Public Shared Function GetVCProject(ByVal name As String) As VCProject
        Dim projCurr As VCProject = Nothing
        Try
            ' Only names ending in ".vcproj" or ".vcxproj" are accepted, compared
            ' case-sensitively; others give Nothing.
            If Not (name.EndsWith(".vcproj") Or name.EndsWith(".vcxproj")) Then
                Return projCurr
            End If
            If sln Is Nothing Then
                projCurr = GetVCprojEngine(name)
            Else
                ' Projects already loaded from the solution are preferred, matched by exact
                ' project file path. Otherwise the file is loaded through a project engine.
                For Each prj As VCProject In solVCprojectList
                    If Not prj Is Nothing AndAlso name.Equals(prj.ProjectFile) Then
                        projCurr = prj
                    End If
                Next
                If projCurr Is Nothing Then
                    projCurr = GetVCprojEngine(name)
                End If
            End If
        Catch eoD As System.ObjectDisposedException
        Catch e As Exception
            LogFile.WriteLog("GetVCProject: name = " & name & vbCrLf & e.ToString)
        End Try
        Return projCurr
    End Function

    '' retrieve Vc Project from project name
    Public Shared Function GetVCprojEngine(ByVal name As String) As VCProject
        Dim projCurr As VCProject = Nothing
        Try
            Dim projEngine As VCProjectEngine
            ' For VS2010 the engine comes from its COM ProgID; otherwise the engine object is
            ' created directly. Load failures are logged and printed and give Nothing.
            If VsUtills.VsVersion.Equals(My.Resources.vs10) Then
                projEngine = CreateObject("VisualStudio.VCProjectEngine.10.0")
            Else
                projEngine = New VCProjectEngineObject
            End If
            If projEngine Is Nothing Then
                LogFile.WriteLog("ProjEngine is nothing")
            End If
            projCurr = projEngine.LoadProject(name)
            LogFile.WriteLog("Load project: " & name)
        Catch e As Exception
            WriteToConsole("Exception while loading project: " & name)
            WriteToConsole(e.ToString)
            LogFile.WriteLog("Exception while loading project: " & name)
            LogFile.WriteLog(e.ToString)
            projCurr = Nothing
        End Try
        Return projCurr
    End Function

    '' Handle args given in the command line or the ide
    Public Function GetArgsVCProjectList(ByRef argvcprojList As ArrayList) As Integer
        Dim ret As Integer = 0

        '' execute only if solution was openened
        If (Not sln Is Nothing AndAlso (Not String.IsNullOrEmpty(sln.FullName) And vcsolutionName.Count > 0)) Or (Not String.IsNullOrEmpty(ideSolName)) Then
            '' copy the content of vcproj list 
            If vcprojList.Count > 0 Then
                ' The given projects are copied to argvcprojList before GetProjectsSolution
                ' appends the solution's projects to vcprojList.
                For i As Integer = 0 To vcprojList.Count - 1
                    argvcprojList.Add(vcprojList(i))
                Next
            End If
            ''' between these two instructions the vcprojList and vcsolutionName should be filled in
            ''' with action to do starting with the evaluation of QAPRJ path
            Dim found As Boolean = False
            found = GetProjectsSolution()
            ''' After this point, vcprojList should ve filled in with the projects to be handled
            '		 this includes
            '			projects from -sln option if any
            '			or all projects from solution with -sln option 
            If found = False Or vcprojList.Count = 0 Then
                ' Finding no VC project in the solution gives return code 3.
                Dim solName As String = If(vcsolutionName.Count > 0, vcsolutionName(0).ToString, ideSolName)
                WriteToConsole("Cannot find any VC project for " + solName + " solution.")
                LogFile.WriteLog("Cannot find any VC project for " + solName + " solution.")
                LogFile.WriteLog("Return Code: 3")
                ret = 3
            End If

            ' Given projects outside the solution configuration are dropped with a message, not an
            ' error code.
            If vcprojList.Count > 0 And argvcprojList.Count > 0 Then
                Dim failed_projCfg As New ArrayList
                For i As Integer = 0 To argvcprojList.Count - 1
                    If vcprojList.IndexOf(argvcprojList(i)) < 0 Then
                        failed_projCfg.Add(argvcprojList(i))
                    End If
                Next
                For i As Integer = 0 To failed_projCfg.Count - 1
                    argvcprojList.Remove(failed_projCfg(i))
                    LogFile.WriteLog("Project is not in the solution configuration: " + failed_projCfg(i).ToString)
                    WriteToConsole("Project is not in the solution configuration: " + failed_projCfg(i).ToString)
                Next
            End If

        End If

        ' Without a solution every given project is handled as a command-line project.
        If sln Is Nothing And vcprojList.Count > 0 Then
            For i As Integer = 0 To vcprojList.Count - 1
                argvcprojList.Add(vcprojList(i))
            Next
        End If

        '' write in a global variable the argvcprojList variable
        SetArgVCProjList(argvcprojList)

        Return ret
    End Function

    '' write a task to the console
    Public Shared Sub WriteToConsole(ByVal text As String)

        ' Messages go to standard error, not standard output.
        Console.Error.WriteLine(text)
    End Sub
#End Region

End Class
