' Stand-in for Visual Studio's automation model (Microsoft.VisualStudio.Shell, .Shell.Interop, .OLE.Interop and
' Microsoft.VisualStudio.ErrorHandler): not Visual Studio. The error list keeps its tasks in memory and writes
' each one added on standard output; there are no COM services, so every service request fails.
Namespace Microsoft.VisualStudio

    Public NotInheritable Class ErrorHandler
        Private Sub New()
        End Sub

        ''' <summary>Throws the exception for a failure HRESULT.</summary>
        Public Shared Sub ThrowOnFailure(hr As Integer)
            If hr < 0 Then Marshal.ThrowExceptionForHR(hr)
        End Sub
    End Class

End Namespace

Namespace Microsoft.VisualStudio.OLE.Interop

    Public Interface IServiceProvider
        Function QueryService(ByRef guidService As Guid, ByRef riid As Guid, ByRef ppvObject As IntPtr) As Integer
    End Interface

End Namespace

Namespace Microsoft.VisualStudio.Shell.Interop

    ' No Constants and no VSTASKPRIORITY here: the code uses EnvDTE's names unqualified next to this namespace.

    Public Enum __VSHPROPID
        VSHPROPID_ExtObject = -2027
    End Enum

    Public Enum VSITEMID As UInteger
        VSITEMID_ROOT = &HFFFFFFFEUI
    End Enum

    Public Interface IVsHierarchy
        Function GetProperty(itemid As UInteger, propid As Integer, ByRef pvar As Object) As Integer
    End Interface

    Public Interface IVsSolution
        Function GetProjectOfUniqueName(pszUniqueName As String, ByRef ppHierarchy As IVsHierarchy) As Integer
    End Interface

    Public Interface IVsAggregatableProject
        Function GetAggregateProjectTypeGuids(ByRef pbstrProjTypeGuids As String) As Integer
    End Interface

End Namespace

Namespace Microsoft.VisualStudio.Shell

    Public Enum TaskCategory
        BuildCompile = 10
    End Enum

    Public Enum TaskErrorCategory
        [Error] = 0
        Warning = 1
    End Enum

    Public Enum TaskPriority
        Normal = 1
    End Enum

    ''' <summary>Asks the OLE service provider (the DTE) for services; a failed request gives Nothing.</summary>
    Public Class ServiceProvider
        Implements System.IServiceProvider

        Private ReadOnly provider As OLE.Interop.IServiceProvider

        Public Sub New(serviceProvider As OLE.Interop.IServiceProvider)
            provider = serviceProvider
        End Sub

        Public Function GetService(serviceType As Type) As Object Implements System.IServiceProvider.GetService
            Dim id As Guid = serviceType.GUID
            Dim unknown As IntPtr
            If provider.QueryService(id, id, unknown) <> 0 OrElse unknown = IntPtr.Zero Then Return Nothing
            Return Marshal.GetObjectForIUnknown(unknown)
        End Function
    End Class

    ''' <summary>One entry of the error list (VS's TaskListItem members included).</summary>
    Public Class ErrorTask
        Public Property Text As String = ""
        Public Property Line As Integer
        Public Property Column As Integer
        Public Property Document As String = ""
        Public Property HelpKeyword As String = ""
        Public Property ImageIndex As Integer
        Public Property Priority As TaskPriority
        Public Property Category As TaskCategory
        Public Property ErrorCategory As TaskErrorCategory
        Public Property HierarchyItem As Interop.IVsHierarchy
        ''' <summary>Raised in VS when the user opens the task; nobody does that here.</summary>
        Public Event Navigate As EventHandler
    End Class

    ''' <summary>The error list (VS's TaskProvider members included).</summary>
    Public Class ErrorListProvider
        Public Sub New(provider As System.IServiceProvider)
        End Sub

        Public Property ProviderName As String = ""
        Public Property ProviderGuid As Guid
        Public ReadOnly Property Tasks As New TaskCollection

        ''' <summary>There is no window to show.</summary>
        Public Sub Show()
        End Sub

        ''' <summary>There is no editor to open: the request is written on standard output; True when the file exists.</summary>
        Public Function Navigate(task As ErrorTask, logicalView As Guid) As Boolean
            Console.WriteLine("[VS navigate] " & task.Document & "(" & task.Line & ")")
            Return File.Exists(task.Document)
        End Function

        ''' <summary>The list is written as tasks come, so there is no refresh to hold back.</summary>
        Public Sub SuspendRefresh()
        End Sub

        Public Sub ResumeRefresh()
        End Sub

        ''' <summary>Each task added is written on standard output as "[VS error list] file(line,column): text"; none is kept.</summary>
        Public Class TaskCollection
            Friend Sub New()
            End Sub

            Public Sub Add(task As ErrorTask)
                Console.WriteLine("[VS error list] " & task.Document & "(" & (task.Line + 1) & "," & (task.Column + 1) & "): " & task.Text)
            End Sub

            ''' <summary>Nothing is kept, so nothing is taken away.</summary>
            Public Sub Remove(task As ErrorTask)
            End Sub
        End Class
    End Class

End Namespace
