Imports System.Threading
Imports ProjectConverter

''' <summary>
''' ExceptionReportingDialog (ProjectConverter08) shown in this process as its caller would show it, on
''' the Xvfb display that test.sh runs the tests in.
''' </summary>
Public Class ExceptionReportingDialogTests

    ''' <summary>
    ''' With wasAutoClick True the dialog shows the inner exception's message, and with False the
    ''' outer one's.
    ''' </summary>
    <Theory>
    <InlineData(True, "inner cause")>
    <InlineData(False, "outer failure")>
    Public Sub ShowsTheReportedMessage_CloseClosesIt(ByVal wasAutoClick As Boolean, ByVal reported As String)
        Dim failure As New InvalidOperationException("outer failure", New IOException("inner cause"))
        Dim message As String = Nothing
        Dim thrown As Exception = Nothing
        ' ShowDialog blocks until the dialog closes, so it runs on its own thread. Any exception
        ' is kept in thrown so the test thread can assert on it.
        Dim ui As New Thread(Sub()
                                 Try
                                     Using dialog As New ExceptionReportingDialog(failure, wasAutoClick)
                                         ' Shown fires once the dialog is on screen. The text is
                                         ' read and Close clicked from inside the dialog's own
                                         ' message loop.
                                         AddHandler dialog.Shown, Sub()
                                                                      message = dialog.Controls("txtMessage").Text
                                                                      DirectCast(dialog.Controls("btnClose"), System.Windows.Forms.Button).PerformClick()
                                                                  End Sub
                                         dialog.ShowDialog()
                                     End Using
                                 Catch ex As Exception
                                     thrown = ex
                                 End Try
                             End Sub)
        ' A background thread does not keep the process alive if the dialog never closes and Join
        ' times out.
        ui.IsBackground = True
        ui.Start()
        Assert.True(ui.Join(60000), "Close did not close the dialog")
        Assert.Null(thrown)
        Assert.Equal(reported, message)
    End Sub

End Class
