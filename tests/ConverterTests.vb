''' <summary>
''' The three converters (ProjectConverter05/08/10) run as processes on a copy of tests/data. The user
''' profile is laid out as SetUserProfile and SetDefaultCfg leave it: the shipped qavs.cfg per product
''' (its output folder set) and the add-in init file under HOME/ELRIFEN/QAVS&lt;year&gt;.
''' </summary>
Public Class ConverterTests

    ''' <summary>
    ''' Passed to --sln in place of a solution path. The tests expect it to select the Libs solution
    ''' folder of samples.sln, written as Libs_QAC. With no --ide solution beside it the converter
    ''' has no solution to find the folder in, so it exits with 3.
    ''' </summary>
    Private Const LibsFolder As String = "Libs{6F1A0C21-3B7E-4C55-9D61-0A1B2C3D4E10}"

    ''' <summary>A new folder holding a copy of tests/data, home/ (the profile for VS year) and qaout/.</summary>
    Private Shared Function Prepare(ByVal year As String) As String
        ' Each test gets a fresh folder, so files one run writes (such as app.vcproj.QACsettings
        ' next to the project) never reach another test.
        Dim dir As String = NewDir()
        FileIO.FileSystem.CopyDirectory(DataDir, dir)
        ' Convert hands Run dir\home, so this is the converter's profile for the given year. For
        ' example, "2008" gives dir\home\ELRIFEN\QAVS2008.
        Dim profile As String = Path.Combine(dir, "home", "ELRIFEN", "QAVS" & year)
        ' Both products are prepared because tests on one folder may run either QAC or QACPP
        ' (qac++ is accepted as QACPP).
        For Each product As String In {"QAC", "QACPP"}
            ' The converter reads <profile>\<product as given>\qavs.cfg, so the folder carries that case.
            FileIO.FileSystem.CopyDirectory(Path.Combine(BinDir, "..", product.ToLowerInvariant()), Path.Combine(profile, product))
            Dim settings As New VSCommonLib.MySettings()
            ' Setting the output folder to dir\qaout in each product's qavs.cfg is why --vc runs
            ' without --op write under qaout\<name>_<product>.
            settings.Save_Config_Parameter("TBOutputPath.Text", Path.Combine(dir, "qaout"), Path.Combine(profile, product, "qavs.cfg"))
        Next
        FileIO.FileSystem.CopyFile(Path.Combine(BinDir, "QAVSAddin.ini"), Path.Combine(profile, "bin", "QAVSAddin.ini"))
        ' Tests pass relative paths such as sln/app/app.vcproj and check results under this
        ' folder, so the converter resolves those paths against it.
        Return dir
    End Function

    Private Shared Function Convert(ByVal year As String, ByVal dir As String, ByVal args As String) As RunResult
        ' year.Substring(2) keeps the last two digits, so "2010" runs ProjectConverter10.exe.
        Return Run("ProjectConverter" & year.Substring(2) & ".exe", args, Path.Combine(dir, "home"), dir)
    End Function

    Private Shared Function ReadFile(ByVal ParamArray parts As String()) As String
        ' Joins the parts into one path and reads it. A missing output file throws and fails the
        ' test.
        Return File.ReadAllText(Path.Combine(parts))
    End Function

    ' ---- arguments, exit codes 1, 6, 2 and --ver

    <Fact>
    Public Sub NoArguments_PrintsUsage_Exit1()
        ' Nothing is read when there are no arguments, so an empty folder is enough.
        Dim r As RunResult = Run("ProjectConverter08.exe", "", NewDir())
        ' Usage, the option list and the printed return code all go to standard error (r.Errors),
        ' not standard output.
        Assert.Equal(1, r.Code)
        Assert.Contains("Usage:", r.Errors)
        Assert.Contains("--ide <SolutionName>", r.Errors)
        Assert.Contains("Return Code: 1", r.Errors)
    End Sub

    <Fact>
    Public Sub UnknownProduct_Exit6()
        ' a.vcproj does not exist, yet the code is 6 rather than 2, so the product name is checked
        ' before the project path.
        Dim r As RunResult = Run("ProjectConverter05.exe", "QAX --vc a.vcproj", NewDir())
        Assert.Equal(6, r.Code)
        Assert.Contains("Incorrect product name", r.Errors)
    End Sub

    <Fact>
    Public Sub ProductWithoutProject_Exit2()
        ' A missing project gives 2. The expected text keeps the converter's double space exactly,
        ' because Contains matches ordinally.
        Dim r As RunResult = Run("ProjectConverter10.exe", "QAC --vc missing.vcxproj", NewDir())
        Assert.Equal(2, r.Code)
        Assert.Contains("File does not exists or wrong path/name:", r.Errors)
        Assert.Contains("VC project or a solution  must be defined.", r.Errors)
        Assert.Contains("Usage:", r.Errors)
    End Sub

    <Theory>
    <InlineData("2005")>
    <InlineData("2008")>
    <InlineData("2010")>
    Public Sub Version_NamesTheVisualStudioYear(ByVal year As String)
        ' --ver needs neither a product nor a project, and the banner names the year the
        ' executable belongs to.
        Dim r As RunResult = Convert(year, NewDir(), "--ver")
        Assert.Equal(0, r.Code)
        Assert.Contains("Converts VC " & year & " Projects to QA C/C++ projects.", r.Errors)
    End Sub

    ' ---- --vc: settings file, log, project and personalities

    <Fact>
    Public Sub Vcproj_WritesProjectAndPersonalities()
        Dim dir As String = Prepare("2008")
        ' Two --vc options produce one project file named VCProjects_<product>.
        Dim r As RunResult = Convert("2008", dir, "QAC --vc sln/app/app.vcproj --vc sln/lib/lib.vcproj")
        Assert.Equal(0, r.Code)
        Assert.Contains("Project file: ", r.Errors)
        Assert.True(File.Exists(Path.Combine(dir, "sln", "app", "app.vcproj.QACsettings")))
        Assert.True(File.Exists(Path.Combine(dir, "qaout", "prjConv.log")))
        Dim prj As String = ReadFile(dir, "qaout", "VCProjects_QAC", "VCProjects_QAC.prj")
        ' The project file may begin with a byte-order mark, which is trimmed before its first
        ' line is checked.
        Assert.StartsWith("VersionTag45", prj.TrimStart(ChrW(&HFEFF)))
        ' The trailing newline makes the check match the folder named exactly app, not a longer
        ' name that starts with app.
        Assert.Contains("FolderName=app" & Environment.NewLine, prj)
        Assert.Contains(Path.Combine(dir, "sln", "app", "util.c"), prj)
        Assert.Contains(Path.Combine(dir, "sln", "lib", "lib.c"), prj)
        ' QAC's source filter is .c; util.c is excluded from the Release build.
        Assert.DoesNotContain("main.cpp", prj)
        ' Splitting on util.c yields one more piece than there are occurrences. One listing (Debug
        ' only) gives two pieces, which confirms util.c is left out of Release.
        Assert.Equal(1, prj.Split({"util.c"}, StringSplitOptions.None).Length - 1)
        Dim pers As String = ReadFile(dir, "qaout", "VCProjects_QAC", "personalities", "app_Win32Debug.p_a")
        ' Personality paths are compared ignoring case, since the written path's case may differ
        ' from Path.Combine's.
        Assert.Contains("-i """ & Path.Combine(dir, "sln", "app", "include") & """", pers, StringComparison.OrdinalIgnoreCase)
        Assert.Contains("-i """ & Path.Combine(dir, "sln", "lib", "inc") & """", pers, StringComparison.OrdinalIgnoreCase)
        Assert.Contains("-d ""_DEBUG""", pers)
        Assert.Contains("-d ""UNICODE""", pers)
        ' Each configuration gets its own personality, <project>_<platform><configuration>.p_a,
        ' carrying that configuration's defines.
        Assert.Contains("-d ""APP_RELEASE""", ReadFile(dir, "qaout", "VCProjects_QAC", "personalities", "app_Win32Release.p_a"))
    End Sub

    <Fact>
    Public Sub Vcxproj_Converter10()
        Dim dir As String = Prepare("2010")
        ' qac++ is taken as QACPP.
        Dim r As RunResult = Convert("2010", dir, "qac++ --vc vcx/tool.vcxproj")
        Assert.Equal(0, r.Code)
        Dim prj As String = ReadFile(dir, "qaout", "tool_QACPP", "tool_QACPP.prj")
        ' For a single .vcxproj, the project file's folders are the configurations (Win32Debug),
        ' not the project name.
        Assert.Contains("FolderName=Win32Debug", prj)
        Assert.Contains(Path.Combine(dir, "vcx", "tool.cpp"), prj)
        Dim pers As String = ReadFile(dir, "qaout", "tool_QACPP", "personalities", "tool_Win32Debug.p_a")
        Assert.Contains("-i """ & Path.Combine(dir, "vcx", "inc") & """", pers, StringComparison.OrdinalIgnoreCase)
        Assert.Contains("-d ""TOOL_TRACE""", pers)
    End Sub

    ' ---- solutions through the Visual Studio stand-in

    <Fact>
    Public Sub Solution_WholeSolutionWithNestedFolder()
        Dim dir As String = Prepare("2005")
        ' With --sln and no --op, the output goes beside the solution file
        ' (sln\samples_Projects_QAC) rather than into qaout.
        Dim r As RunResult = Convert("2005", dir, "QAC --sln sln/samples.sln")
        Assert.Equal(0, r.Code)
        Dim prj As String = ReadFile(dir, "sln", "samples_Projects_QAC", "samples_Projects_QAC.prj")
        ' The Libs solution folder is written with a SourcePath line straight after it, and before
        ' the lib project it holds.
        Assert.Contains("FolderName=Libs" & Environment.NewLine & "SourcePath=", prj)
        Assert.True(prj.IndexOf("FolderName=Libs") < prj.IndexOf("FolderName=lib" & Environment.NewLine))
        Assert.Contains(Path.Combine(dir, "sln", "lib", "lib.c"), prj)
        ' legacy.c lives in vcx, outside the solution's folder, and is still converted as part of
        ' the solution.
        Assert.Contains(Path.Combine(dir, "vcx", "legacy.c"), prj)
        Assert.True(File.Exists(Path.Combine(dir, "sln", "samples_Projects_QAC", "personalities", "lib_Win32Debug.p_a")))
    End Sub

    <Fact>
    Public Sub IdeSolution_SolutionFolderOnly()
        Dim dir As String = Prepare("2008")
        ' --ide names the solution and --sln the solution folder, so only the projects under Libs
        ' are converted.
        Dim r As RunResult = Convert("2008", dir, "QAC --ide sln/samples.sln --sln """ & LibsFolder & """")
        Assert.Equal(0, r.Code)
        Dim prj As String = ReadFile(dir, "sln", "Libs_QAC", "Libs_QAC.prj")
        Assert.Contains(Path.Combine(dir, "sln", "lib", "lib.c"), prj)
        Assert.DoesNotContain("util.c", prj)
    End Sub

    <Fact>
    Public Sub IdeSolution_WithVcProjects()
        Dim dir As String = Prepare("2008")
        ' One --vc under --ide is converted alone and named after the project, so the other
        ' solution projects' files are absent.
        Dim r As RunResult = Convert("2008", dir, "QAC --ide sln/samples.sln --vc sln/app/app.vcproj")
        Assert.Equal(0, r.Code)
        Dim prj As String = ReadFile(dir, "qaout", "app_QAC", "app_QAC.prj")
        Assert.Contains(Path.Combine(dir, "sln", "app", "util.c"), prj)
        Assert.DoesNotContain("lib.c", prj)

        ' Several projects of the --ide solution are named after it.
        r = Convert("2008", dir, "QAC --ide sln/samples.sln --vc sln/app/app.vcproj --vc sln/lib/lib.vcproj")
        Assert.Equal(0, r.Code)
        Assert.True(File.Exists(Path.Combine(dir, "qaout", "samples_Projects_QAC", "samples_Projects_QAC.prj")))
    End Sub

    <Fact>
    Public Sub VcprojAfterSolutionRun_SettingsWithoutOutputPath_UsesProjectFolder()
        Dim dir As String = Prepare("2008")
        ' This solution run comes first. After it, the --vc run writes its output beside the
        ' project (sln\app\app_QACPP) rather than into the profile's qaout.
        Assert.Equal(0, Convert("2008", dir, "QACPP --sln sln/samples.sln").Code)
        Dim r As RunResult = Convert("2008", dir, "QACPP --vc sln/app/app.vcproj")
        Assert.Equal(0, r.Code)
        Assert.True(File.Exists(Path.Combine(dir, "sln", "app", "app_QACPP", "app_QACPP.prj")))
    End Sub

    <Fact>
    Public Sub SolutionFolderWithoutSolution_Exit3()
        Dim dir As String = Prepare("2008")
        ' The project is missing here too, but the exit is 3, not 2, so the solution-folder check
        ' runs first.
        Dim r As RunResult = Convert("2008", dir, "QAC --sln """ & LibsFolder & """ --vc missing.vcproj")
        Assert.Equal(3, r.Code)
        Assert.Contains("No solution file could be found for the associated solution folders", r.Errors)
    End Sub

    ' ---- --file, --buildprj

    <Fact>
    Public Sub FileOption_WritesOnlyThePersonality_NeedsCfg()
        Dim dir As String = Prepare("2010")
        ' --file writes only the personality, to the given path under the working folder. The
        ' Release configuration carries NDEBUG but not Debug's TOOL_TRACE.
        Dim r As RunResult = Convert("2010", dir, "QACPP --vc vcx/tool.vcxproj --cfg ""Release|Win32"" --file only.p_a")
        Assert.Equal(0, r.Code)
        Assert.Contains("Analyser personality was created: ", r.Errors)
        Dim pers As String = ReadFile(dir, "only.p_a")
        Assert.Contains("-d ""NDEBUG""", pers)
        Assert.DoesNotContain("TOOL_TRACE", pers)
        ' No project folder is created for a --file run.
        Assert.False(Directory.Exists(Path.Combine(dir, "qaout", "tool_QACPP")))

        ' --file without --cfg is refused with 4.
        r = Convert("2010", dir, "QACPP --vc vcx/tool.vcxproj --file other.p_a")
        Assert.Equal(4, r.Code)
        Assert.Contains("--cfg option should be specified for --file option", r.Errors)
    End Sub

    <Theory>
    <InlineData("2005")>
    <InlineData("2008")>
    <InlineData("2010")>
    Public Sub FileOption_PersonalityNotWritten_Exit4(ByVal year As String)
        Dim dir As String = Prepare(year)
        ' The folder nodir does not exist, so the personality cannot be written. Every converter
        ' year reports this with the same code 4 used for a missing --cfg.
        Dim r As RunResult = Convert(year, dir, "QAC --vc sln/app/app.vcproj --cfg ""Debug|Win32"" --file nodir/app.p_a")
        Assert.Equal(4, r.Code)
        Assert.DoesNotContain("Analyser personality was created", r.Errors)
    End Sub

    <Theory>
    <InlineData("2005")>
    <InlineData("2008")>
    Public Sub QacPlusPlus_TakenAsQACPP(ByVal year As String)
        Dim dir As String = Prepare(year)
        Dim r As RunResult = Convert(year, dir, "qac++ --vc sln/app/app.vcproj")
        Assert.Equal(0, r.Code)
        Assert.True(File.Exists(Path.Combine(dir, "qaout", "app_QACPP", "app_QACPP.prj")))
    End Sub

    <Fact>
    Public Sub BuildPrj_BuildsInTheSolution_OrExit7()
        Dim dir As String = Prepare("2008")
        ' lib converted alone cannot be built, so the run ends with 7.
        Dim r As RunResult = Convert("2008", dir, "QAC --vc sln/lib/lib.vcproj --buildprj")
        Assert.Equal(7, r.Code)
        Assert.Contains("Build unsuccessfull", r.Errors)

        ' Within the solution, the build is echoed on standard output for the configuration given
        ' by --cfg. The project file then holds only that configuration.
        r = Convert("2008", dir, "QAC --sln sln/samples.sln --buildprj --cfg ""Debug|Win32""")
        Assert.Equal(0, r.Code)
        Assert.Contains("[VS build] Debug|Win32 lib", r.Output)
        Assert.DoesNotContain("Win32Release", ReadFile(dir, "sln", "samples_Projects_QAC", "samples_Projects_QAC.prj"))
    End Sub

    ' ---- error codes of CreateQAProject

    <Fact>
    Public Sub UnknownConfiguration_Exit12()
        Dim dir As String = Prepare("2008")
        ' A --cfg that matches none of lib's configurations gives 12.
        Dim r As RunResult = Convert("2008", dir, "QAC --vc sln/lib/lib.vcproj --cfg Profile")
        Assert.Equal(12, r.Code)
        Assert.Contains("One project, no configuration.", r.Errors)
    End Sub

    <Fact>
    Public Sub ProjectThatDoesNotLoad_Exit13()
        Dim dir As String = Prepare("2005")
        ' A file that is not a project fails to load, giving 13.
        File.WriteAllText(Path.Combine(dir, "broken.vcproj"), "not a project")
        Dim r As RunResult = Convert("2005", dir, "QAC --vc broken.vcproj")
        Assert.Equal(13, r.Code)
        Assert.Contains("Cannot load the project specified: ", r.Errors)
    End Sub

    ' ---- options that change what is written

    <Fact>
    Public Sub Options_PlaceNameFilterAndPersonalityLines()
        Dim dir As String = Prepare("2008")
        File.WriteAllText(Path.Combine(dir, "add.via"), "-i extra" & vbCrLf)
        ' --cfg Debug keeps only Debug, and --ext ".cpp;.h" brings header files in. --name places
        ' my.prj in out\named, while the personalities go to out\my\personalities, as the reads
        ' below show.
        Dim r As RunResult = Convert("2008", dir, "QACPP --vc sln/app/app.vcproj --cfg Debug --op out --name out/named/my.prj --ext "".cpp;.h"" --rop " &
                                     "--tab 4 --id 2 --addopt add.via --sysinclude /sys/inc --mp m.p_s --cp c.p_c")
        Assert.Equal(0, r.Code)
        Dim prj As String = ReadFile(dir, "out", "named", "my.prj")
        Assert.DoesNotContain("FolderName=Win32Release", prj)
        Assert.Contains(Path.Combine(dir, "sln", "app", "include", "app.h"), prj)
        Assert.Contains("FolderName=Header Files", prj)
        Assert.Contains("SubsPers=" & Path.Combine(dir, "m.p_s"), prj)
        Assert.Contains("CompPers=" & Path.Combine(dir, "c.p_c"), prj)
        Dim pers As String = ReadFile(dir, "out", "my", "personalities", "app_Win32Debug.p_a")
        ' The "-i extra" line from add.via is resolved against the project folder, not the via
        ' file's folder, and written first.
        Assert.StartsWith("-i """ & Path.Combine(dir, "sln", "app", "extra") & """", pers.TrimStart(ChrW(&HFEFF)))
        Assert.Contains("-si ""/sys/inc""", pers)
        ' --tab 4 and --id 2 appear as consecutive lines, tab width first.
        Assert.Contains("-tab 4" & Environment.NewLine & "-layoutindentwidth 2", pers)
    End Sub

    <Fact>
    Public Sub BareName_GoesUnderTheOutputFolder()
        Dim dir As String = Prepare("2005")
        ' A name without a folder or extension is placed in the --op folder and given .prj.
        Dim r As RunResult = Convert("2005", dir, "QAC --vc sln/app/app.vcproj --op out --name MyQa")
        Assert.Equal(0, r.Code)
        Assert.Contains(Path.Combine(dir, "sln", "app", "util.c"), ReadFile(dir, "out", "MyQa.prj"))
    End Sub

    <Fact>
    Public Sub Pretok_AddsCreateAndUsePasses()
        Dim dir As String = Prepare("2008")
        ' app has no precompiled header, so --pretok leaves the create and use folders empty of
        ' files. It still writes the plain Win32Debug folder, cpph.via and the _create
        ' personality.
        Dim r As RunResult = Convert("2008", dir, "QACPP --vc sln/app/app.vcproj --pretok")
        Assert.Equal(0, r.Code)
        Dim prj As String = ReadFile(dir, "qaout", "app_QACPP", "app_QACPP.prj")
        Assert.Contains("ProjectConfigFile=", prj)
        ' app has no precompiled header, so no file is listed in the create and use passes.
        Assert.DoesNotContain("FolderName=0_create_Win32Debug", prj)
        Assert.DoesNotContain("FolderName=1_use_Win32Debug", prj)
        Assert.Contains("FolderName=Win32Debug", prj)
        Assert.Contains("-cpph", ReadFile(dir, "qaout", "app_QACPP", "personalities", "cpph.via"))
        Assert.True(File.Exists(Path.Combine(dir, "qaout", "app_QACPP", "personalities", "app_Win32Debug_create.p_a")))
    End Sub

    <Fact>
    Public Sub UserAnalyserPersonality_WritesNoPersonality()
        Dim dir As String = Prepare("2010")
        ' With --ap, the project file points at the given personality and no .p_a is written
        ' anywhere under the output folder.
        Dim r As RunResult = Convert("2010", dir, "QAC --vc vcx/tool.vcxproj --ap mine.p_a")
        Assert.Equal(0, r.Code)
        Assert.Contains("AnalPers=" & Path.Combine(dir, "mine.p_a"), ReadFile(dir, "qaout", "tool_QAC", "tool_QAC.prj"))
        Assert.Empty(Directory.GetFiles(Path.Combine(dir, "qaout", "tool_QAC"), "*.p_a", SearchOption.AllDirectories))
    End Sub

    ' ---- the analyser personality from a project's compiler options (VCProjectProperties)

    <Fact>
    Public Sub Personality_KeepsIncludesAndDefinesOfTheCompilerOptions()
        Dim dir As String = Prepare("2008")
        Dim app As String = Path.Combine(dir, "sln", "app")
        ' An -i whose macro is empty, a missing -@ file, root-relative and share directories, C++ exceptions on.
        File.WriteAllText(Path.Combine(app, "opts.vcproj"), File.ReadAllText(Path.Combine(app, "app.vcproj")).Replace(
            "AdditionalIncludeDirectories=""..\lib\inc;.\include""",
            "AdditionalIncludeDirectories=""..\lib\inc;.\include;\\server\share\inc"" AdditionalOptions=""-i $(NoInc) -i extra -i \inc -@ missing.rsp /EHsc"""))
        ' --file comes before --vc here and the run still succeeds, even though the -@ file is
        ' missing.
        Dim r As RunResult = Convert("2008", dir, "QAC --file opts.p_a --cfg ""Debug|Win32"" --vc sln/app/opts.vcproj")
        Assert.Equal(0, r.Code)
        Dim pers As String = ReadFile(dir, "opts.p_a")
        Assert.Contains("-i """ & Path.Combine(app, "extra") & """", pers, StringComparison.OrdinalIgnoreCase)
        ' A root-relative \inc is expected exactly as Path.GetFullPath resolves it in the test
        ' process, not joined to the project folder.
        Assert.Contains("-i """ & Path.GetFullPath("\inc") & """", pers, StringComparison.OrdinalIgnoreCase)
        Assert.Contains("-i """ & Path.GetFullPath("\\server\share\inc") & """", pers, StringComparison.OrdinalIgnoreCase)
        ' /EHsc shows up in the personality as the _CPPUNWIND define.
        Assert.Contains("-d ""_CPPUNWIND""", pers)
    End Sub

    ' ---- VSProjectConverter: the project file's markers, its failure codes and the build selection

    <Fact>
    Public Sub SingleProject_ClosesOnlyTheSubProjectListItOpens()
        Dim dir As String = Prepare("2008")
        Assert.Equal(0, Convert("2008", dir, "QAC --vc sln/app/app.vcproj").Code)
        Dim prj As String = ReadFile(dir, "qaout", "app_QAC", "app_QAC.prj")
        ' Split counting as above: exactly one start marker and one end marker for a single
        ' project.
        Assert.Equal(1, prj.Split({"StartSubProjectMarker"}, StringSplitOptions.None).Length - 1)
        Assert.Equal(1, prj.Split({"EndSubProjectMarker"}, StringSplitOptions.None).Length - 1)
    End Sub

    <Fact>
    Public Sub ProjectFileDenied_Exit14_OutputPathTooLong_Exit15()
        Dim dir As String = Prepare("2008")
        ' A folder holds the project file's name, so writing it is denied.
        Directory.CreateDirectory(Path.Combine(dir, "out", "taken.prj"))
        ' A folder already holds the project file's name, so creating the file fails, giving 14.
        Assert.Equal(14, Convert("2008", dir, "QAC --vc sln/app/app.vcproj --op out --name taken.prj").Code)

        Dim vcproj As String = Path.Combine(dir, "sln", "lib", "lib.vcproj")
        ' A 300-character project name makes its output folder path too long, giving 15.
        File.WriteAllText(vcproj, File.ReadAllText(vcproj).Replace("Name=""lib""", "Name=""" & New String("l"c, 300) & """"))
        ' The project's output folder takes its name, among listed projects and in a solution folder.
        Assert.Equal(15, Convert("2008", dir, "QAC --vc sln/app/app.vcproj --vc sln/lib/lib.vcproj").Code)
        ' The same 15 comes through the solution, where lib lies in the Libs folder.
        Assert.Equal(15, Convert("2008", dir, "QAC --sln sln/samples.sln").Code)
    End Sub

    <Fact>
    Public Sub BuildPrj_BuildsOnlyTheProjectsTheSolutionBuilds()
        Dim dir As String = Prepare("2008")
        ' tool is built in no solution configuration.
        File.WriteAllLines(Path.Combine(dir, "sln", "nobuild.sln"),
                           File.ReadAllLines(Path.Combine(dir, "sln", "samples.sln")).Where(Function(l) Not l.Contains("4E03}.Debug|Win32.Build.0")))
        ' nobuild.sln drops the one Build.0 line named in the comment above, so that project is
        ' not built, while lib still is.
        Dim r As RunResult = Convert("2008", dir, "QAC --sln sln/nobuild.sln --buildprj")
        Assert.Equal(0, r.Code)
        Assert.Contains("[VS build] Debug|Win32 lib", r.Output)
        Assert.DoesNotContain("tool.vcxproj", r.Output)
    End Sub

End Class
