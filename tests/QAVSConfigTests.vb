''' <summary>
''' The settings dialog QAVSConfig.exe, run as a user runs it: the built
''' program under mono on the X display of the test run (xvfb-run), from a copy of the add-in install
''' (out/bin, qac, qacpp) with the analyser stand-in registered for the run (stubs/analyser/register.sh)
''' in a registry and HOME of its own, and the user profile as SetUserProfile lays it out on a first
''' run. xdotool clicks and keys reach the dialog's own handlers. The checks read the files the dialog
''' wrote, the texts of its windows (X window names), and mono's call trace of the message boxes, the
''' list and combo box items and Process.Start (mono --trace).
''' </summary>
Public Class QAVSConfigTests
    Implements IDisposable

    Private ReadOnly dir As String = NewDir()
    Private ReadOnly addin As String = Path.Combine(dir, "addin")
    Private ReadOnly qa As String = Path.Combine(dir, "qa")
    Private ReadOnly qa75 As String = Path.Combine(dir, "qa75")
    Private ReadOnly home As String = Path.Combine(dir, "home")
    ' <Documents>\ELRIFEN\<ProductName>\ for Visual Studio 2008 (the library's resource prodName08).
    Private ReadOnly user As String = Path.Combine(home, "ELRIFEN", "QAVS2008")
    Private dialog As Process
    Private ReadOnly trace As New Text.StringBuilder()
    Private answered As Integer = 0

    ''' <summary>A second QAC version (7.5, in its own folder) beside the stand-in's 8.2, for the version box.</summary>
    Public Sub New()
        For Each part As String In {"bin", "qac", "qacpp"}
            FileIO.FileSystem.CopyDirectory(Path.Combine(BinDir, "..", part), Path.Combine(addin, part))
        Next
        Run("bash", """" & Path.Combine(RootDir, "stubs", "analyser", "register.sh") & """ """ & qa & """ """ & addin & """")
        Directory.CreateDirectory(Path.Combine(qa75, "personalities"))
        File.WriteAllText(Path.Combine(qa75, "personalities", "qaccmp08.p_c"), "-i """ & qa75 & "/include"" " & vbLf & "-d ""OLD75""" & vbLf)
        Dim key As String = Path.Combine(dir, "registry", "LocalMachine", "software", "elrifen", "qac", "7.5")
        Directory.CreateDirectory(key)
        File.WriteAllText(Path.Combine(key, "values.xml"), "<values>" & vbLf & "<value name=""Path""" & vbLf & "type=""string"">" & qa75 & "</value>" & vbLf & "</values>")
        ' SetUserProfile's first run: the init file and the dialog's config into bin\, the product folders.
        Directory.CreateDirectory(Path.Combine(user, "bin"))
        For Each name As String In {"QAVSAddin.ini", "QAVSConfig.exe.config"}
            File.Copy(Path.Combine(addin, "bin", name), Path.Combine(user, "bin", name))
        Next
        FileIO.FileSystem.CopyDirectory(Path.Combine(addin, "qac"), Path.Combine(user, "QAC"))
        FileIO.FileSystem.CopyDirectory(Path.Combine(addin, "qacpp"), Path.Combine(user, "QACPP"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If dialog IsNot Nothing AndAlso Not dialog.HasExited Then dialog.Kill()
    End Sub

    Private Sub Run(ByVal program As String, ByVal args As String)
        TestSupport.Start(program, args, dir, New Dictionary(Of String, String) From {{"HOME", home}, {"MONO_REGISTRY_PATH", Path.Combine(dir, "registry")}})
    End Sub

    ''' <summary>Starts the dialog with these arguments ({addin} stands for the add-in install).</summary>
    Private Sub Start(ByVal args As String)
        Dim info As New ProcessStartInfo("mono", "--trace=M:System.Windows.Forms.MessageBox:Show,M:ObjectCollection:Add,M:System.Diagnostics.Process:Start """ &
                                         Path.Combine(addin, "bin", "QAVSConfig.exe") & """ " & args.Replace("{addin}", """" & addin & """"))
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.WorkingDirectory = dir
        info.EnvironmentVariables("HOME") = home
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = Path.Combine(dir, "registry")
        info.EnvironmentVariables("PATH") = Path.Combine(RootDir, "stubs", "wordpad") & ":" & Environment.GetEnvironmentVariable("PATH")
        dialog = Process.Start(info)
        AddHandler dialog.OutputDataReceived, Sub(s, e)
                                                  SyncLock trace
                                                      trace.Append(e.Data).Append(vbLf)
                                                  End SyncLock
                                              End Sub
        dialog.BeginOutputReadLine()
    End Sub

    Private Function Traced() As String
        SyncLock trace
            Return trace.ToString()
        End SyncLock
    End Function

    ''' <summary>The texts the dialog added to its list boxes (or combo box), in order; the trace does not tell the two lists apart.</summary>
    Private Function Items(ByVal box As String) As List(Of String)
        Return (From m As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(Traced(), "ENTER: System\.Windows\.Forms\." & box & "/ObjectCollection:Add \(object\)\(this:[^\]]*\], \[STRING:0x[0-9a-f]+:(.*?)\]\)")
                Select m.Groups(1).Value).ToList()
    End Function

    Private Shared Function X(ByVal args As String) As String
        Return TestSupport.Start("xdotool", args, Path.GetTempPath(), New Dictionary(Of String, String)).Output.Trim()
    End Function

    ''' <summary>The id of the shown window with exactly this name, or Nothing.</summary>
    Private Shared Function Shown(ByVal name As String) As String
        Dim pattern As String = "^" & Text.RegularExpressions.Regex.Replace(name, "[.^$*+?()\[\]{}|\\]", "\$0") & "$"
        ' Mono splits a command line as a shell does: inside quotes a backslash escapes a backslash.
        Return X("search --onlyvisible --name """ & pattern.Replace("\", "\\") & """").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault()
    End Function

    Private Function WaitWindow(ByVal name As String) As String
        For i As Integer = 1 To 120
            Dim id As String = Shown(name)
            If id IsNot Nothing Then Return id
            Threading.Thread.Sleep(500)
        Next
        Throw New TimeoutException("no window " & name & vbLf & Traced())
    End Function

    Private Sub WaitGone(ByVal name As String)
        For i As Integer = 1 To 60
            If Shown(name) Is Nothing Then Return
            Threading.Thread.Sleep(500)
        Next
        Throw New TimeoutException("window stays " & name)
    End Sub

    ''' <summary>Clicks at x, y of a window, again until a window with the name shows (a click can go to focus only).</summary>
    Private Sub Click(ByVal window As String, ByVal x_ As Integer, ByVal y As Integer, Optional ByVal until As String = Nothing)
        For i As Integer = 1 To 5
            X("mousemove --window " & window & " " & x_ & " " & y & " click 1")
            Threading.Thread.Sleep(700)
            If until Is Nothing OrElse Shown(until) IsNot Nothing Then Return
        Next
        Throw New TimeoutException("no window " & until)
    End Sub

    Private Sub Press(ByVal button As String)
        Click(WaitWindow(button), 10, 10)
    End Sub

    ''' <summary>Types into a file dialog and confirms.</summary>
    Private Sub ChooseFile(ByVal title As String, ByVal name As String)
        X("windowfocus " & WaitWindow(title))
        X("type --delay 20 """ & name & """")
        X("key Return")
        WaitGone(title)
    End Sub

    ''' <summary>Waits for the next message box, answers it with Return and gives its text.</summary>
    Private Function Answer() As String
        Dim box As Text.RegularExpressions.Match = Nothing
        For i As Integer = 1 To 120
            Dim shows As Text.RegularExpressions.MatchCollection = Text.RegularExpressions.Regex.Matches(Traced(), "ENTER: System\.Windows\.Forms\.MessageBox:Show \([^)]*\)\(\[STRING:0x[0-9a-f]+:(.*?)\], \[STRING:0x[0-9a-f]+:(.*?)\]", Text.RegularExpressions.RegexOptions.Singleline)
            If shows.Count > answered Then box = shows(answered) : Exit For
            Threading.Thread.Sleep(500)
        Next
        Assert.True(box IsNot Nothing, "no message box" & vbLf & Traced())
        Dim window As String = WaitWindow(box.Groups(2).Value)
        answered += 1
        For i As Integer = 1 To 20
            X("windowfocus " & window)
            X("key Return")
            Threading.Thread.Sleep(500)
            If Text.RegularExpressions.Regex.Matches(Traced(), "LEAVE: System\.Windows\.Forms\.MessageBox:Show").Count >= answered Then Return box.Groups(1).Value
        Next
        Throw New TimeoutException("message box stays: " & box.Groups(1).Value)
    End Function

    Private Sub WaitExit()
        Assert.True(dialog.WaitForExit(30000), "the dialog did not close")
    End Sub

    Private Shared Function Setting(ByVal file As String, ByVal key As String) As String
        Dim settings As New VSCommonLib.MySettings()
        settings.DocumentName = file
        Return settings.MyGet(key)
    End Function

    <Theory>
    <InlineData("QAC", "QA C", "qaccmp08.p_c", "8.2")>
    <InlineData("QAC++", "QA C++", "qacppcmp08.p_c", "3.1")>
    Public Sub Load_FillsTheTabsFromQavsCfgPersonalityAndRegistry(ByVal product As String, ByVal name As String, ByVal personality As String, ByVal version As String)
        Dim folder As String = If(product = "QAC", "QAC", "QACPP")
        Dim cfg As String = Path.Combine(user, folder, "qavs.cfg")
        Dim compiler As String = Path.Combine(qa, "personalities", personality)
        If product = "QAC++" Then
            ' The QAC++ forms: -si/-systeminclude, -sd/-systemdefine, unquoted -sdX, but not -sdep.
            File.AppendAllText(compiler, "-systeminclude ""/Sys/Inc""" & vbLf & "-systemdefine ""_Sys=1""" & vbLf & "-sd_cplusplus" & vbLf & "-sdep ""dep.h""" & vbLf)
        End If
        Start(product & " 2008 --cfg ""Debug|Win32"" --path {addin}")

        ' The title is the file's ConfigurationQA.Text.
        Dim form As String = WaitWindow(Setting(cfg, "ConfigurationQA.Text"))
        Dim include As String = (qa & "/include").ToLowerInvariant()
        If product = "QAC" Then
            Assert.Equal({include, "_WIN32", "_MSC_VER=1500"}, Items("ListBox"))
            Assert.Equal({"7.5", "8.2"}, Items("ComboBox").OrderBy(Function(v) v))
        Else
            Assert.Equal({include, "_WIN32", "_MSC_VER=1500", "/sys/inc", "_SYS=1", "_cplusplus"}, Items("ListBox"))
            Assert.Equal({"3.1"}, Items("ComboBox"))
        End If
        ' The derived compiler personality is written back into qavs.cfg and marked as set.
        Assert.Equal(qa & "\personalities\" & personality, Setting(cfg, "TBCompiler.Text"))
        Assert.Equal("set", Setting(cfg, "set"))

        Click(form, 130, 23, "Analyse Header Files")
        Assert.NotNull(Shown("Analyse All with " & product))
        Assert.Equal(product = "QAC++", Shown("Hide Macro Warnings") IsNot Nothing)
        ' Versions from 8.0 (QAC) and 3.0 (QAC++) on have no HTML browser choice.
        Assert.Null(Shown("Messages in HTML Browser"))

        Click(form, 208, 23, name & " " & version)
        Assert.NotNull(Shown(name & " Version"))
        Assert.NotNull(Shown(qa & "\"))
    End Sub

    <Fact>
    Public Sub Ok_SavesTheProjectFileAndProductWideChoicesAndTheVersion()
        Dim project As String = Path.Combine(dir, "proj")
        ' Named as the converter names them.
        Dim pcf As String = Path.Combine(project, "App.vcproj.QACsettings")
        Dim other As String = Path.Combine(project, "App.vcproj.QACPPsettings")
        Dim settings As New VSCommonLib.MySettings()
        Directory.CreateDirectory(project)
        For Each entry As String() In {({"ConfigurationQA.Text", "App - QA C"}), ({"TBCompiler.Text", ""}), ({"set", ""}),
                                      ({"TBSrcExt.Text", ".c;.i"}), ({"CBAnalyseHdr.Checked", "True"})}
            settings.Save_Config_Parameter(entry(0), entry(1), pcf)
        Next
        settings.Save_Config_Parameter("CBAnalyseHdr.Checked", "True", other)
        settings.Save_Config_Parameter("CBAnalyseAll.Checked", "True", other)
        Start("QAC 2008 --pcf """ & pcf & """ --cfg ""Debug|Win32"" --path {addin}")

        Dim form As String = WaitWindow("App - QA C")
        Click(form, 130, 23, "Analyse Header Files")
        Click(form, 38, 216)                                   ' Analyse All
        Click(form, 208, 23, "QA C 8.2")
        Click(form, 170, 76)                                   ' the version box
        For i As Integer = 1 To 3
            If Shown("QA C 7.5") IsNot Nothing Then Exit For
            X("key Down")
            Threading.Thread.Sleep(700)
        Next
        Assert.NotNull(Shown("QA C 7.5"))
        Assert.NotNull(Shown(qa75 & "\"))
        Click(form, 130, 23, "Messages in HTML Browser")        ' shown again below version 8.0
        Press("OK")
        WaitExit()

        ' The project file has every option, its own and those taken from qavs.cfg; qavs.cfg is its copy.
        Assert.Equal(".c;.i", Setting(pcf, "TBSrcExt.Text"))
        Assert.Equal(".h", Setting(pcf, "TBHdrExt.Text"))
        Assert.Equal(qa & "\personalities\qaccmp08.p_c", Setting(pcf, "TBCompiler.Text"))
        Assert.Equal("True", Setting(pcf, "CBAnalyseAll.Checked"))
        For Each key As String In {"TBMessage.Text", "TBOutputPath.Text", "RBHtml.Checked", "RBMsgBrw.Checked", "RBMsgVS.Checked", "CBDiagMode.Checked",
                                  "CBHdrWarning.Checked", "CBCMA.Checked", "CBInclHst.Checked", "HMWarnings.Checked", "CBAddOpt.Checked",
                                  "CBRepOutput.Checked", "CBCompile.Checked", "CBBuildProject.Checked", "CBAnalyseHdr.Checked", "TBAdditionalVia.Text", "set"}
            Assert.NotNull(Setting(pcf, key))
        Next
        Assert.Equal(File.ReadAllText(pcf), File.ReadAllText(Path.Combine(user, "QAC", "qavs.cfg")))
        ' Headers and analyse-all go to QAC product-wide, and the QAC++ sibling gives them up.
        Dim config As String = Path.Combine(user, "bin", "QAVSConfig.exe.config")
        Assert.Equal("QAC", Setting(config, "ProductForHeaders.Text"))
        Assert.Equal("QAC", Setting(config, "ProductForAnalyseAll.Text"))
        Assert.Equal("False", Setting(config, "CBDiagMode.Checked"))
        Assert.Equal("False", Setting(other, "CBAnalyseHdr.Checked"))
        Assert.Equal("False", Setting(other, "CBAnalyseAll.Checked"))
        ' The version switch goes into the user's and the install's init file (--path), nowhere else.
        For Each ini As String In {Path.Combine(user, "bin", "QAVSAddin.ini"), Path.Combine(addin, "bin", "QAVSAddin.ini")}
            Assert.Equal("7.5", Setting(ini, "QACVersion"))
            Assert.Equal(qa75 & "\", Setting(ini, "QACPath"))
        Next
        Assert.False(Directory.Exists(Path.Combine(project, "bin")))
    End Sub

    <Fact>
    Public Sub Cancel_ClosesWithoutSaving()
        Dim cfg As String = Path.Combine(user, "QACPP", "qavs.cfg")
        Dim config As String = Path.Combine(user, "bin", "QAVSConfig.exe.config")
        Dim before As String = File.ReadAllText(config)
        Start("QACPP 2008 --cfg ""Debug|Win32"" --path {addin}")

        Dim form As String = WaitWindow("QA C++ Configuration")
        Click(form, 130, 23, "Analyse Header Files")
        Click(form, 38, 186)                                   ' Analyse Header Files
        Press("Cancel")
        WaitExit()

        Assert.Equal("False", Setting(cfg, "CBAnalyseHdr.Checked"))
        Assert.Equal(before, File.ReadAllText(config))
    End Sub

    <Fact>
    Public Sub BrowseButtonsAndHelp_ChangeTheFields()
        File.WriteAllText(Path.Combine(qa, "personalities", "std.p_s"), "")
        File.WriteAllText(Path.Combine(user, "QAC", "extra.via"), "")
        Start("QAC 2008 --cfg ""Debug|Win32"" --path {addin}")

        Dim form As String = WaitWindow("QA C Configuration")
        Click(form, 280, 82, "Select a Compiler Personality file")
        ChooseFile("Select a Compiler Personality file", Path.Combine(qa75, "personalities", "qaccmp08.p_c"))
        Click(form, 280, 132, "Select a Message Personality file")
        ChooseFile("Select a Message Personality file", Path.Combine(qa, "personalities", "std.p_s"))
        ' Starts in the user's QAC folder, so the bare name is found there.
        Click(form, 280, 184, "Select an Additional Options File")
        ChooseFile("Select an Additional Options File", "extra.via")
        Click(form, 280, 256, "Browse For Folder")
        Dim browser As String = WaitWindow("Browse For Folder")
        Click(browser, 100, 87)                                 ' Personal (HOME)
        Click(browser, 175, 296)                                ' OK
        WaitGone("Browse For Folder")
        ' The personality chosen refills the lists.
        Assert.Contains((qa75 & "/include").ToLowerInvariant(), Items("ListBox"))
        Assert.Contains("OLD75", Items("ListBox"))

        Press("Help")
        Answer()                                                ' mono cannot open documents: "Wrong Product Path argument!"
        Assert.Matches("Process:Start \(string\)\(\[STRING:0x[0-9a-f]+:""" & Text.RegularExpressions.Regex.Escape(addin & "\QAVS2008_UserGuide.pdf") & """\]\)", Traced())
        Press("OK")
        WaitExit()

        Dim cfg As String = Path.Combine(user, "QAC", "qavs.cfg")
        Assert.Equal(Path.Combine(qa75, "personalities", "qaccmp08.p_c"), Setting(cfg, "TBCompiler.Text"))
        Assert.Equal(Path.Combine(qa, "personalities", "std.p_s"), Setting(cfg, "TBMessage.Text"))
        Assert.Equal(Path.Combine(user, "QAC", "extra.via"), Setting(cfg, "TBAdditionalVia.Text").Replace("\", "/"))
        Assert.Equal(home, Setting(cfg, "TBOutputPath.Text"))
    End Sub

    <Theory>
    <InlineData("", "Usage: ConfigurationQA <product>")>
    <InlineData("QAZ 2008 --path {addin}", "Incorrect product name")>
    <InlineData("QAC 2008 --cfg ""Debug|Win32""", "--path option missing!")>
    <InlineData("QAC 2008 --path {addin}", "Cannot find the installtion path for QAC")>
    Public Sub ArgumentErrors_ShowTheirMessageAndClose(ByVal args As String, ByVal message As String)
        Dim ini As String = Path.Combine(user, "bin", "QAVSAddin.ini")
        Dim cfg As String = Path.Combine(user, "QAC", "qavs.cfg")
        Dim before As String = File.ReadAllText(cfg)
        Dim settings As New VSCommonLib.MySettings()
        If message.StartsWith("Cannot find") Then settings.Save_Config_Parameter("QACPath", Path.Combine(dir, "gone"), ini)
        Start(args)

        Assert.StartsWith(message, Answer())
        WaitExit()
        Assert.Equal(before, File.ReadAllText(cfg))
        If message.StartsWith("Cannot find") Then Assert.Equal("", Setting(ini, "QACPath"))
    End Sub

    <Fact>
    Public Sub EditButton_ShowsTheCompilerPersonalityInTheEditor()
        Start("QAC 2008 --cfg ""Debug|Win32"" --path {addin}")

        Click(WaitWindow("QA C Configuration"), 339, 82)        ' the compiler personality's edit button
        Dim shown As String = "[WordPad] " & qa & "/personalities/qaccmp08.p_c"
        For i As Integer = 1 To 20
            If Traced().Contains(shown) Then Exit For
            Threading.Thread.Sleep(500)
        Next
        Assert.Contains(shown, Traced())
        Press("Cancel")
        WaitExit()
    End Sub

End Class
