' Shows an exception to the user through a binding source and lets them close the dialog or
' restart the application. When the dialog was opened by an automatic click, the shown exception
' is found by walking the inner-exception chain down to the innermost one, stopping early at an
' AmbiguousMatchException.
Imports System.IO.Path
Imports System.Reflection
Imports VB = Microsoft.VisualBasic

Partial Public Class ExceptionReportingDialog
    Private _exception As Exception
    Private _wasAutoClick As Boolean

    Private Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Sub New(e As Exception, ByVal wasAutoClick As Boolean)
        ' Runs the private constructor first so the designer controls exist before the fields are
        ' set.
        Me.New
        
        _exception = e
        _wasAutoClick = wasAutoClick
    End Sub
    
    Private Sub ExceptionReportingDialog_VS_08_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ExceptionBindingSource.Add(GetExceptionToReport())
        ' Makes the single added exception the current item for the bound controls.
        ExceptionBindingSource.MoveFirst()
    End Sub
    
    Private Function GetExceptionToReport() As Exception
        ' IIf evaluates both branches, so the chain walk runs even when _wasAutoClick is False,
        ' and _exception must not be Nothing here.
        Return IIf(_wasAutoClick, ExceptionFromPrerequisiteFailureOrDefault(_exception), _exception)
    End Function
    
    ' Look for the innermost exception that was being reported when a pre-requisite was missing or failed
    Private Function ExceptionFromPrerequisiteFailureOrDefault(ex As Exception) As Exception
        Return ExceptionFromPrerequisiteFailureInternal(ex)
    End Function
    
    Private Shared Function ExceptionFromPrerequisiteFailureInternal(ex As Exception) As Exception
        If (ex Is Nothing) Then
            Throw New ArgumentNullException("ex")
        End If
        
        Dim reportedException As Exception = Nothing
        If (ex.InnerException Is Nothing) Then
            reportedException = ex
        ElseIf (Not (TypeOf ex Is AmbiguousMatchException)) Then
            reportedException = ExceptionFromPrerequisiteFailureInternal(ex.InnerException)
        End If
        
        ' Example: for a chain A, then AmbiguousMatchException, then C, the walk returns the
        ' AmbiguousMatchException, because its branch leaves reportedException Nothing and this
        ' falls back to ex.
        Return If(reportedException, ex)
    End Function

    Private Sub CloseDialog(sender As Object, e As EventArgs) Handles btnClose.Click, lnkCancel.LinkClicked
        Me.Close
    End Sub

    Private Sub btnRelaunch_Click(sender As Object, e As EventArgs) Handles btnRelaunch.Click
        Me.Close
        Application.Restart
    End Sub
End Class    
