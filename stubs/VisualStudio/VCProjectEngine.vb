' Stand-in for Visual Studio's automation model (the VC project engine, Microsoft.VisualStudio.VCProjectEngine):
' not Visual Studio. Plain .NET classes that read a .vcproj (VS2005/2008 XML) or a .vcxproj (VS2010 MSBuild XML,
' with its .filters file) and offer only the members the code calls.
Namespace Microsoft.VisualStudio.VCProjectEngine

#Region "Enums: the members the code names; other values come from the files as numbers"
    Public Enum basicRuntimeCheckOption
        runtimeBasicCheckNone = 0
    End Enum

    Public Enum charSet
        charSetUnicode = 1
        charSetMBCS = 2
    End Enum

    Public Enum CompileAsOptions
        compileAsDefault = 0
        compileAsC = 1
        compileAsCPlusPlus = 2
    End Enum

    Public Enum ConfigurationTypes
        typeUnknown = 0
        typeGeneric = 10
    End Enum

    Public Enum eFileType
        eFileTypeCppHeader = 2
    End Enum

    Public Enum enhancedInstructionSetType
        isStreamingSIMDExtensions = 1
        isStreamingSIMD2Extensions = 2
    End Enum

    Public Enum pchOption
        pchNone = 0
        pchCreateUsingSpecific = 1
        pchUseUsingSpecific = 2
    End Enum

    Public Enum runtimeLibraryOption
        rtMultiThreaded = 0
        rtMultiThreadedDebug = 1
        rtMultiThreadedDLL = 2
        rtMultiThreadedDebugDLL = 3
    End Enum

    Public Enum useOfATL
        useATLStatic = 1
        useATLDynamic = 2
    End Enum

    Public Enum useOfMfc
        useMfcDynamic = 2
    End Enum
