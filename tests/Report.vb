Imports System.Collections.Specialized
Imports System.Net
Imports System.Text.RegularExpressions
Imports MySql.Data.MySqlClient

'The tests share the sample data and add their own documents: they run one at a time
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

'Talks to the report that start.sh serves, as a browser does, and adds test documents to its database
Public Module Report
    Public Const Url As String = "http://127.0.0.1:8080/InOutStockReport.aspx"
    Public LastHeaders As WebHeaderCollection

    Public Function Open(ByVal query As String, Optional ByVal pageUrl As String = Url) As String
        Using client As New WebClient With {.Encoding = Text.Encoding.UTF8}
            Return client.DownloadString(pageUrl & "?" & query)
        End Using
    End Function

    'Posts the page's form: its hidden fields, each select's chosen option, and then the given name and value pairs
    Public Function Post(ByVal query As String, ByVal page As String, ByVal ParamArray fields() As String) As String
        Dim form As New NameValueCollection
        For Each m As Match In Regex.Matches(page, "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            form(m.Groups(1).Value) = m.Groups(2).Value
        Next
        For Each m As Match In Regex.Matches(page, "<select name=""(\w+)"".*?</select>", RegexOptions.Singleline)
            form(m.Groups(1).Value) = Selected(page, m.Groups(1).Value)
        Next
        For i As Integer = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        Using client As New WebClient
            Dim answer As Byte() = client.UploadValues(Url & "?" & query, form)
            LastHeaders = client.ResponseHeaders
            Return Text.Encoding.UTF8.GetString(answer)
        End Using
    End Function

    'The value of the option that a select shows chosen
    Public Function Selected(ByVal page As String, ByVal name As String) As String
        Dim list As String = Regex.Match(page, "<select name=""" & name & """.*?</select>", RegexOptions.Singleline).Value
        Dim chosen As Match = Regex.Match(list, "selected=""selected"" value=""([^""]*)""")
        Return If(chosen.Success, chosen, Regex.Match(list, "value=""([^""]*)""")).Groups(1).Value
    End Function

    'The report table's rows, each as its non-empty cells joined by |
    Public Function Rows(ByVal page As String) As List(Of String)
        Dim result As New List(Of String)
        For Each m As Match In Regex.Matches(page, "<tr class=""row\d"" >(.*?)</tr>")
            Dim cells = Regex.Split(m.Groups(1).Value, "</td>").Select(Function(c) Regex.Replace(c, "<[^>]+>", "")).Where(Function(c) c <> "")
            result.Add(String.Join("|", cells))
        Next
        Return result
    End Function

    'Adds count documents from ID firstID + 1 on, each with one line of the material
    Public Sub AddDocuments(ByVal firstID As Integer, ByVal count As Integer, ByVal invID As Integer, ByVal documentTypeID As Integer, ByVal documentDate As Date, ByVal materialID As Integer, ByVal amount As Decimal)
        Execute("INSERT INTO Document (DocumentID,ProductLevelID,DocumentTypeID,DocumentNumber,DocumentDate) SELECT @ID+seq,@InvID,@TypeID,CONCAT('T-',@ID+seq),@Date FROM seq_1_to_10000 WHERE seq<=@Count",
                New MySqlParameter("@ID", firstID), New MySqlParameter("@Count", count), New MySqlParameter("@InvID", invID), New MySqlParameter("@TypeID", documentTypeID), New MySqlParameter("@Date", documentDate))
        Execute("INSERT INTO DocDetail (DocumentID,MaterialID,Amount) SELECT DocumentID,@MaterialID,@Amount FROM Document WHERE DocumentID>@ID AND DocumentID<=@ID+@Count",
                New MySqlParameter("@ID", firstID), New MySqlParameter("@Count", count), New MySqlParameter("@MaterialID", materialID), New MySqlParameter("@Amount", amount))
    End Sub

    'Removes the documents that the tests added, from ID 100000 on
    Public Sub RemoveDocuments()
        Execute("DELETE FROM DocDetail WHERE DocumentID>=100000")
        Execute("DELETE FROM Document WHERE DocumentID>=100000")
    End Sub

    Private Sub Execute(ByVal sql As String, ByVal ParamArray params() As MySqlParameter)
        Using cnn As MySqlConnection = New POSMySQL.POSControl.CDBUtil().EstablishConnection(), cmd As New MySqlCommand(sql, cnn)
            cmd.Parameters.AddRange(params)
            cmd.ExecuteNonQuery()
        End Using
    End Sub
End Module
