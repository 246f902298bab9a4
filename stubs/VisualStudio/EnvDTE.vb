' Stand-in for Visual Studio's automation model (EnvDTE): not Visual Studio. Plain .NET classes: a solution read
' from its .sln file (projects, solution folders, configurations, builds) and the IDE objects the code uses,
' which keep their state in memory and write what VS would show (output panes, status bar, task list) on
' standard output with a "[VS ...]" prefix.
Namespace EnvDTE

    Public Interface AddIn
    End Interface

    Public Interface Command
    End Interface

    Public Interface SolutionEvents
    End Interface

    ''' <summary>No document is ever open in the stand-in.</summary>
    Public Interface Document
        ReadOnly Property Saved As Boolean
    End Interface

    Public NotInheritable Class Constants
        Public Const vsWindowKindOutput As String = "{34E76E81-EE4A-11D0-AE2E-00A0C90FFFC3}"
        Public Const vsViewKindCode As String = "{7651A701-06E5-11D1-8EBD-00A0C90F26EA}"
        Public Const vsProjectKindSolutionItems As String = "{66A26720-8FB5-11D2-AA7E-00C04F688DDE}"
        ''' <summary>VS has this one in EnvDTE80.ProjectKinds; the code reads it here.</summary>
        Public Const vsProjectKindSolutionFolder As String = vsProjectKindSolutionItems

        Private Sub New()
        End Sub
    End Class

    Public Enum vsTaskIcon
        vsTaskIconCompile = 1
        vsTaskIconUser = 5
    End Enum

    Public Enum vsTaskPriority
        vsTaskPriorityMedium = 2
        vsTaskPriorityHigh = 3
    End Enum