#End Region

    ''' <summary>
    ''' Reading helpers. A .vcproj stores a choice as a number, a .vcxproj as a name; the names are
    ''' passed in value order.
    ''' </summary>
    Friend Module Setting
        Friend Function Number(value As String, ParamArray names As String()) As Integer
            Dim i As Integer = Array.FindIndex(names, Function(n) n.Equals(value.Trim(), StringComparison.OrdinalIgnoreCase))
            If i < 0 Then Integer.TryParse(value, i)
            Return i
        End Function

        Friend Function Flag(value As String) As Boolean
            Return value.Trim().Equals("true", StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>Drops the .vcxproj "%(Name)" markers that inherit the parent value.</summary>
        Friend Function NoInherit(value As String) As String
            Return Regex.Replace(value, ";?%\([^)]*\)", "").Trim()
        End Function

        Friend Function Children(e As XElement, name As String) As IEnumerable(Of XElement)
            Return e.Elements().Where(Function(c) c.Name.LocalName = name)
        End Function

        Friend Function Attr(e As XElement, name As String) As String
            Dim a As XAttribute = e.Attribute(name)
            Return If(a Is Nothing, "", a.Value)
        End Function

        Friend Function Lookup(settings As Dictionary(Of String, String), name As String) As String
            Dim found As String = Nothing
            Return If(settings.TryGetValue(name, found), found, "")
        End Function

        ''' <summary>Project files hold Windows paths relative to their own folder.</summary>
        Friend Function Resolve(folder As String, relative As String) As String
            Return Path.GetFullPath(Path.Combine(folder, relative.Replace("\"c, Path.DirectorySeparatorChar)))
        End Function

        Friend Function ReadXml(file As String) As XElement
            ' Parsed from text, so the "Windows-1252" declaration of .vcproj files needs no code page.
            Return XDocument.Parse(IO.File.ReadAllText(file)).Root
        End Function
    End Module

    ''' <summary>An object that takes one setting of a project file by its .vcproj or .vcxproj name.</summary>
    Friend Interface ISettings
        Sub Apply(name As String, value As String)
    End Interface

    Public Interface IVCCollection
        Inherits IEnumerable
        Function Item(Index As Object) As Object
        ReadOnly Property Count As Integer
    End Interface

    ''' <summary>
    ''' Item takes a 1-based index or a name (any case; "Debug" also finds "Debug|Win32"), and gives
    ''' Nothing for a missing or Nothing key.
    ''' </summary>
    Friend Class VCCollection
        Implements IVCCollection

        Private ReadOnly names As New List(Of String)
        Private ReadOnly values As New List(Of Object)

        Friend Sub Add(name As String, value As Object)
            names.Add(name)
            values.Add(value)
        End Sub

        Public Function Item(Index As Object) As Object Implements IVCCollection.Item
            Dim i As Integer = -1
            If TypeOf Index Is String Then
                Dim key As String = CStr(Index)
                i = names.FindIndex(Function(n) n.Equals(key, StringComparison.OrdinalIgnoreCase))
                If i < 0 Then i = names.FindIndex(Function(n) n.Split("|"c)(0).Equals(key, StringComparison.OrdinalIgnoreCase))
            ElseIf Index IsNot Nothing Then
                i = CInt(Index) - 1
            End If
            Return If(i >= 0 AndAlso i < values.Count, values(i), Nothing)
        End Function

        Public ReadOnly Property Count As Integer Implements IVCCollection.Count
            Get
                Return values.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return values.GetEnumerator()
        End Function
    End Class

    Public Interface VCProjectEngine
        Function LoadProject(projectName As String) As Object
    End Interface

    <ProgId("VisualStudio.VCProjectEngine.8.0")>
    Public Class VCProjectEngineObject
        Implements VCProjectEngine

        ''' <summary>Reads the project file; a missing or unreadable file throws.</summary>
        Public Function LoadProject(projectName As String) As Object Implements VCProjectEngine.LoadProject
            Return VCProject.Load(projectName, Nothing)
        End Function
    End Class

    <ProgId("VisualStudio.VCProjectEngine.9.0")>
    Public Class VCProjectEngineObject2008
        Inherits VCProjectEngineObject
    End Class

    <ProgId("VisualStudio.VCProjectEngine.10.0")>
    Public Class VCProjectEngineObject2010
        Inherits VCProjectEngineObject
    End Class

    Public MustInherit Class VCProjectItem
        Friend ReadOnly FileList As New VCCollection
        Friend ReadOnly FilterList As New VCCollection
        Friend ReadOnly ItemList As New VCCollection

        Friend Sub New(kind As String, itemName As String)
            Me.Kind = kind
            Me.ItemName = itemName
        End Sub

        ''' <summary>"VCProject", "VCFilter" or "VCFile".</summary>
        Public ReadOnly Property Kind As String
        Public ReadOnly Property ItemName As String
    End Class

    Public Class VCProject
        Inherits VCProjectItem

        Friend ReadOnly ConfigList As New VCCollection
        Friend ReadOnly PlatformList As New VCCollection
        Friend ReadOnly SolutionDirectory As String
        ''' <summary>The EnvDTE.Project when the project was opened through a solution.</summary>
        Friend DteProject As Object

        Private Shared ReadOnly NotFiles As String() = {"ProjectConfiguration", "ProjectReference", "Reference"}

        Private Sub New(file As String, name As String, solutionDir As String)
            MyBase.New("VCProject", name)
            Me.Name = name
            ProjectFile = file
            ProjectDirectory = Path.GetDirectoryName(file) & Path.DirectorySeparatorChar
            SolutionDirectory = If(solutionDir, Path.GetDirectoryName(file)).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        End Sub

        ''' <summary>Reads a .vcproj or .vcxproj; solutionDir is Nothing outside a solution.</summary>
        Friend Shared Function Load(projectFile As String, solutionDir As String) As VCProject
            Dim file As String = Path.GetFullPath(projectFile.Replace("\"c, Path.DirectorySeparatorChar))
            Dim root As XElement = ReadXml(file)
            Dim isVcproj As Boolean = root.Name.LocalName = "VisualStudioProject"
            If Not isVcproj AndAlso root.Name.LocalName <> "Project" Then Throw New InvalidDataException(file & " is not a VC project file.")
            ' A .vcproj names itself; a .vcxproj may set ProjectName, else the file name is used.
            Dim named As XElement = root.Descendants().FirstOrDefault(Function(e) e.Name.LocalName = "ProjectName")
            Dim name As String = If(isVcproj, Attr(root, "Name"), If(named Is Nothing, "", named.Value))
            If name = "" Then name = Path.GetFileNameWithoutExtension(file)
            Dim prj As New VCProject(file, name, solutionDir)
            If isVcproj Then prj.ReadVcproj(root) Else prj.ReadVcxproj(root)
            Return prj
        End Function

        Public ReadOnly Property Name As String
        Public ReadOnly Property ProjectFile As String
        Public ReadOnly Property ProjectDirectory As String

        Public ReadOnly Property Configurations As Object
            Get
                Return ConfigList
            End Get
        End Property

        Public ReadOnly Property Platforms As Object
            Get
                Return PlatformList
            End Get
        End Property

        ''' <summary>Every file of the project, whatever filter holds it.</summary>
        Public ReadOnly Property Files As Object
            Get
                Return FileList
            End Get
        End Property

        ''' <summary>The top-level filters.</summary>
        Public ReadOnly Property Filters As Object
            Get
                Return FilterList
            End Get
        End Property

        ''' <summary>The top-level filters and files.</summary>
        Public ReadOnly Property Items As Object
            Get
                Return ItemList
            End Get
        End Property

        Public ReadOnly Property [Object] As Object
            Get
                Return DteProject
            End Get
        End Property

        Private Sub ReadVcproj(root As XElement)
            Dim declared As New List(Of String)
            For Each platforms As XElement In Children(root, "Platforms")
                declared.AddRange(Children(platforms, "Platform").Select(Function(p) Attr(p, "Name")))
            Next
            For Each configs As XElement In Children(root, "Configurations")
                For Each c As XElement In Children(configs, "Configuration")
                    Dim cfg As New VCConfiguration(Me, Attr(c, "Name"))
                    ' VS2005/2008 defaults, replaced by the attributes when given
                    cfg.Apply("ConfigurationType", "Application")
                    cfg.Apply("OutputDirectory", "$(SolutionDir)$(ConfigurationName)")
                    cfg.Apply("IntermediateDirectory", "$(ConfigurationName)")
                    For Each a As XAttribute In c.Attributes()
                        cfg.Apply(a.Name.LocalName, a.Value)
                    Next
                    For Each t As XElement In Children(c, "Tool")
                        Dim tool As ISettings = cfg.Tool(Attr(t, "Name"))
                        If tool IsNot Nothing Then
                            For Each a As XAttribute In t.Attributes()
                                tool.Apply(a.Name.LocalName, a.Value)
                            Next
                        End If
                    Next
                    cfg.AddSheets(cfg, cfg.Inherited, ProjectDirectory, 0)
                    ConfigList.Add(cfg.Name, cfg)
                Next
            Next
            AddPlatforms(declared)
            For Each files As XElement In Children(root, "Files")
                ReadVcprojFiles(files, Me, Nothing)
            Next
        End Sub

        Private Sub ReadVcprojFiles(parent As XElement, container As VCProjectItem, filter As VCFilter)
            For Each e As XElement In parent.Elements()
                If e.Name.LocalName = "Filter" Then
                    Dim child As New VCFilter(Attr(e, "Name"), filter)
                    container.FilterList.Add(child.Name, child)
                    container.ItemList.Add(child.Name, child)
                    ReadVcprojFiles(e, child, child)
                ElseIf e.Name.LocalName = "File" Then
                    Dim file As VCFile = AddFile(container, Attr(e, "RelativePath"))
                    For Each cfg As VCConfiguration In ConfigList
                        Dim fc As XElement = Children(e, "FileConfiguration").FirstOrDefault(Function(x) Attr(x, "Name").Equals(cfg.Name, StringComparison.OrdinalIgnoreCase))
                        Dim settings As New List(Of XAttribute)
                        If fc IsNot Nothing Then
                            For Each t As XElement In Children(fc, "Tool").Where(Function(x) Attr(x, "Name").StartsWith("VCCL"))
                                settings.AddRange(t.Attributes())
                            Next
                        End If
                        file.AddConfiguration(cfg, fc IsNot Nothing AndAlso Flag(Attr(fc, "ExcludedFromBuild")),
                                              settings.Select(Function(a) New KeyValuePair(Of String, String)(a.Name.LocalName, a.Value)))
                    Next
                End If
            Next
        End Sub

        Private Sub ReadVcxproj(root As XElement)
            For Each pc As XElement In root.Descendants().Where(Function(e) e.Name.LocalName = "ProjectConfiguration")
                Dim cfg As New VCConfiguration(Me, Attr(pc, "Include"))
                ' VS2010 defaults, replaced by the project's properties when given
                Dim dir As String = If(cfg.PlatformName = "Win32", "$(Configuration)\", "$(Platform)\$(Configuration)\")
                cfg.Apply("ConfigurationType", "Application")
                cfg.Apply("OutDir", "$(SolutionDir)" & dir)
                cfg.Apply("IntDir", dir)
                For Each g As XElement In Children(root, "PropertyGroup").Where(AddressOf cfg.Matches)
                    For Each p As XElement In g.Elements().Where(AddressOf cfg.Matches)
                        cfg.Apply(p.Name.LocalName, p.Value)
                    Next
                Next
                If cfg.ConfigurationType <> ConfigurationTypes.typeUnknown Then ' a makefile configuration has only the NMake tool
                    cfg.Tool("VCCLCompilerTool").Apply("RuntimeLibrary", If(Flag(Lookup(cfg.Macros, "UseDebugLibraries")), "MultiThreadedDebugDLL", "MultiThreadedDLL"))
                    cfg.Tool("VCMidlTool")
                End If
                For Each g As XElement In Children(root, "ImportGroup").Where(Function(x) Attr(x, "Label") = "PropertySheets" AndAlso cfg.Matches(x))
                    For Each i As XElement In Children(g, "Import")
                        cfg.AddSheets(cfg, Attr(i, "Project"), ProjectDirectory, 0)
                    Next
                Next
                For Each g As XElement In Children(root, "ItemDefinitionGroup").Where(AddressOf cfg.Matches)
                    cfg.ApplyDefinitions(cfg, g)
                Next
                ConfigList.Add(cfg.Name, cfg)
            Next
            AddPlatforms(New List(Of String))

            ' Filters come from the .filters file beside the project.
            Dim filters As New Dictionary(Of String, VCFilter)(StringComparer.OrdinalIgnoreCase)
            Dim filterOf As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            If IO.File.Exists(ProjectFile & ".filters") Then
                For Each g As XElement In Children(ReadXml(ProjectFile & ".filters"), "ItemGroup")
                    For Each e As XElement In g.Elements()
                        If e.Name.LocalName = "Filter" Then
                            GetFilter(Attr(e, "Include"), filters)
                        ElseIf Children(e, "Filter").Any() Then
                            filterOf(Attr(e, "Include")) = Children(e, "Filter").First().Value
                        End If
                    Next
                Next
            End If

            For Each g As XElement In Children(root, "ItemGroup")
                For Each it As XElement In g.Elements().Where(Function(e) Attr(e, "Include") <> "" AndAlso Not NotFiles.Contains(e.Name.LocalName))
                    Dim filterName As String = Nothing
                    Dim container As VCProjectItem = Me
                    If filterOf.TryGetValue(Attr(it, "Include"), filterName) Then container = GetFilter(filterName, filters)
                    Dim file As VCFile = AddFile(container, Attr(it, "Include"))
                    For Each cfg As VCConfiguration In ConfigList
                        Dim meta As List(Of XElement) = it.Elements().Where(AddressOf cfg.Matches).ToList()
                        file.AddConfiguration(cfg, meta.Any(Function(m) m.Name.LocalName = "ExcludedFromBuild" AndAlso Flag(m.Value)),
                                              meta.Select(Function(m) New KeyValuePair(Of String, String)(m.Name.LocalName, m.Value)))
                    Next
                Next
            Next
        End Sub

        ''' <summary>A filter named "A\B" is B inside A; missing parents are made too.</summary>
        Private Function GetFilter(name As String, filters As Dictionary(Of String, VCFilter)) As VCFilter
            Dim found As VCFilter = Nothing
            If filters.TryGetValue(name, found) Then Return found
            Dim cut As Integer = name.LastIndexOf("\"c)
            Dim parent As VCFilter = If(cut < 0, Nothing, GetFilter(name.Substring(0, cut), filters))
            found = New VCFilter(name.Substring(cut + 1), parent)
            Dim container As VCProjectItem = If(parent Is Nothing, Me, CType(parent, VCProjectItem))
            container.FilterList.Add(found.Name, found)
            container.ItemList.Add(found.Name, found)
            filters(name) = found
            Return found
        End Function

        Private Function AddFile(container As VCProjectItem, relativePath As String) As VCFile
            Dim file As New VCFile(Resolve(ProjectDirectory, relativePath))
            container.ItemList.Add(file.Name, file)
            If container IsNot Me Then container.FileList.Add(file.Name, file)
            FileList.Add(file.Name, file)
            Return file
        End Function

        ''' <summary>
        ''' One platform object per platform name. A platform whose compiler tool is a Windows CE one
        ''' is a VCPlatformWCE. Its directories are the .vcxproj IncludePath, ExecutablePath,
        ''' ReferencePath, LibraryPath and ExcludePath; a .vcproj has none (VS keeps them in its own
        ''' settings).
        ''' </summary>
        Private Sub AddPlatforms(declared As List(Of String))
            Dim configs As List(Of VCConfiguration) = ConfigList.Cast(Of VCConfiguration)().ToList()
            For Each name As String In declared.Concat(configs.Select(Function(c) c.PlatformName)).Distinct(StringComparer.OrdinalIgnoreCase)
                Dim own As List(Of VCConfiguration) = configs.Where(Function(c) c.PlatformName.Equals(name, StringComparison.OrdinalIgnoreCase)).ToList()
                Dim settings As Dictionary(Of String, String) = If(own.Count > 0, own(0).Macros, New Dictionary(Of String, String))
                Dim platform As VCPlatform
                If own.Any(Function(c) TypeName(c.ToolList.Item("VCCLCompilerTool")).StartsWith("VCCLWCE")) Then
                    platform = New VCProjectWCEPlatformLibrary.VCPlatformWCE(name, settings)
                Else
                    platform = New VCPlatform(name, settings)
                End If
                PlatformList.Add(name, platform)
                own.ForEach(Sub(c) c.PlatformObject = platform)
            Next
        End Sub
    End Class

    Public Class VCFilter
        Inherits VCProjectItem

        Friend Sub New(name As String, parent As VCFilter)
            MyBase.New("VCFilter", name)
            Me.Name = name
            CanonicalName = If(parent Is Nothing, name, parent.CanonicalName & "\" & name)
        End Sub

        Public ReadOnly Property Name As String
        ''' <summary>The filter path from the project root, e.g. "Source Files\Sub".</summary>
        Public ReadOnly Property CanonicalName As String

        ''' <summary>The files directly in this filter.</summary>
        Public ReadOnly Property Files As Object
            Get
                Return FileList
            End Get
        End Property

        Public ReadOnly Property Filters As Object
            Get
                Return FilterList
            End Get
        End Property

        Public ReadOnly Property Items As Object
            Get
                Return ItemList
            End Get
        End Property
    End Class

    Public Class VCFile
        Inherits VCProjectItem

        Friend ReadOnly ConfigList As New VCCollection
        Private Shared ReadOnly Headers As String() = {".h", ".hh", ".hpp", ".hxx", ".hm", ".inl", ".inc"}

        Friend Sub New(fullPath As String)
            MyBase.New("VCFile", Path.GetFileName(fullPath))
            Me.FullPath = fullPath
            Name = Path.GetFileName(fullPath)
            Extension = Path.GetExtension(fullPath)
            ' -1 is VS's eFileTypeDefault: any file that is not a header
            FileType = If(Headers.Contains(Extension.ToLowerInvariant()), eFileType.eFileTypeCppHeader, CType(-1, eFileType))
        End Sub

        Public ReadOnly Property Name As String
        ''' <summary>With the dot, e.g. ".cpp".</summary>
        Public ReadOnly Property Extension As String
        Public ReadOnly Property FullPath As String
        ''' <summary>
        ''' Only the header extensions listed above get a type of their own here; a .c or .cpp file
        ''' gets -1 like any other file, whereas VS gives C/C++ source files their own eFileType
        ''' value.
        ''' </summary>
        Public ReadOnly Property FileType As eFileType

        ''' <summary>One per project configuration, by the same name.</summary>
        Public ReadOnly Property FileConfigurations As Object
            Get
                Return ConfigList
            End Get
        End Property

        ''' <summary>The file's compiler tool is the configuration's with the file's own settings on top.</summary>
        Friend Sub AddConfiguration(cfg As VCConfiguration, excluded As Boolean, settings As IEnumerable(Of KeyValuePair(Of String, String)))
            Dim tool As VCCLCompilerTool = TryCast(cfg.ToolList.Item("VCCLCompilerTool"), VCCLCompilerTool)
            If tool IsNot Nothing Then
                tool = tool.Copy()
                For Each s As KeyValuePair(Of String, String) In settings
                    tool.Apply(s.Key, s.Value)
                Next
            End If
            ConfigList.Add(cfg.Name, New VCFileConfiguration(Me, cfg.Name, excluded, tool))
        End Sub
    End Class

    Public Class VCFileConfiguration
        Private ReadOnly owner As VCFile

        Friend Sub New(owner As VCFile, name As String, excluded As Boolean, tool As Object)
            Me.owner = owner
            Me.Name = name
            ExcludedFromBuild = excluded
            Me.Tool = tool
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property ExcludedFromBuild As Boolean
        Public ReadOnly Property Tool As Object

        ''' <summary>There is no compiler here: the request is written on standard output.</summary>
        Public Sub Compile(forceBuild As Boolean, waitOnBuild As Boolean)
            ' forceBuild and waitOnBuild are ignored here; in VS they decide whether an up-to-date
            ' file is compiled again and whether the call waits for the build to end.
            Console.WriteLine("[VS compile] " & owner.FullPath & " (" & Name & ")")
        End Sub
    End Class

    Public Class VCConfiguration
        Implements ISettings

        Friend ReadOnly Project As VCProject
        ''' <summary>$(…) values: project paths, names, .vcxproj properties and property sheet user macros.</summary>
        Friend ReadOnly Macros As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly ToolList As New VCCollection
        Friend ReadOnly SheetList As New List(Of VCPropertySheet)
        Friend PlatformObject As VCPlatform
        Friend PlatformName As String = ""
        Friend Inherited As String = ""
        ''' <summary>.vcxproj configuration types by name; a .vcproj gives the number.</summary>
        Private Shared ReadOnly Kinds As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase) From {
            {"Makefile", 0}, {"Application", 1}, {"DynamicLibrary", 2}, {"StaticLibrary", 4}, {"Utility", 10}}

        Friend Sub New(project As VCProject, name As String)
            Me.Project = project
            Macros("ProjectDir") = project.ProjectDirectory
            Macros("ProjectPath") = project.ProjectFile
            Macros("ProjectFileName") = Path.GetFileName(project.ProjectFile)
            Macros("ProjectExt") = Path.GetExtension(project.ProjectFile)
            Macros("ProjectName") = project.Name
            Macros("SolutionDir") = project.SolutionDirectory
            Apply("Name", name)
        End Sub

        ''' <summary>"Debug|Win32".</summary>
        Public ReadOnly Property Name As String = ""
        ''' <summary>"Debug".</summary>
        Public ReadOnly Property ConfigurationName As String = ""
        Public ReadOnly Property OutputDirectory As String = ""
        Public ReadOnly Property ConfigurationType As ConfigurationTypes
        Public ReadOnly Property CharacterSet As charSet
        Public ReadOnly Property useOfMfc As useOfMfc
        Public ReadOnly Property useOfATL As useOfATL
        Public ReadOnly Property ATLMinimizesCRunTimeLibraryUsage As Boolean

        Public ReadOnly Property Platform As Object
            Get
                Return PlatformObject
            End Get
        End Property

        Public ReadOnly Property Tools As Object
            Get
                Return ToolList
            End Get
        End Property

        Public ReadOnly Property PropertySheets As Object
            Get
                Return SheetList
            End Get
        End Property

        ''' <summary>
        ''' Replaces every $(Name) by its value: the macros above, else the environment variable, else
        ''' "". Text without macros comes back unchanged.
        ''' </summary>
        Public Function Evaluate([In] As String) As String
            Return Expand([In], New HashSet(Of String)(StringComparer.OrdinalIgnoreCase))
        End Function

        Private Function Expand(text As String, busy As HashSet(Of String)) As String
            Return Regex.Replace(text, "\$\(([^)]+)\)",
                Function(m)
                    Dim name As String = m.Groups(1).Value
                    Dim found As String = Nothing
                    If busy.Contains(name) Then Return "" ' a property that names itself means its earlier, empty value
                    If Not Macros.TryGetValue(name, found) Then found = If(Environment.GetEnvironmentVariable(name), "")
                    busy.Add(name)
                    found = Expand(found, busy)
                    busy.Remove(name)
                    Return found
                End Function)
        End Function

        Friend Sub Apply(name As String, value As String) Implements ISettings.Apply
            ' A property that names itself continues its earlier value, as in MSBuild.
            value = Regex.Replace(value, "\$\(" & Regex.Escape(name) & "\)", Function(m) Lookup(Macros, name), RegexOptions.IgnoreCase)
            Select Case name.ToLowerInvariant()
                Case "name"
                    Dim parts As String() = value.Split("|"c)
                    _Name = value
                    _ConfigurationName = parts(0)
                    PlatformName = If(parts.Length > 1, parts(1), "")
                    Macros("ConfigurationName") = parts(0)
                    Macros("Configuration") = parts(0)
                    Macros("PlatformName") = PlatformName
                    Macros("Platform") = PlatformName
                Case "outputdirectory", "outdir"
                    _OutputDirectory = value
                    Macros("OutDir") = value
                Case "intermediatedirectory", "intdir"
                    Macros("IntDir") = value
                Case "configurationtype"
                    _ConfigurationType = CType(If(Kinds.ContainsKey(value), Kinds(value), Number(value)), ConfigurationTypes)
                Case "characterset"
                    _CharacterSet = CType(Number(value, "NotSet", "Unicode", "MultiByte"), charSet)
                Case "useofmfc"
                    _useOfMfc = CType(Number(value, "false", "Static", "Dynamic"), useOfMfc)
                Case "useofatl"
                    _useOfATL = CType(Number(value, "false", "Static", "Dynamic"), useOfATL)
                Case "atlminimizescruntimelibraryusage"
                    _ATLMinimizesCRunTimeLibraryUsage = Flag(value)
                Case "inheritedpropertysheets"
                    Inherited = value
                Case "nmakeincludesearchpath"
                    Tool("VCNMakeTool").Apply("IncludeSearchPath", value)
                Case "nmakepreprocessordefinitions"
                    Tool("VCNMakeTool").Apply("PreprocessorDefinitions", value)
                Case Else
                    Macros(name) = value ' every .vcxproj property is a macro as well
            End Select
        End Sub

        ''' <summary>The tool of that name, made on first use; Nothing for tools the code never reads.</summary>
        Friend Function Tool(name As String) As ISettings
            ' A Windows CE compiler tool answers to "VCCLCompilerTool", as in VS.
            Dim key As String = If(name.StartsWith("VCCLWCE", StringComparison.OrdinalIgnoreCase), "VCCLCompilerTool", name)
            Dim found As ISettings = TryCast(ToolList.Item(key), ISettings)
            If found IsNot Nothing Then Return found
            Select Case name.ToLowerInvariant()
                Case "vcclcompilertool" : found = New VCCLCompilerTool
                Case "vcclwcearmcompilertool" : found = New VCProjectWCEPlatformLibrary.VCCLWCEARMCompilerTool
                Case "vcclwcemipscompilertool" : found = New VCProjectWCEPlatformLibrary.VCCLWCEMIPSCompilerTool
                Case "vcclwceshcompilertool" : found = New VCProjectWCEPlatformLibrary.VCCLWCESHCompilerTool
                Case "vcclwcex86compilertool" : found = New VCProjectWCEPlatformLibrary.VCCLWCEX86CompilerTool
                Case "vcnmaketool" : found = New VCNMakeTool
                Case "vcmidltool" : found = New VCMidlTool
                Case Else : Return Nothing
            End Select
            If TypeOf found Is VCCLCompilerTool Then DirectCast(found, VCCLCompilerTool).Owner = Me
            ToolList.Add(key, found)
            Return found
        End Function

        ''' <summary>Applies a .vcxproj or .props ItemDefinitionGroup (ClCompile and Midl settings).</summary>
        Friend Sub ApplyDefinitions(root As VCConfiguration, group As XElement)
            For Each d As XElement In group.Elements().Where(AddressOf root.Matches)
                Dim t As ISettings = Tool(If(d.Name.LocalName = "ClCompile", "VCCLCompilerTool", If(d.Name.LocalName = "Midl", "VCMidlTool", "")))
                If t IsNot Nothing Then
                    For Each m As XElement In d.Elements().Where(AddressOf root.Matches)
                        t.Apply(m.Name.LocalName, m.Value)
                    Next
                End If
            Next
        End Sub

        ''' <summary>Loads the ';'-separated sheets, relative to folder; root is the project configuration.</summary>
        Friend Sub AddSheets(root As VCConfiguration, sheets As String, folder As String, depth As Integer)
            For Each entry As String In sheets.Split(";"c).Select(Function(s) s.Trim()).Where(Function(s) s <> "")
                SheetList.Add(New VCPropertySheet(root, Resolve(folder, root.Evaluate(entry)), depth))
            Next
        End Sub

        ''' <summary>
        ''' A .vcxproj Condition of the form '$(Configuration)|$(Platform)'=='Debug|Win32' (or !=) for
        ''' this configuration; no Condition is True, other forms are False.
        ''' </summary>
        Friend Function Matches(e As XElement) As Boolean
            Dim condition As String = Attr(e, "Condition")
            If condition = "" Then Return True
            condition = Regex.Replace(condition, "\$\((Configuration|Platform)\)", Function(m) Macros(m.Groups(1).Value), RegexOptions.IgnoreCase)
            Dim c As Match = Regex.Match(condition, "^\s*'([^']*)'\s*(==|!=)\s*'([^']*)'\s*$")
            Return c.Success AndAlso (String.Equals(c.Groups(1).Value, c.Groups(3).Value, StringComparison.OrdinalIgnoreCase) = (c.Groups(2).Value = "=="))
        End Function
    End Class

    ''' <summary>
    ''' A .vsprops (VS2005/2008) or .props (VS2010) file. It is a configuration too, so its own
    ''' character set and library settings can be read like a configuration's. A sheet whose file is
    ''' missing is listed without settings.
    ''' </summary>
    Public Class VCPropertySheet
        Inherits VCConfiguration

        Friend ReadOnly MacroList As New VCCollection

        Friend Sub New(root As VCConfiguration, file As String, depth As Integer)
            MyBase.New(root.Project, Path.GetFileNameWithoutExtension(file))
            PropertySheetFile = file
            If Not IO.File.Exists(file) OrElse depth > 8 Then Return
            Dim sheet As XElement = ReadXml(file)
            If sheet.Name.LocalName = "VisualStudioPropertySheet" Then
                For Each a As XAttribute In sheet.Attributes()
                    Apply(a.Name.LocalName, a.Value)
                Next
                For Each t As XElement In Children(sheet, "Tool")
                    Dim tool As ISettings = Me.Tool(Attr(t, "Name"))
                    If tool IsNot Nothing Then
                        For Each a As XAttribute In t.Attributes()
                            tool.Apply(a.Name.LocalName, a.Value)
                        Next
                    End If
                Next
                For Each u As XElement In Children(sheet, "UserMacro")
                    AddMacro(root, Attr(u, "Name"), Attr(u, "Value"))
                Next
                AddSheets(root, Inherited, Path.GetDirectoryName(file), depth + 1)
            Else
                For Each g As XElement In Children(sheet, "PropertyGroup").Where(AddressOf root.Matches)
                    For Each p As XElement In g.Elements().Where(AddressOf root.Matches)
                        If Attr(g, "Label") = "UserMacros" Then AddMacro(root, p.Name.LocalName, p.Value) Else Apply(p.Name.LocalName, p.Value)
                    Next
                Next
                For Each g As XElement In Children(sheet, "ItemDefinitionGroup").Where(AddressOf root.Matches)
                    ApplyDefinitions(root, g)
                Next
                For Each g As XElement In Children(sheet, "ImportGroup").Where(AddressOf root.Matches)
                    For Each i As XElement In Children(g, "Import")
                        AddSheets(root, Attr(i, "Project"), Path.GetDirectoryName(file), depth + 1)
                    Next
                Next
            End If
        End Sub

        ''' <summary>A user macro of a sheet is also a macro of the configuration that uses the sheet.</summary>
        Private Sub AddMacro(root As VCConfiguration, name As String, value As String)
            MacroList.Add(name, New VCUserMacro(name, value))
            If Not root.Macros.ContainsKey(name) Then root.Macros(name) = value
        End Sub

        Public ReadOnly Property UserMacros As IVCCollection
            Get
                Return MacroList
            End Get
        End Property

        Public ReadOnly Property InheritedPropertySheets As String
            Get
                Return Inherited
            End Get
        End Property

        Public ReadOnly Property PropertySheetFile As String
    End Class

    Public Class VCUserMacro
        Friend Sub New(name As String, value As String)
            Me.Name = name
            Me.Value = value
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Value As String
    End Class

    Public Class VCPlatform
        Friend Sub New(name As String, settings As Dictionary(Of String, String))
            Me.Name = name
            ' Only a value that the project or one of its property sheets sets is read. A .vcxproj
            ' that leaves IncludePath to the imported Microsoft.Cpp defaults gives "" here, where
            ' VS gives the default VC and Windows SDK include folders.
            IncludeDirectories = Lookup(settings, "IncludePath")
            ExecutableDirectories = Lookup(settings, "ExecutablePath")
            ReferenceDirectories = Lookup(settings, "ReferencePath")
            LibraryDirectories = Lookup(settings, "LibraryPath")
            ExcludeDirectories = Lookup(settings, "ExcludePath")
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property IncludeDirectories As String
        Public ReadOnly Property ExecutableDirectories As String
        Public ReadOnly Property ReferenceDirectories As String
        Public ReadOnly Property LibraryDirectories As String
        Public ReadOnly Property ExcludeDirectories As String
    End Class

    ''' <summary>The C/C++ compiler settings of a configuration, a property sheet or a file.</summary>
    Public Class VCCLCompilerTool
        Implements ISettings

        Friend Owner As VCConfiguration

        Friend Sub New()
        End Sub

        Public ReadOnly Property AdditionalIncludeDirectories As String = ""
        Public ReadOnly Property AdditionalOptions As String = ""
        Public ReadOnly Property PreprocessorDefinitions As String = ""
        Public ReadOnly Property DefaultCharIsUnsigned As Boolean
        Public ReadOnly Property RuntimeTypeInfo As Boolean = True ' on by default since VS2005
        Public ReadOnly Property RuntimeLibrary As runtimeLibraryOption
        Public ReadOnly Property BasicRuntimeChecks As basicRuntimeCheckOption
        Public ReadOnly Property SmallerTypeCheck As Boolean
        Public ReadOnly Property Detect64BitPortabilityProblems As Boolean
        Public ReadOnly Property OmitDefaultLibName As Boolean
        Public ReadOnly Property EnableEnhancedInstructionSet As enhancedInstructionSetType
        Public ReadOnly Property UsePrecompiledHeader As pchOption
        Public ReadOnly Property PrecompiledHeaderThrough As String = ""
        Public ReadOnly Property CompileAs As CompileAsOptions

        ''' <summary>The tool's class name, e.g. "VCCLCompilerTool".</summary>
        Public ReadOnly Property ToolKind As String
            Get
                Return [GetType]().Name
            End Get
        End Property

        ''' <summary>The additional include directories, then the platform's, with macros evaluated.</summary>
        Public ReadOnly Property FullIncludePath As String
            Get
                Dim dirs As String = AdditionalIncludeDirectories
                If Owner.PlatformObject IsNot Nothing Then dirs &= ";" & Owner.PlatformObject.IncludeDirectories
                Return String.Join(";", dirs.Split(";"c, ","c).Select(Function(d) Owner.Evaluate(d.Trim())).Where(Function(d) d <> ""))
            End Get
        End Property

        Friend Function Copy() As VCCLCompilerTool
            Return DirectCast(MemberwiseClone(), VCCLCompilerTool)
        End Function

        Friend Sub Apply(name As String, value As String) Implements ISettings.Apply
            Select Case name.ToLowerInvariant()
                Case "additionalincludedirectories" : _AdditionalIncludeDirectories = NoInherit(value)
                Case "additionaloptions" : _AdditionalOptions = NoInherit(value)
                Case "preprocessordefinitions" : _PreprocessorDefinitions = NoInherit(value)
                Case "defaultcharisunsigned" : _DefaultCharIsUnsigned = Flag(value)
                Case "runtimetypeinfo" : _RuntimeTypeInfo = Flag(value)
                Case "runtimelibrary"
                    _RuntimeLibrary = CType(Number(value, "MultiThreaded", "MultiThreadedDebug", "MultiThreadedDLL", "MultiThreadedDebugDLL"), runtimeLibraryOption)
                Case "basicruntimechecks"
                    _BasicRuntimeChecks = CType(Number(value, "Default", "StackFrameRuntimeCheck", "UninitializedLocalUsageCheck", "EnableFastChecks"), basicRuntimeCheckOption)
                Case "smallertypecheck" : _SmallerTypeCheck = Flag(value)
                Case "detect64bitportabilityproblems" : _Detect64BitPortabilityProblems = Flag(value)
                Case "omitdefaultlibname" : _OmitDefaultLibName = Flag(value)
                Case "enableenhancedinstructionset"
                    _EnableEnhancedInstructionSet = CType(Number(value, "NotSet", "StreamingSIMDExtensions", "StreamingSIMDExtensions2"), enhancedInstructionSetType)
                Case "useprecompiledheader", "precompiledheader"
                    _UsePrecompiledHeader = CType(Number(value, "NotUsing", "Create", "Use"), pchOption)
                Case "precompiledheaderthrough", "precompiledheaderfile" : _PrecompiledHeaderThrough = value
                Case "compileas" : _CompileAs = CType(Number(value, "Default", "CompileAsC", "CompileAsCpp"), CompileAsOptions)
            End Select
        End Sub
    End Class

    Public Class VCNMakeTool
        Implements ISettings

        Friend Sub New()
        End Sub

        Public ReadOnly Property IncludeSearchPath As String = ""
        Public ReadOnly Property PreprocessorDefinitions As String = ""

        Friend Sub Apply(name As String, value As String) Implements ISettings.Apply
            Select Case name.ToLowerInvariant()
                Case "includesearchpath" : _IncludeSearchPath = value
                Case "preprocessordefinitions" : _PreprocessorDefinitions = value
            End Select
        End Sub
    End Class

    Public Class VCMidlTool
        Implements ISettings

        Friend Sub New()
        End Sub

        Public ReadOnly Property PreprocessorDefinitions As String = ""
        Public ReadOnly Property AdditionalOptions As String = ""

        Friend Sub Apply(name As String, value As String) Implements ISettings.Apply
            Select Case name.ToLowerInvariant()
                Case "preprocessordefinitions" : _PreprocessorDefinitions = NoInherit(value)
                Case "additionaloptions" : _AdditionalOptions = NoInherit(value)
            End Select
        End Sub
    End Class

End Namespace
