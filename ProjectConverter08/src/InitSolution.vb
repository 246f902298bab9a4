Partial Class ProjectConverter

    ''' <summary>
    ''' Opens the solution named by --ide, else the first existing .sln given to --sln, in a
    ''' Visual Studio started from dteStr, and keeps it in dteObject and sln. With only --vc
    ''' projects no IDE is started. On failure both stay Nothing, so Main reports its own code.
    ''' VsUtills.dteAddin is left unset: for the library that would mean running inside the IDE.
    ''' </summary>
    Private Shared Sub InitSolution()
        Dim slnFile As String = ideSolName
        If String.IsNullOrEmpty(slnFile) Then
            For Each name As String In vcsolutionName
                If IO.File.Exists(name) And IO.Path.GetExtension(name).Equals(".sln", StringComparison.OrdinalIgnoreCase) Then
                    slnFile = name
                    Exit For
                End If
            Next
        End If
        If String.IsNullOrEmpty(slnFile) Then
            Exit Sub
        End If

        ' Without ole32 (not on Windows) the filter cannot be registered; the IDE is still tried.
        Try
            MessageFilter.Register()
        Catch ex As Exception
            WriteToConsole("MessageFilter: " & ex.Message)
        End Try

        Try
            dteObject = CType(CreateObject(dteStr), EnvDTE80.DTE2)
            dteObject.Solution.Open(slnFile)
            sln = dteObject.Solution
        Catch ex As Exception
            WriteToConsole("Cannot open the solution " & slnFile & ": " & ex.Message)
            Try
                If Not dteObject Is Nothing Then
                    dteObject.Quit()
                End If
            Catch
            End Try
            dteObject = Nothing
            sln = Nothing
        End Try
    End Sub

End Class
