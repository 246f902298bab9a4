' Stand-in for Visual Studio's automation model (Microsoft.VisualStudio.CommandBars): not Visual Studio. Command
' bars and buttons kept in memory; the host presses a button with CommandBarControl.Execute.
Namespace Microsoft.VisualStudio.CommandBars

    Public Enum MsoControlType
        msoControlButton = 1
    End Enum

    Public Class CommandBars
        Private ReadOnly list As New List(Of CommandBar)

        Friend Sub New()
        End Sub

        Public Function Add(Name As String, Optional Position As Object = Nothing, Optional MenuBar As Object = Nothing, Optional Temporary As Object = Nothing) As CommandBar
            Dim bar As New CommandBar(Name)
            list.Add(bar)
            Return bar
        End Function

        ''' <summary>An unknown name throws ArgumentException, as in VS.</summary>
        Default Public ReadOnly Property Item(name As Object) As CommandBar
            Get
                Dim found As CommandBar = list.FirstOrDefault(Function(b) b.Name = CStr(name))
                If found Is Nothing Then Throw New ArgumentException("No command bar named " & CStr(name) & ".", "name")
                Return found
            End Get
        End Property
    End Class

    Public Class CommandBar
        Friend Sub New(name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String
        Public Property Visible As Boolean
        Public ReadOnly Property Controls As New CommandBarControls
    End Class

    Public Class CommandBarControls
        Private ReadOnly list As New List(Of CommandBarControl)

        Friend Sub New()
        End Sub

        ''' <summary>Adds a button (the only control type here).</summary>
        Public Function Add(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Parameter As Object = Nothing, Optional Before As Object = Nothing, Optional Temporary As Object = Nothing) As CommandBarControl
            Dim button As New CommandBarButton
            list.Add(button)
            Return button
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        ''' <summary>By 1-based index or by caption; unknown ones throw ArgumentException.</summary>
        Default Public ReadOnly Property Item(index As Object) As CommandBarControl
            Get
                Dim found As CommandBarControl
                If TypeOf index Is String Then
                    found = list.FirstOrDefault(Function(c) c.Caption = CStr(index))
                Else
                    found = list.ElementAtOrDefault(CInt(index) - 1)
                End If
                If found Is Nothing Then Throw New ArgumentException("The parameter is incorrect.", "index")
                Return found
            End Get
        End Property
    End Class

    Public MustInherit Class CommandBarControl
        Friend Sub New()
        End Sub

        Public Property Caption As String = ""
        Public Property TooltipText As String = ""
        Public Property Enabled As Boolean = True
        Public Property Tag As String = ""

        ''' <summary>
        ''' The host's press of the control: writes "[VS] button Caption" on standard output and, when
        ''' the control is enabled, clicks it.
        ''' </summary>
        Public Sub Execute()
            Console.WriteLine("[VS] button " & Caption & If(Enabled, "", " (disabled)"))
            If Enabled Then Press()
        End Sub

        Friend MustOverride Sub Press()
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl

        Friend Sub New()
        End Sub

        Public Event Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        Friend Overrides Sub Press()
            Dim cancel As Boolean = False
            RaiseEvent Click(Me, cancel)
        End Sub
    End Class

End Namespace
