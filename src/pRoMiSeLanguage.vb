Namespace pRoMiSeLanguage

    Public Class Language_Data
        Public Lang As String
    End Class

    Public Class pRoMiSeLanguage

        'The texts of a page's group in a language, from the language file; itemID -1 gives every item of the group in order
        Public Shared Function ListLangInfo(ByVal pageID As Integer, ByVal groupID As Integer, ByVal itemID As Integer, ByVal langID As Integer, ByVal filePath As String) As List(Of Language_Data)
            Dim doc As New System.Xml.XmlDocument
            doc.Load(filePath)
            Dim path As String = "/Languages/Item[@PageID='" & pageID & "' and @GroupID='" & groupID & "'" & If(itemID = -1, "", " and @ItemID='" & itemID & "'") & "]/Text[@LangID='" & langID & "']"
            Dim result As New List(Of Language_Data)
            For Each node As System.Xml.XmlNode In doc.SelectNodes(path)
                result.Add(New Language_Data With {.Lang = node.InnerText})
            Next
            Return result
        End Function

    End Class

End Namespace