#Region "Solution"
    Public Class _Solution
        Friend ReadOnly Dte As EnvDTE80.DTE2
        ''' <summary>The folder of the .sln, for $(SolutionDir).</summary>
        Friend Folder As String = ""
        Private ReadOnly all As New List(Of Project)
        Private Const FolderType As String = "{2150E333-8FDC-42A3-9474-1A3956D46DE8}"

        Friend Sub New(dte As EnvDTE80.DTE2)
            Me.Dte = dte
            SolutionBuild = New SolutionBuild(all)
        End Sub

        ''' <summary>The .sln path as given to Open, made absolute; "" when no solution is open.</summary>
        Public ReadOnly Property FullName As String = ""
        ''' <summary>Nothing is ever changed in memory.</summary>
        Public ReadOnly Property Saved As Boolean = True
        Public ReadOnly Property SolutionBuild As SolutionBuild

        ''' <summary>The top-level projects and solution folders.</summary>
        Public ReadOnly Property Projects As New Projects

        ''' <summary>
        ''' Reads a .sln: its projects (VC projects loaded through the project engine), solution folders
        ''' and their nesting, and the configurations with the project configuration each builds.
        ''' </summary>
        Public Sub Open(FileName As String)
            Dim full As String = Path.GetFullPath(FileName)
            Folder = Path.GetDirectoryName(Path.GetFullPath(FileName.Replace("\"c, Path.DirectorySeparatorChar)))
            Dim guids As New List(Of String)
            Dim section As String = ""
            Dim nested As New List(Of String())
            Dim configs As New List(Of String)
            Dim active As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) ' "{guid}.Debug|Win32" -> project configuration
            Dim builds As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each line As String In File.ReadAllLines(full)
                Dim t As String = line.Trim()
                Dim p As Match = Regex.Match(t, "^Project\(""(\{[^}]*\})""\)\s*=\s*""([^""]*)""\s*,\s*""([^""]*)""\s*,\s*""(\{[^}]*\})""")
                If p.Success Then
                    Dim isFolder As Boolean = p.Groups(1).Value.Equals(FolderType, StringComparison.OrdinalIgnoreCase)
                    all.Add(New Project(Me, p.Groups(1).Value, p.Groups(2).Value, If(isFolder, p.Groups(2).Value & p.Groups(4).Value, p.Groups(3).Value), isFolder, Folder))
                    guids.Add(p.Groups(4).Value)
                ElseIf t.StartsWith("GlobalSection(") Then
                    section = t.Substring(14, t.IndexOf(")"c) - 14)
                ElseIf t = "EndGlobalSection" Then
                    section = ""
                ElseIf section <> "" AndAlso t.Contains("=") Then
                    Dim key As String = t.Substring(0, t.IndexOf("="c)).Trim()
                    Dim value As String = t.Substring(t.IndexOf("="c) + 1).Trim()
                    Select Case section
                        Case "SolutionConfigurationPlatforms" : configs.Add(key)
                        Case "ProjectConfigurationPlatforms"
                            If key.EndsWith(".ActiveCfg") Then active(key.Substring(0, key.Length - 10)) = value
                            If key.EndsWith(".Build.0") Then builds.Add(key.Substring(0, key.Length - 8))
                        Case "NestedProjects" : nested.Add({key, value})
                    End Select
                End If
            Next
            Dim children As New HashSet(Of Project)
            For Each pair As String() In nested
                Dim child As Integer = guids.FindIndex(Function(g) g.Equals(pair(0), StringComparison.OrdinalIgnoreCase))
                Dim parent As Integer = guids.FindIndex(Function(g) g.Equals(pair(1), StringComparison.OrdinalIgnoreCase))
                If child >= 0 AndAlso parent >= 0 Then
                    all(parent).ProjectItems.List.Add(New ProjectItem(all(parent), all(child)))
                    children.Add(all(child))
                End If
            Next
            Projects.List.AddRange(all.Where(Function(prj) Not children.Contains(prj)))
            For Each c As String In configs
                Dim contexts As New SolutionContexts
                For i As Integer = 0 To all.Count - 1
                    Dim mapped As String = Nothing
                    If active.TryGetValue(guids(i) & "." & c, mapped) Then
                        contexts.List.Add(New SolutionContext(all(i).UniqueName, mapped, builds.Contains(guids(i) & "." & c)))
                    End If
                Next
                SolutionBuild.Configs.Add(New SolutionConfiguration(c, contexts))
            Next
            _FullName = full
        End Sub

        Public Sub Close(Optional SaveFirst As Boolean = False)
            all.Clear()
            Projects.List.Clear()
            SolutionBuild.Configs.Clear()
            _FullName = ""
        End Sub
    End Class

    Public Class Solution
        Inherits _Solution

        Friend Sub New(dte As EnvDTE80.DTE2)
            MyBase.New(dte)
        End Sub
    End Class

    ''' <summary>
    ''' Not a Visual Studio type: the 1-based list behind Projects, SolutionContexts and SelectedItems.
    ''' </summary>
    Public MustInherit Class OneBasedList(Of T)
        Implements IEnumerable

        Friend ReadOnly List As New List(Of T)

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>1-based, as in VS; any other index throws an ArgumentException.</summary>
        Public Function Item(index As Object) As T
            Return List(CInt(index) - 1)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class

    Public Class Projects
        Inherits OneBasedList(Of Project)

        Friend Sub New()
        End Sub
    End Class

    ''' <summary>A project or solution folder of the open solution.</summary>
    Public Class Project
        Friend ReadOnly Solution As _Solution

        Friend Sub New(solution As _Solution, typeGuid As String, name As String, uniqueName As String, isFolder As Boolean, slnFolder As String)
            Me.Solution = solution
            Me.Name = name
            ProjectItems = New ProjectItems(Me)
            If isFolder Then
                ' A solution folder: VS's Kind, no file, "Name{GUID}" as unique name. VS gives a
                ' SolutionFolder object, which the code only tests against Nothing: here it is the folder.
                Kind = Constants.vsProjectKindSolutionItems
                Me.UniqueName = uniqueName
                FullName = ""
                _Object = Me
                Return
            End If
            Kind = typeGuid.ToUpperInvariant()
            Me.UniqueName = uniqueName.Replace("\"c, Path.DirectorySeparatorChar)
            FullName = Setting.Resolve(slnFolder, uniqueName)
            If {".vcproj", ".vcxproj"}.Contains(Path.GetExtension(FullName).ToLowerInvariant()) Then
                Try
                    Dim vc As VCProject = VCProject.Load(FullName, slnFolder)
                    vc.DteProject = Me
                    _Object = vc
                    For Each item As VCProjectItem In vc.ItemList
                        ProjectItems.List.Add(New ProjectItem(Me, item))
                    Next
                Catch ex As Exception
                    Console.WriteLine("[VS solution] cannot load " & uniqueName & ": " & ex.Message)
                End Try
            End If
        End Sub

        Public ReadOnly Property Name As String
        ''' <summary>The project's path in the .sln (with this system's separator), "Name{GUID}" for a solution folder.</summary>
        Public ReadOnly Property UniqueName As String
        ''' <summary>The absolute project file path; "" for a solution folder.</summary>
        Public ReadOnly Property FullName As String
        Public ReadOnly Property Kind As String
        ''' <summary>The VCProject of a loaded VC project, the folder itself for a solution folder, else Nothing.</summary>
        Public ReadOnly Property [Object] As Object
        Public ReadOnly Property Saved As Boolean = True

        ''' <summary>Nothing is ever changed in memory, so there is nothing to write.</summary>
        Public Sub Save(Optional FileName As String = "")
        End Sub

        Public ReadOnly Property DTE As EnvDTE80.DTE2
            Get
                Return Solution.Dte
            End Get
        End Property

        Public ReadOnly Property ProjectItems As ProjectItems

        ''' <summary>Only a loaded VC project has configurations.</summary>
        Public ReadOnly Property ConfigurationManager As ConfigurationManager
            Get
                Return If(TypeOf [Object] Is VCProject, New ConfigurationManager(Me), Nothing)
            End Get
        End Property
    End Class

    ''' <summary>A filter or file of a VC project, or a project inside a solution folder.</summary>
    Public Class ProjectItem
        Friend Sub New(containingProject As Project, item As VCProjectItem)
            Me.ContainingProject = containingProject
            Name = item.ItemName
            _Object = item
            ProjectItems = New ProjectItems(containingProject)
            For Each child As VCProjectItem In item.ItemList
                ProjectItems.List.Add(New ProjectItem(containingProject, child))
            Next
        End Sub

        Friend Sub New(folder As Project, subProject As Project)
            ContainingProject = folder
            Name = subProject.Name
            _Object = subProject
            Me.SubProject = subProject
            ProjectItems = New ProjectItems(folder)
        End Sub

        Public ReadOnly Property ContainingProject As Project
        Public ReadOnly Property Name As String
        ''' <summary>The VCFile or VCFilter, or the project in a solution folder.</summary>
        Public ReadOnly Property [Object] As Object
        ''' <summary>The project in a solution folder, else Nothing.</summary>
        Public ReadOnly Property SubProject As Project
        ''' <summary>A filter's files and filters; empty for the others.</summary>
        Public ReadOnly Property ProjectItems As ProjectItems

        ''' <summary>The file's full path, whatever the index.</summary>
        Public ReadOnly Property FileNames(index As Short) As String
            Get
                Return If(TypeOf [Object] Is VCFile, DirectCast([Object], VCFile).FullPath, "")
            End Get
        End Property

        ''' <summary>A file has its project's configurations; folders have none.</summary>
        Public ReadOnly Property ConfigurationManager As ConfigurationManager
            Get
                Return If(TypeOf [Object] Is VCFile, ContainingProject.ConfigurationManager, Nothing)
            End Get
        End Property
    End Class

    Public Class ProjectItems
        Implements IEnumerable

        Friend ReadOnly List As New List(Of ProjectItem)

        Friend Sub New(containingProject As Project)
            Me.ContainingProject = containingProject
        End Sub

        Public ReadOnly Property ContainingProject As Project

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class

    Public Class ConfigurationManager
        Private ReadOnly project As Project

        Friend Sub New(project As Project)
            Me.project = project
        End Sub

        ''' <summary>The project configuration that the active solution configuration builds, else the first one.</summary>
        Public ReadOnly Property ActiveConfiguration As Configuration
            Get
                Dim solutionConfig As SolutionConfiguration = project.Solution.SolutionBuild.ActiveConfiguration
                If solutionConfig IsNot Nothing Then
                    For Each ctx As SolutionContext In solutionConfig.SolutionContexts
                        If ctx.ProjectName = project.UniqueName Then Return New Configuration(ctx.ConfigurationName, ctx.PlatformName)
                    Next
                End If
                Dim first As VCConfiguration = CType(DirectCast(project.Object, VCProject).ConfigList.Item(1), VCConfiguration)
                Return If(first Is Nothing, Nothing, New Configuration(first.ConfigurationName, first.PlatformName))
            End Get
        End Property
    End Class

    Public Class Configuration
        Friend Sub New(configurationName As String, platformName As String)
            Me.ConfigurationName = configurationName
            Me.PlatformName = platformName
        End Sub

        Public ReadOnly Property ConfigurationName As String
        Public ReadOnly Property PlatformName As String
    End Class

    Public Class SolutionBuild
        Friend ReadOnly Configs As New List(Of SolutionConfiguration)
        Private ReadOnly all As List(Of Project)

        Friend Sub New(all As List(Of Project))
            Me.all = all
        End Sub

        Public ReadOnly Property SolutionConfigurations As SolutionConfigurations
            Get
                Return New SolutionConfigurations(Configs)
            End Get
        End Property

        ''' <summary>The first configuration of the .sln (VS keeps the user's choice in a file the stand-in does not read).</summary>
        Public ReadOnly Property ActiveConfiguration As SolutionConfiguration
            Get
                Return Configs.FirstOrDefault()
            End Get
        End Property

        ''' <summary>The unique name of the first project of the .sln, as VS starts it when nobody chose one.</summary>
        Public ReadOnly Property StartupProjects As Object
            Get
                Return all.Where(Function(p) p.Kind <> Constants.vsProjectKindSolutionItems).Take(1).Select(Function(p) CObj(p.UniqueName)).ToArray()
            End Get
        End Property

        ''' <summary>
        ''' Builds one project (by full path) in a solution configuration ("Debug|Win32"),
        ''' always to the end. There is no compiler here: the build succeeds when the project file
        ''' loads and has the project configuration that the solution configuration maps it to.
        ''' Unknown configurations and projects throw ArgumentException.
        ''' </summary>
        Public Sub BuildProject(SolutionConfiguration As String, ProjectUniqueName As String, WaitForBuildToFinish As Boolean)
            Dim config As EnvDTE.SolutionConfiguration = Configs.FirstOrDefault(Function(c) c.FullName.Equals(SolutionConfiguration, StringComparison.OrdinalIgnoreCase))
            Dim prj As Project = all.FirstOrDefault(Function(p) p.FullName = ProjectUniqueName)
            If config Is Nothing OrElse prj Is Nothing Then Throw New ArgumentException("No such configuration or project in the solution: " & SolutionConfiguration & ", " & ProjectUniqueName)
            Dim ctx As SolutionContext = config.SolutionContexts.List.FirstOrDefault(Function(c) c.ProjectName = prj.UniqueName)
            Dim result As String
            Try
                Dim vc As VCProject = VCProject.Load(prj.FullName, prj.Solution.Folder)
                result = If(ctx IsNot Nothing AndAlso vc.ConfigList.Item(ctx.ConfigurationName & "|" & ctx.PlatformName) IsNot Nothing, "", "no such project configuration")
            Catch ex As Exception
                result = ex.Message
            End Try
            Console.WriteLine("[VS build] " & SolutionConfiguration & " " & prj.UniqueName & ": " & If(result = "", "succeeded", "failed, " & result))
        End Sub
    End Class

    Public Class SolutionConfigurations
        Private ReadOnly list As List(Of SolutionConfiguration)

        Friend Sub New(list As List(Of SolutionConfiguration))
            Me.list = list
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        ''' <summary>By 1-based index or by name ("Debug").</summary>
        Public Function Item(index As Object) As SolutionConfiguration
            If TypeOf index Is String Then Return list.First(Function(c) c.Name = CStr(index))
            Return list(CInt(index) - 1)
        End Function
    End Class

    Public Class SolutionConfiguration
        ''' <summary>"Debug|Win32", as in the .sln.</summary>
        Friend ReadOnly FullName As String

        Friend Sub New(fullName As String, contexts As SolutionContexts)
            Me.FullName = fullName
            Name = fullName.Split("|"c)(0)
            SolutionContexts = contexts
        End Sub

        ''' <summary>"Debug".</summary>
        Public ReadOnly Property Name As String
        Public ReadOnly Property SolutionContexts As SolutionContexts
    End Class

    Public Class SolutionContexts
        Inherits OneBasedList(Of SolutionContext)

        Friend Sub New()
        End Sub
    End Class

    ''' <summary>What one solution configuration does with one project.</summary>
    Public Class SolutionContext
        Friend Sub New(projectName As String, projectConfiguration As String, shouldBuild As Boolean)
            Me.ProjectName = projectName
            ConfigurationName = projectConfiguration.Split("|"c)(0)
            PlatformName = If(projectConfiguration.Contains("|"), projectConfiguration.Split("|"c)(1), "")
            Me.ShouldBuild = shouldBuild
        End Sub

        ''' <summary>The project's unique name.</summary>
        Public ReadOnly Property ProjectName As String
        Public ReadOnly Property ConfigurationName As String
        Public ReadOnly Property PlatformName As String
        ''' <summary>True when the .sln has a Build.0 line for it.</summary>
        Public ReadOnly Property ShouldBuild As Boolean
    End Class
#End Region

#Region "Selection"
    Public Class SelectedItems
        Inherits OneBasedList(Of SelectedItem)

        Friend Sub New()
        End Sub

        ''' <summary>
        ''' For the host, the user's click in Solution Explorer: selects these nodes in place of the
        ''' previous selection. Each is a Project (project or solution folder), a ProjectItem (file or
        ''' filter) or the Solution (its root node).
        ''' </summary>
        Public Sub [Select](ParamArray nodes As Object())
            List.Clear()
            For Each node As Object In nodes
                List.Add(New SelectedItem(Me, node))
            Next
        End Sub
    End Class

    Public Class SelectedItem
        Friend Sub New(collection As SelectedItems, node As Object)
            Me.Collection = collection
            Project = TryCast(node, Project)
            ProjectItem = TryCast(node, ProjectItem)
            If Project IsNot Nothing Then
                Name = Project.Name
            ElseIf ProjectItem IsNot Nothing Then
                Name = ProjectItem.Name
            ElseIf TypeOf node Is _Solution Then
                Name = Path.GetFileNameWithoutExtension(DirectCast(node, _Solution).FullName)
            Else
                Throw New ArgumentException("Only a Project, a ProjectItem or the Solution can be selected.", "node")
            End If
        End Sub

        Public ReadOnly Property Collection As SelectedItems
        ''' <summary>Set for a project or solution folder node.</summary>
        Public ReadOnly Property Project As Project
        ''' <summary>Set for a file or filter node.</summary>
        Public ReadOnly Property ProjectItem As ProjectItem
        Public ReadOnly Property Name As String
    End Class
#End Region

#Region "IDE windows"
    Public Class StatusBar
        Friend Sub New()
        End Sub

        Public WriteOnly Property Text As String
            Set(value As String)
                Console.WriteLine("[VS status] " & value)
            End Set
        End Property
    End Class

    ''' <summary>The Tools/Options page "Text Editor, C/C++" with VS's defaults.</summary>
    Public Class Properties
        Implements IEnumerable

        Private ReadOnly list As [Property]() = {New [Property]("TabSize", 4), New [Property]("IndentSize", 4)}

        Friend Sub New()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.GetEnumerator()
        End Function
    End Class

    Public Class [Property]
        Friend Sub New(name As String, value As Object)
            Me.Name = name
            Me.Value = value
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Value As Object
    End Class

    Public Class Documents
        Friend Sub New()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return 0
            End Get
        End Property

        Public Function Item(index As Object) As Document
            Throw New ArgumentException("No document is open.", "index")
        End Function

        Public Sub SaveAll()
        End Sub
    End Class

    Public Class Windows
        Private ReadOnly output As Window

        Friend Sub New(output As Window)
            Me.output = output
        End Sub

        ''' <summary>The code asks only for the Output window (Constants.vsWindowKindOutput), the one here.</summary>
        Public Function Item(index As Object) As Window
            Return output
        End Function
    End Class

    Public Class Window
        Friend Sub New(obj As Object)
            _Object = obj
        End Sub

        Public ReadOnly Property [Object] As Object

        ''' <summary>There is no window to bring forward.</summary>
        Public Sub Activate()
        End Sub
    End Class

    Public Class OutputWindow
        Friend Sub New()
        End Sub

        Public ReadOnly Property OutputWindowPanes As New OutputWindowPanes
    End Class

    Public Class OutputWindowPanes
        Implements IEnumerable

        Private ReadOnly list As New List(Of OutputWindowPane)

        Friend Sub New()
        End Sub

        ''' <summary>By name; an unknown pane throws, as in VS.</summary>
        Public Function Item(index As Object) As OutputWindowPane
            Return list.First(Function(p) p.Name = CStr(index))
        End Function

        Public Function Add(Name As String) As OutputWindowPane
            Dim pane As New OutputWindowPane(Name)
            list.Add(pane)
            Return pane
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.GetEnumerator()
        End Function
    End Class

    ''' <summary>Each finished line written to the pane goes to standard output as "[VS pane Name] line".</summary>
    Public Class OutputWindowPane
        Private pending As String = ""

        Friend Sub New(name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String

        Public Sub OutputString(Text As String)
            pending &= Text
            Dim cut As Integer = pending.IndexOf(vbLf)
            While cut >= 0
                Console.WriteLine("[VS pane " & Name & "] " & pending.Substring(0, cut).TrimEnd(ChrW(13)))
                pending = pending.Substring(cut + 1)
                cut = pending.IndexOf(vbLf)
            End While
        End Sub

        ''' <summary>Writes Text to the pane and puts the item on the task list.</summary>
        Public Sub OutputTaskItemString(Text As String, Priority As vsTaskPriority, SubCategory As String, Icon As vsTaskIcon,
                                        FileName As String, Line As Integer, Description As String, Force As Boolean)
            OutputString(Text)
            Console.WriteLine("[VS task list] " & FileName & "(" & Line & "): " & Description)
        End Sub

        ''' <summary>Items go to the task list at once, so there is nothing left to force.</summary>
        Public Sub ForceItemsToTaskList()
        End Sub

        ''' <summary>There is no window to bring forward.</summary>
        Public Sub Activate()
        End Sub

        Public Sub Clear()
            pending = ""
            Console.WriteLine("[VS pane " & Name & "] (cleared)")
        End Sub
    End Class
#End Region

End Namespace
