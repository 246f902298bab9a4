''' <summary>
''' Splits a command-line option string into tokens at white space outside double quotes; the
''' quotes themselves are dropped, so -i "C:\My Inc" gives the tokens -i and C:\My Inc.
''' </summary>
Public Class Tokenizer

    Private tokens As New List(Of String)

    Public Sub New(ByVal options As String)
        Dim token As String = Nothing
        Dim inQuotes As Boolean = False
        For Each c As Char In options
            If c = """"c Then
                inQuotes = Not inQuotes
                ' Starts a token even when the quotes are empty, so "" is kept as a value.
                token &= ""
            ElseIf Char.IsWhiteSpace(c) And Not inQuotes Then
                If token IsNot Nothing Then
                    tokens.Add(token)
                End If
                token = Nothing
            Else
                token &= c
            End If
        Next
        If token IsNot Nothing Then
            tokens.Add(token)
        End If
    End Sub

    ''' <summary>
    ''' The token after every occurrence of option, in order; empty when there is none. Only the
    ''' exact spelling counts, as a token of its own: "-d X" gives X, "-dX" and "-D X" give nothing.
    ''' </summary>
    Public Function Values(ByVal opt As String) As String()
        Dim found As New List(Of String)
        For i As Integer = 0 To tokens.Count - 2
            If tokens(i) = opt Then
                found.Add(tokens(i + 1))
            End If
        Next
        Return found.ToArray()
    End Function

End Class
