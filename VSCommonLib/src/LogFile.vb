' Appends lines tagged with process id and time of day to a log file held open in a shared
' FileStream. CreateLogFile must run first: it opens the file, by default under the user app
' folder's bin directory, and turns writing on; until then WriteLog does nothing. EndLog writes a
' last line and closes the stream, and failures in these methods go to the console rather than
' being thrown.
Imports System.Text
Imports System.IO

Public Class LogFile

    Private Shared appLogFile As FileStream

    ''' <summary>
    ''' Creates the log file.
    ''' </summary>
    ''' <param name="logName">Name of the log.</param>
    Public Shared Sub CreateLogFile(Optional ByVal logName As String = Nothing)
        Try
            Dim logDir As String = VSObvitorEnv.GetUserAppFolder() + "bin"
            If Not Directory.Exists(logDir) Then
                Directory.CreateDirectory(logDir)
            End If
            If String.IsNullOrEmpty(logName) Then
                logName = VSObvitorEnv.GetUserAppFolder() + "bin\AddInn.log"
            End If
            ' OpenOrCreate keeps earlier content and ReadWrite sharing lets other processes open
            ' the same file, which the process id prefix tells apart.
            appLogFile = New FileStream(logName, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite, 4096, False)
            appLogFile.Position = appLogFile.Length
            SetWrite(True)
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Writes the log.
    ''' </summary>
    ''' <param name="text">The text.</param>
    Public Shared Sub WriteLog(ByVal text As String)

        Try
            If write = True Then
                Dim currentProcess As Process = Process.GetCurrentProcess
                Dim processId As Integer = currentProcess.Id
                text = CType(processId, String) + "::" + TimeOfDay + " " + text + vbCr + vbLf
                Dim Msg As Byte() = (New UTF8Encoding(True)).GetBytes(text)
                ' Seeking to the end before each write appends after lines other handles may have
                ' added meanwhile.
                appLogFile.Position = appLogFile.Length
                appLogFile.Write(Msg, 0, Msg.Length)
                appLogFile.Flush()
            End If
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    Public Shared write As Boolean

    ''' <summary>
    ''' Ends the log.
    ''' </summary>
    Public Shared Sub EndLog()
        Try
            WriteLog("OnDisconnection")
            ' write stays True after closing, so later WriteLog calls throw on the closed stream
            ' and land in the console catch.
            appLogFile.Close()
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Sets the write.
    ''' </summary>
    ''' <param name="value">if set to <c>true</c> [value].</param>
    Public Shared Sub SetWrite(ByVal value As Boolean)
        write = value
    End Sub

End Class
