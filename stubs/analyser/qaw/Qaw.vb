''' <summary>
''' Stands in for the analyser's driver program qaw (bin\qaw.exe of the install). It reads the source
''' files named in the -list file it is given (or in an analyser project .prj given by name) and
''' prints, for each line longer than 80 characters, one message in the -format it is given
''' (%F file, %L line, %C column, %N message number, %M text).
''' </summary>
Module Qaw

    Function Main(ByVal args As String()) As Integer
        Dim format As String = "%F(%L,%C): warning " & If(args.Length > 0 AndAlso args(0) = "QAC", "QC", "QP") & "%04N: %M"
        Dim files As New List(Of String)
        Dim code As Integer = 0
        Dim i As Integer = 1
        While i < args.Length
            If args(i) = "-format" Then
                i += 1
                format = args(i)
            ElseIf args(i) = "-list" Then
                ' Two lines per file: -op "<output folder>" then "<source file>".
                i += 1
                For Each line As String In File.ReadAllLines(args(i))
                    If Not line.StartsWith("-") Then files.Add(line.Trim().Trim(""""c))
                Next
            ElseIf args(i).EndsWith(".prj", StringComparison.OrdinalIgnoreCase) Then
                ' The project lists its files between its Key=Value lines and its markers.
                For Each line As String In File.ReadAllLines(args(i))
                    If line.Length > 0 AndAlso Not line.Contains("=") AndAlso Not line.EndsWith("Marker") AndAlso Not line.StartsWith("VersionTag") Then files.Add(line)
                Next
            End If
            i += 1
        End While

        For Each name As String In files
            Try
                Dim lines As String() = File.ReadAllLines(name)
                For n As Integer = 0 To lines.Length - 1
                    If lines(n).Length > 80 Then
                        Dim msg As String = format.Replace("%F", name).Replace("%L", CStr(n + 1)).Replace("%C", "81").Replace("%M", "Line longer than 80 characters.")
                        Console.WriteLine(Regex.Replace(msg, "%0?(\d*)N", Function(m) "1".PadLeft(If(m.Groups(1).Value = "", 1, CInt(m.Groups(1).Value)), "0"c)))
                    End If
                Next
            Catch ex As IOException
                Console.Error.WriteLine("qaw: cannot read " & name)
                code = 1
            End Try
        Next
        Return code
    End Function

End Module
