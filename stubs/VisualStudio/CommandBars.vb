' Stand-in for Visual Studio's automation model (Microsoft.VisualStudio.CommandBars): not Visual Studio. Command
' bars and buttons kept in memory; the host presses a button with CommandBarButton.Execute.
Namespace Microsoft.VisualStudio.CommandBars

    Public Enum MsoControlType
        msoControlButton = 1
    End Enum

    Public Class CommandBars
        Friend Sub New()
        End Sub

        Public Function Add(Name As String, Optional Temporary As Object = Nothing) As CommandBar
            Return New CommandBar
        End Function
    End Class

    Public Class CommandBar
        Friend Sub New()
        End Sub

        Public Property Visible As Boolean
        Public ReadOnly Property Controls As New CommandBarControls
    End Class

    Public Class CommandBarControls
        Friend Sub New()
        End Sub

        ''' <summary>Adds a button (the only control type here).</summary>
        Public Function Add(Type As Object) As CommandBarButton
            Return New CommandBarButton
        End Function
    End Class

    Public Class CommandBarButton
        Friend Sub New()
        End Sub

        Public Property Caption As String = ""
        Public Property TooltipText As String = ""
        Public Property Enabled As Boolean = True
        Public Property Tag As String = ""

        Public Event Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        ''' <summary>
        ''' The host's press of the button: writes "[VS] button Caption" on standard output and, when
        ''' the button is enabled, clicks it.
        ''' </summary>
        Public Sub Execute()
            Console.WriteLine("[VS] button " & Caption & If(Enabled, "", " (disabled)"))
            Dim cancel As Boolean = False
            If Enabled Then RaiseEvent Click(Me, cancel)
        End Sub
    End Class

End Namespace
