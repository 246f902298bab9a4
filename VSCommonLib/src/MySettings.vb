''' <summary>
''' Reads and writes keys of a .NET configuration file (configuration/appSettings/add key value).
''' Nothing is cached: every call opens, reads or writes, and closes the file.
''' </summary>
Public Class MySettings

    ''' <summary>
    ''' The file MyGet and MyPut work on. Setting it does no I/O.
    ''' </summary>
    Public Property DocumentName As String

    ''' <summary>
    ''' Returns the value of key, or Nothing with notFound True when the key, the file or its XML is
    ''' missing or unreadable. A key present with an empty value gives "" and notFound False.
    ''' </summary>
    Public Function MyGet(ByVal key As String, Optional ByRef notFound As Boolean = False) As String
        notFound = True
        Try
            Dim doc As New XmlDocument()
            doc.Load(DocumentName)
            Dim node As XmlElement = FindKey(doc, key)
            If node IsNot Nothing Then
                notFound = False
                Return node.GetAttribute("value")
            End If
        Catch ex As Exception
            LogFile.WriteLog("MySettings.MyGet " & key & " from " & DocumentName & ": " & ex.Message)
        End Try
        Return Nothing
    End Function

    Public Sub MyPut(ByVal key As String, ByVal value As String)
        Save_Config_Parameter(key, value, DocumentName)
    End Sub

    ''' <summary>
    ''' Adds or updates key in fileName and keeps the rest of the file. A missing file is created, a
    ''' missing folder is not. Returns "" on success, otherwise the error text.
    ''' </summary>
    Public Function Save_Config_Parameter(ByVal key As String, ByVal value As Object, ByVal fileName As String) As String
        Try
            Dim doc As New XmlDocument()
            If File.Exists(fileName) Then
                doc.Load(fileName)
            Else
                doc.LoadXml("<?xml version=""1.0"" encoding=""utf-8""?><configuration />")
            End If
            Dim node As XmlElement = FindKey(doc, key)
            If node Is Nothing Then
                Dim appSettings As XmlNode = doc.DocumentElement.SelectSingleNode("appSettings")
                If appSettings Is Nothing Then
                    appSettings = doc.DocumentElement.AppendChild(doc.CreateElement("appSettings"))
                End If
                node = CType(appSettings.AppendChild(doc.CreateElement("add")), XmlElement)
                node.SetAttribute("key", key)
            End If
            node.SetAttribute("value", CStr(value))
            doc.Save(fileName)
            Return ""
        Catch ex As Exception
            Return "Cannot save " & key & " in " & fileName & ": " & ex.Message
        End Try
    End Function

    ' appSettings keys match without regard to case.
    Private Shared Function FindKey(ByVal doc As XmlDocument, ByVal key As String) As XmlElement
        For Each node As XmlElement In doc.SelectNodes("/configuration/appSettings/add")
            If String.Equals(node.GetAttribute("key"), key, StringComparison.OrdinalIgnoreCase) Then
                Return node
            End If
        Next
        Return Nothing
    End Function

End Class
