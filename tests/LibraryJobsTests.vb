''' <summary>
''' The library's IDE jobs, each run as a user runs it: the library example
''' VSCommonLibExample.exe under mono on a copy of the add-in install (out/bin, qac, qacpp) and of
''' tests/data, with the analyser stand-in registered for the run (stubs/analyser/register.sh) in a
''' registry and HOME of its own. The checks read what the run wrote: the IDE's echo on standard
''' output, the message boxes ("[box] caption: text"), the files.
''' </summary>
Public Class LibraryJobsTests
    Implements IDisposable

    ''' <summary>
    ''' Field initialisers run for each test instance, so every test gets its own folder, add-in
    ''' copy, registry and HOME.
    ''' </summary>
    Private ReadOnly dir As String = NewDir()
    Private ReadOnly qa As String = Path.Combine(dir, "qa")
    ''' <summary>
    ''' The sln folder of the copied data, where samples.sln and the app and lib projects live.
    ''' </summary>
    Private ReadOnly data As String = Path.Combine(dir, "data", "sln")
    ''' <summary>
    ''' The VS 2008 profile under the HOME that Start sets.
    ''' </summary>
    Private ReadOnly user As String = Path.Combine(dir, "home", "ELRIFEN", "QAVS2008")
    ''' <summary>
    ''' The prefix of every message box line, which the checks add to the box text.
    ''' </summary>
    Private Const Caption As String = "[box] QA C/C++ Add-in for VS 2008: "

    Public Sub New()
        For Each part As String In {"bin", "qac", "qacpp"}
            FileIO.FileSystem.CopyDirectory(Path.Combine(BinDir, "..", part), Path.Combine(dir, "addin", part))
        Next
        FileIO.FileSystem.CopyDirectory(DataDir, Path.Combine(dir, "data"))
        ' Registers the analyser folder qa against the add-in copy, using the same HOME and
        ' registry as later runs. Both paths are quoted in case they contain spaces.
        Start("bash", """" & Path.Combine(RootDir, "stubs", "analyser", "register.sh") & """ """ & qa & """ """ & Path.Combine(dir, "addin") & """")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>Runs the example on the sample solution with these arguments.</summary>
    Private Function Example(ByVal args As String) As String
        ' The solution path always comes first, followed by the job name and its files.
        Return Start("mono", """" & Path.Combine(dir, "addin", "bin", "VSCommonLibExample.exe") & """ """ & Path.Combine(data, "samples.sln") & """ " & args)
    End Function

    Private Function Start(ByVal program As String, ByVal args As String) As String
        ' TEMP, the registry and MONO_PATH are all pointed inside dir, so runs use this add-in
        ' copy and leave nothing outside the test folder.
        Dim r As RunResult = TestSupport.Start(program, args, dir, New Dictionary(Of String, String) From {
            {"HOME", Path.Combine(dir, "home")}, {"TEMP", dir}, {"MONO_REGISTRY_PATH", Path.Combine(dir, "registry")},
            {"MONO_PATH", Path.Combine(dir, "addin", "bin")}})
        ' Standard output and error are joined, so a check finds its text in either.
        Return r.Output & r.Errors
    End Function

    ''' <summary>Appends a line longer than 80 characters to a sample file; returns its message position.</summary>
    Private Function LongLine(ByVal source As String) As String
        ' The appended line is 3 + 90 + 3 = 96 characters long, over the 80 the analyser flags.
        File.AppendAllText(source, "/* " & New String("x"c, 90) & " */" & vbLf)
        ' The count of lines is the appended line's number. For a 10-line file this returns
        ' "source(11", which callers finish with ",81)" or ")".
        Return source & "(" & File.ReadAllLines(source).Length
    End Function

    <Fact>
    Public Sub Profile_UserFolderGetsAnalyserPathVersionAndPersonality()
        Example("profile")
        Dim ini As String = File.ReadAllText(Path.Combine(user, "bin", "QAVSAddin.ini"))
        Assert.Contains("key=""QACPath"" value=""" & qa & """", ini)
        Assert.Contains("key=""QAC++Version"" value=""3.1""", ini)
        Assert.Contains("personalities\qaccmp10.p_c", File.ReadAllText(Path.Combine(user, "QAC", "qavs.cfg")))
    End Sub

    <Fact>
    Public Sub AnalyseFile_WritesFileListThenLicenceRefusesEachProduct()
        Dim output As String = Example("analyse util.c main.cpp")
        ' The pane echo names the active configuration, Debug Win32.
        Assert.Contains("[VS pane QAC Output] ----- QAC analysis started. Configuration: Debug Win32 -----", output)
        Assert.Contains(Caption & "Unable to obtain the license for: QAC 8.2!", output)
        Assert.Contains(Caption & "Unable to obtain the license for: QACPP 3.1!", output)
        ' The licence refusal comes before any analysis is logged.
        Assert.DoesNotContain("start analysing", File.ReadAllText(Path.Combine(user, "bin", "AddInn.log")))
        ' The file list sits in the profile's Temp folder and holds the file's full path.
        Assert.Contains(Path.Combine(data, "app", "util.c"), File.ReadAllText(Path.Combine(user, "Temp", "_QACvs.lst")))
    End Sub

    <Fact>
    Public Sub AnalyseFile_RepositoryOutputFolderIsTheFilesFilter()
        ' extra.c sits in the second filter, "Header Files", of app.vcproj.
        File.WriteAllText(Path.Combine(data, "app", "include", "extra.c"), "int extra;" & vbLf)
        Dim vcproj As String = Path.Combine(data, "app", "app.vcproj")
        File.WriteAllText(vcproj, File.ReadAllText(vcproj).Replace(".\include\app.h", ".\include\extra.c"))
        ' The project's settings are the product defaults with repository output checked.
        File.Copy(Path.Combine(dir, "addin", "qac", "qavs.cfg"), vcproj & ".QACsettings")
        Dim settings As New VSCommonLib.MySettings()
        settings.Save_Config_Parameter("CBRepOutput.Checked", "True", vcproj & ".QACsettings")
        Example("analyse extra.c")
        ' With repository output on, the listed output folder ends in configuration then filter:
        ' \Win32Debug\Header Files\.
        Assert.Contains("\Win32Debug\Header Files\""", File.ReadAllText(Path.Combine(user, "Temp", "_QACvs.lst")))
    End Sub

    <Fact>
    Public Sub ResultsFile_MessagesReachPaneAndErrorList()
        Dim at As String = LongLine(Path.Combine(data, "app", "util.c"))
        Dim atCpp As String = LongLine(Path.Combine(data, "app", "main.cpp"))
        Dim output As String = Example("results util.c main.cpp")
        ' The prefix follows the product: QC for QAC and QP for QACPP, as the analyser prints.
        Assert.Contains("[VS pane QAC Output] " & at & ",81): warning QC0001: Line longer than 80 characters.", output)
        Assert.Contains("[VS pane QACPP Output] " & atCpp & ",81): warning QP0001: Line longer than 80 characters.", output)
        ' The task list line keeps the line number but drops the column.
        Assert.Contains("[VS task list] " & at & "): warning QC0001: Line longer than 80 characters.", output)
        Assert.Contains("[VS command] View.ErrorList", output)
    End Sub

    <Fact>
    Public Sub AnalyseProject_GeneratesQAProjectThenLicenceRefuses()
        Dim output As String = Example("analyseproject lib.c")
        ' No QA project exists yet, so one is generated in the profile's Temp folder before the
        ' licence is refused.
        Assert.Contains(Caption & "Cannot find corresponding QAC\QAC++ project.", output)
        Assert.Contains(Caption & "Unable to obtain the license for: QAC 8.2!", output)
        Assert.True(File.Exists(Path.Combine(user, "Temp", "QAC-8.2", "lib_QAC", "lib_QAC.prj")))
    End Sub

    <Fact>
    Public Sub ResultsProject_MessagesOfTheProjectFilesReachPane()
        Dim at As String = LongLine(Path.Combine(data, "lib", "lib.c"))
        Assert.Contains("[VS pane QAC Output] " & at & ",81): warning QC0001: Line longer than 80 characters.", Example("resultsproject lib.c"))
    End Sub

    <Fact>
    Public Sub StartQA_ReportsTheMissingAnalyserGui()
        Assert.Contains(Caption & "Cannot start QAC GUI!" & vbCrLf & "File: " & qa & "\bin\qacanl.exe cannot be found!", Example("startqa lib.c"))
    End Sub

    <Fact>
    Public Sub GenerateProject_InProcess()
        Dim output As String = Example("generate lib.c")
        Assert.Contains(Caption & "Project file '", output)
        Assert.Contains(Path.Combine(data, "lib", "lib.c"), File.ReadAllText(Path.Combine(user, "Temp", "QAC-8.2", "lib_QAC", "lib_QAC.prj")))
    End Sub

    <Fact>
    Public Sub GenerateProject_ThroughTheConverterExe()
        Dim output As String = Example("convert main.cpp")
        ' This job goes through the converter executable, whose message names the written project
        ' file.
        Assert.Contains("app_QACPP.prj' created.", output)
        Assert.Contains(Path.Combine(data, "app", "main.cpp"), File.ReadAllText(Path.Combine(user, "Temp", "QACPP-3.1", "app_QACPP", "app_QACPP.prj")))
    End Sub

    <Fact>
    Public Sub Personality_HoldsIncludesAndDefinesOfTheActiveConfiguration()
        ' The personality is written to the path given, for the active Debug configuration.
        Example("personality """ & Path.Combine(dir, "lib.p_a") & """ lib.c")
        Dim pers As String = File.ReadAllText(Path.Combine(dir, "lib.p_a"))
        Assert.Contains("-i """ & Path.Combine(data, "lib", "inc") & """", pers)
        Assert.Contains("-d ""_DEBUG""", pers)
    End Sub

    <Fact>
    Public Sub StopAnalysis_WritesToThePane()
        Assert.Contains("[VS pane QAC Output] QA C Analysis was stopped!!", Example("stop lib.c"))
    End Sub

    <Fact>
    Public Sub Output_TaskLineBecomesTaskItem()
        Dim line As String = Path.Combine(data, "lib", "lib.c") & "(3,5): warning QC0042: A message."
        Dim output As String = Example("output """ & line & """ lib.c")
        Assert.Contains("[VS pane QAC Output] " & line, output)
        Assert.Contains("[VS task list] " & Path.Combine(data, "lib", "lib.c") & "(3): warning QC0042: A message.", output)
    End Sub

    <Fact>
    Public Sub Licence_LockRefusesAndNothingIsReleased()
        Dim output As String = Example("licence lib.c")
        Assert.Contains("Lock: False", output)
        Assert.Contains("ReleaseFlexLM: False", output)
        ' The licence library cannot be loaded under mono; both calls return False and the log
        ' records why.
        Assert.Contains("DllNotFoundException: licence.dll", File.ReadAllText(Path.Combine(user, "bin", "AddInn.log")))
    End Sub

    <Fact>
    Public Sub Env_SetsProductVariablesAndFindsRegisteredVersion()
        Dim output As String = Example("env lib.c")
        Assert.Contains("SetObvitorEnv: True", output)
        Assert.Contains("QACBIN=" & qa & "\bin\", output, StringComparison.OrdinalIgnoreCase)
        Assert.Contains("GetPathFromVer 8.2: " & qa & "\", output)
        ' Carriage returns are removed so the check ending in vbLf holds whether the output uses
        ' LF or CRLF.
        Assert.Contains("QAVSADDIN=" & Path.Combine(dir, "addin") & vbLf, output.Replace(vbCr, ""), StringComparison.OrdinalIgnoreCase)
    End Sub

    <Fact>
    Public Sub Env_EmptyAnalyserPathLeavesTheProductUnset()
        Dim ini As String = Path.Combine(dir, "addin", "bin", "QAVSAddin.ini")
        ' Blanking QACPath in the add-in's init file makes SetObvitorEnv fail and leaves QACBIN
        ' unset.
        File.WriteAllText(ini, File.ReadAllText(ini).Replace("key=""QACPath"" value=""" & qa & """", "key=""QACPath"" value="""""))
        Dim output As String = Example("env lib.c")
        Assert.Contains("SetObvitorEnv: False", output)
        Assert.DoesNotContain("QACBIN=", output, StringComparison.OrdinalIgnoreCase)
    End Sub

    <Fact>
    Public Sub Settings_ReadFromTheProjectSettingsFile()
        Dim output As String = Example("settings lib.c")
        Assert.Contains("VCProjectUserSettings: " & Path.Combine(data, "lib", "lib.vcproj.QACsettings"), output)
        Assert.Contains("GetModeView:  -disp ", output)
        Assert.Contains("GetCompilerPersonality: " & qa & "\personalities\qaccmp10.p_c", output)
        ' The settings file keeps qaccmp08, while the compiler personality is still reported as
        ' the install's qaccmp10.p_c.
        Assert.Contains("personalities\qaccmp08.p_c", File.ReadAllText(Path.Combine(data, "lib", "lib.vcproj.QACsettings")))
    End Sub

    <Fact>
    Public Sub Selection_ProductAndActiveProject()
        Dim output As String = Example("selection main.cpp")
        Assert.Contains("GetProduct: QACPP", output)
        Assert.Contains("GetActiveVCProject: " & Path.Combine(data, "app", "app.vcproj"), output)
        Assert.Contains("isSelItemVCFile: True", output)
    End Sub

    <Fact>
    Public Sub Selection_ProductOfAFileNameWithTwoDots()
        File.Copy(Path.Combine(data, "app", "main.cpp"), Path.Combine(data, "app", "main.v2.cpp"))
        Dim vcproj As String = Path.Combine(data, "app", "app.vcproj")
        File.WriteAllText(vcproj, File.ReadAllText(vcproj).Replace(".\main.cpp", ".\main.v2.cpp"))
        ' main.v2.cpp is still taken as C++, so the product comes from the last extension.
        Assert.Contains("GetProduct: QACPP", Example("selection main.v2.cpp"))
    End Sub

    <Fact>
    Public Sub Log_LineThenDisconnection()
        Example("log ""a line for the log""")
        Dim log As String = File.ReadAllText(Path.Combine(user, "bin", "AddInn.log"))
        ' IndexOf must fall between 0 and the last OnDisconnection. A missing line (-1) or one
        ' logged after disconnection fails.
        Assert.InRange(log.IndexOf("a line for the log"), 0, log.LastIndexOf("OnDisconnection"))
    End Sub

    <Fact>
    Public Sub Image_MonoHasNoActiveXPictures()
        Assert.Contains("NotImplementedException: COM/ActiveX support is not implemented", Example("image"))
    End Sub

End Class
