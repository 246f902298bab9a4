''' <summary>
''' Runs the built programs (out/bin) under mono as a user would, each with its own HOME so that the
''' user profile under HOME/ELRIFEN stays apart from other runs.
''' </summary>
Public Module TestSupport

    Public ReadOnly RootDir As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(TestSupport).Assembly.Location), "..", ".."))
    Public ReadOnly BinDir As String = Path.Combine(RootDir, "out" & Environment.GetEnvironmentVariable("BUILD_SLOT"), "bin")
    Public ReadOnly DataDir As String = Path.Combine(RootDir, "tests", "data")

    Public Class RunResult
        Public Code As Integer
        Public Output As String
        Public Errors As String
    End Class

    ''' <summary>A new empty folder under the system temp folder.</summary>
    Public Function NewDir() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "qavs-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>Runs out/bin/exe with the arguments under mono, HOME set to home.</summary>
    Public Function Run(ByVal exe As String, ByVal args As String, ByVal home As String, Optional ByVal workDir As String = Nothing) As RunResult
        Return Start("mono", """" & Path.Combine(BinDir, exe) & """ " & args, If(workDir, home), New Dictionary(Of String, String) From {{"HOME", home}})
    End Function

    ''' <summary>Runs program with the arguments in workDir, with MONO_IOMAP=all and these environment variables.</summary>
    Public Function Start(ByVal program As String, ByVal args As String, ByVal workDir As String, ByVal env As Dictionary(Of String, String)) As RunResult
        Dim info As New ProcessStartInfo(program, args)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        info.WorkingDirectory = workDir
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        For Each pair As KeyValuePair(Of String, String) In env
            info.EnvironmentVariables(pair.Key) = pair.Value
        Next
        Using p As Process = Process.Start(info)
            Dim errTask = p.StandardError.ReadToEndAsync()
            Dim result As New RunResult
            result.Output = p.StandardOutput.ReadToEnd()
            If Not p.WaitForExit(120000) Then p.Kill()
            result.Errors = errTask.Result
            result.Code = p.ExitCode
            Return result
        End Using
    End Function

End Module
