''' <summary>
''' The library's own rules: MySettings (the appSettings files every part reads and writes),
''' the active configuration of a project, Tokenizer (the -i/-d/-@ values of a compiler's
''' additional options) and VSProjectConverter called in the add-in's process.
''' </summary>
Public Class LibraryRulesTests

    ''' <summary>
    ''' MyGet returns Nothing and sets the flag when the file is missing, is not XML, or
    ''' DocumentName is empty, and when the key is absent. A stored empty string counts as found.
    ''' </summary>
    <Fact>
    Public Sub MySettings_MissingKeyOrFileGivesNothingAndFlag()
        Dim dir As String = NewDir()
        Dim file As String = Path.Combine(dir, "qavs.cfg")
        Dim settings As New VSCommonLib.MySettings()
        Dim notFound As Boolean = False

        settings.DocumentName = file
        Assert.Null(settings.MyGet("TBSrcExt.Text", notFound))
        Assert.True(notFound)
        ' The library reads the add-in version this way.
        Assert.Null(VSCommonLib.VsUtills.GetAddinVersion(file))

        ' MyPut creates the missing file. The lowercased key on the next lookup still finds the
        ' entry, so keys match without regard to case.
        settings.MyPut("TBSrcExt.Text", "")
        Assert.Equal("", settings.MyGet("tbsrcext.text", notFound))
        Assert.False(notFound)
        Assert.Null(settings.MyGet("TBHdrExt.Text", notFound))
        Assert.True(notFound)

        ' A file that cannot be parsed gives Nothing and the flag rather than an exception.
        IO.File.WriteAllText(file, "not xml")
        Assert.Null(settings.MyGet("TBSrcExt.Text", notFound))
        Assert.True(notFound)
        settings.DocumentName = ""
        ' The flag is reset first, so the assertion shows that the empty document name sets it.
        notFound = False
        Assert.Null(settings.MyGet("TBSrcExt.Text", notFound))
        Assert.True(notFound)
    End Sub

    ''' <summary>
    ''' Save_Config_Parameter returns an empty string on success. It updates an existing key in
    ''' place, adds a missing one and keeps other elements such as startup, without changing
    ''' DocumentName.
    ''' </summary>
    <Fact>
    Public Sub MySettings_WritesCreateAddOrUpdateOneKeyAndKeepTheRest()
        Dim dir As String = NewDir()
        Dim created As String = Path.Combine(dir, "App.vcxproj.QACsettings")
        Dim config As String = Path.Combine(dir, "QAVSConfig.exe.config")
        IO.File.WriteAllText(config, "<?xml version=""1.0"" encoding=""utf-8""?><configuration><startup /><appSettings>" &
                             "<add key=""CBDiagMode.Checked"" value=""False"" /><add key=""ProductForHeaders.Text"" value=""QAC"" /></appSettings></configuration>")
        Dim settings As New VSCommonLib.MySettings()
        settings.DocumentName = created

        settings.MyPut("set", "set")
        Assert.Equal("set", settings.MyGet("set"))

        Assert.Equal("", settings.Save_Config_Parameter("ProductForHeaders.Text", "QACPP", config))
        ' A Boolean value is stored as its text, True.
        Assert.Equal("", settings.Save_Config_Parameter("CBAnalyseAll.Checked", True, config))
        Assert.Equal(created, settings.DocumentName)
        Dim doc = System.Xml.Linq.XDocument.Load(config)
        Assert.NotNull(doc.Root.Element("startup"))
        Dim values = doc.Root.Element("appSettings").Elements("add").ToDictionary(Function(a) a.@key, Function(a) a.@value)
        ' There are three entries: one kept, one updated and one added, with no duplicate of the
        ' updated key.
        Assert.Equal(3, values.Count)
        Assert.Equal("False", values("CBDiagMode.Checked"))
        Assert.Equal("QACPP", values("ProductForHeaders.Text"))
        Assert.Equal("True", values("CBAnalyseAll.Checked"))
    End Sub

    ''' <summary>
    ''' Writing into a folder that does not exist gives a non-empty error text and does not create
    ''' the folder.
    ''' </summary>
    <Fact>
    Public Sub MySettings_MissingFolderGivesErrorText()
        Dim folder As String = Path.Combine(NewDir(), "bin")
        Dim settings As New VSCommonLib.MySettings()

        Assert.NotEmpty(settings.Save_Config_Parameter("QACPath", "", Path.Combine(folder, "QAVSAddin.ini")))
        Assert.False(Directory.Exists(folder))
    End Sub

    ''' <summary>
    ''' GetActiveProjConfig answers for the project given by path, not the selected one. With the
    ''' edited solution, lib's Debug maps to Release, so the result is Release and Win32. After
    ''' UpdateActiveConfigAppSettings stores it, IsSameActiveConfiguration reports no change.
    ''' </summary>
    <Fact>
    Public Sub ActiveConfiguration_OfTheNamedProjectAndStoredAsCompared()
        Dim dir As String = NewDir()
        FileIO.FileSystem.CopyDirectory(DataDir, dir)
        Dim sln As String = Path.Combine(dir, "sln", "samples.sln")
        ' The solution's Debug configuration builds lib in Release.
        File.WriteAllText(sln, File.ReadAllText(sln).Replace("4E02}.Debug|Win32.ActiveCfg = Debug|Win32", "4E02}.Debug|Win32.ActiveCfg = Release|Win32"))
        ' dteAddin is a shared field, so it is cleared at the end.
        Dim dte As New EnvDTE80.DTE2008()
        dte.Solution.Open(sln)
        ' The user selected app and asks for lib.
        dte.SelectedItems.Select(dte.Solution.Projects.Item(1))
        VSCommonLib.VsUtills.dteAddin = dte

        Assert.Equal(New Object() {"Release", "Win32"}, VSCommonLib.VsUtills.GetActiveProjConfig(Path.Combine(dir, "sln", "lib", "lib.vcproj")).ToArray())
        VSCommonLib.VsUtills.UpdateActiveConfigAppSettings()
        Assert.True(VSCommonLib.VsUtills.IsSameActiveConfiguration())
        VSCommonLib.VsUtills.dteAddin = Nothing
    End Sub

    ''' <summary>
    ''' Values are returned in order with quotes stripped. The -@ file's values come after the
    ''' inline ones.
    ''' </summary>
    <Fact>
    Public Sub Tokenizer_GivesEveryOccurrenceWithoutQuotes()
        Dim dir As String = NewDir()
        Dim via As String = Path.Combine(dir, "more opts.via")
        IO.File.WriteAllText(via, "-i fromfile" & vbLf & "-d SKIPPED")
        Dim props As New VSCommonLib.VCProjectProperties(Nothing)

        ' For -i the result is inc, then C:\My Inc (space kept, quotes removed), then fromfile
        ' from the via file. The joined form -idir is not taken, and SKIPPED belongs to -d.
        Dim found = props.ExtractAdditionalOptions("/O2 -i inc -d X -i ""C:\My Inc"" -idir -@ """ & via & """", "-i")
        Assert.Equal(New String() {"inc", "C:\My Inc", "fromfile"}, found.Cast(Of String)().ToArray())
        ' Neither /DX nor upper-case -D counts as -d. A flag with no following value gives
        ' nothing.
        Assert.Empty(props.ExtractAdditionalOptions("/O2 /DX -D Y", "-d"))
        Assert.Empty(New VSCommonLib.Tokenizer("-i").Values("-i"))
    End Sub

    ''' <summary>
    ''' With a configuration name lib.vcproj does not match, CreateQAProject returns 2.
    ''' </summary>
    <Fact>
    Public Sub CreateQAProject_NoMatchingConfiguration_ClosesTheProjectFile()
        Dim dir As String = NewDir()
        FileIO.FileSystem.CopyDirectory(DataDir, dir)
        Dim name As String = Path.Combine(dir, "lib.prj")
        Dim conv As New VSCommonLib.VSProjectConverter("QAC", "a.p_a", "c.p_c", "m.p_s", True, dir & "\", False, ".c",
            New ArrayList From {Path.Combine(dir, "sln", "lib", "lib.vcproj")}, New ArrayList, "", "", "Profile", New ArrayList, "", "",
            False, False, False, False, "", name, "", Nothing)
        ' The exclusive open succeeds only if the converter has released lib.prj.
        Assert.Equal(2, conv.CreateQAProject())
        ' An add-in that converts again in the same process opens the file anew.
        IO.File.Open(name, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
    End Sub

End Class
