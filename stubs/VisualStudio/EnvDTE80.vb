' Stand-in for Visual Studio's automation model (EnvDTE80): not Visual Studio. The DTE that CreateObject gives
' for the ProgIDs VisualStudio.DTE.8.0, 9.0 and 10.0: one solution, one selection, the output window, the
' status bar, command bars and commands, all kept in memory.
Namespace EnvDTE80

    Public MustInherit Class DTE2
        Implements Microsoft.VisualStudio.OLE.Interop.IServiceProvider

        Private ReadOnly editor As New EnvDTE.Properties
        Private bars As Microsoft.VisualStudio.CommandBars.CommandBars

        Protected Sub New()
            Solution = New EnvDTE.Solution(Me)
            Dim output As New EnvDTE.OutputWindow
            Windows = New EnvDTE.Windows(New EnvDTE.Window(output))
            ToolWindows = New ToolWindows(output)
        End Sub

        Public ReadOnly Property Solution As EnvDTE.Solution
        ''' <summary>What the user selected in Solution Explorer; the host sets it with SelectedItems.Select.</summary>
        Public ReadOnly Property SelectedItems As New EnvDTE.SelectedItems
        Public ReadOnly Property StatusBar As New EnvDTE.StatusBar
        Public ReadOnly Property Windows As EnvDTE.Windows
        Public ReadOnly Property ToolWindows As ToolWindows
        Public ReadOnly Property Documents As New EnvDTE.Documents

        ''' <summary>The projects of the selected nodes (a file counts for its project).</summary>
        Public ReadOnly Property ActiveSolutionProjects As Object
            Get
                Return SelectedItems.List.Select(Function(s) If(s.Project, If(s.ProjectItem Is Nothing, Nothing, s.ProjectItem.ContainingProject))).
                    Where(Function(p) p IsNot Nothing).Distinct().Cast(Of Object)().ToArray()
            End Get
        End Property

        ''' <summary>The code asks only for the options page ("TextEditor", "C/C++"), the one here.</summary>
        Public ReadOnly Property Properties(Category As String, Page As String) As EnvDTE.Properties
            Get
                Return editor
            End Get
        End Property

        Public ReadOnly Property CommandBars As Object
            Get
                If bars Is Nothing Then bars = New Microsoft.VisualStudio.CommandBars.CommandBars
                Return bars
            End Get
        End Property

        ''' <summary>Commands are not carried out here; each is written on standard output.</summary>
        Public Sub ExecuteCommand(CommandName As String, CommandArgs As String)
            Console.WriteLine("[VS command] " & (CommandName & " " & CommandArgs).Trim())
        End Sub

        Public Sub Quit()
            Solution.Close()
        End Sub

        ''' <summary>The stand-in has no COM services: every request fails with E_NOINTERFACE.</summary>
        Private Function QueryService(ByRef guidService As Guid, ByRef riid As Guid, ByRef ppvObject As IntPtr) As Integer Implements Microsoft.VisualStudio.OLE.Interop.IServiceProvider.QueryService
            ppvObject = IntPtr.Zero
            Return &H80004002
        End Function
    End Class

    <ProgId("VisualStudio.DTE.8.0")>
    Public Class DTE2005
        Inherits DTE2
    End Class

    <ProgId("VisualStudio.DTE.9.0")>
    Public Class DTE2008
        Inherits DTE2
    End Class

    <ProgId("VisualStudio.DTE.10.0")>
    Public Class DTE2010
        Inherits DTE2
    End Class

    Public Class ToolWindows
        Friend Sub New(output As EnvDTE.OutputWindow)
            OutputWindow = output
        End Sub

        Public ReadOnly Property OutputWindow As EnvDTE.OutputWindow
    End Class

End Namespace
