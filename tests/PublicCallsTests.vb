Imports Xunit

'The page's public calls, made as another page of the site makes them: a page that inherits the report and calls them in its request
Public Class PublicCallsTests
    <Fact>
    Public Sub StaffInfoAndTheExportTableAnswerInsideARequest()
        Dim src As String = IO.Path.GetFullPath("../../../../src/")
        Dim probe As String = src & "PublicCallsProbe.aspx"
        IO.File.WriteAllText(probe, IO.File.ReadAllText(src & "InOutStockReport.aspx").Replace("</form>",
            "<pre id=""probe""><%= StaffInfo(1) %>|<%= StaffInfo(99) %>|<% foreach (System.Data.DataRow row in PrepareDataReportInOutStockForExport(1, true, 1, DateTime.Today.Month, DateTime.Today.Year, DateTime.Today.Day, DateTime.Today.Month, DateTime.Today.Year, 1, -1, -1, """", 2).Rows) { %><%= row[""Detail""] %>=<%= row[""Remain""] %>|<% } %></pre></form>"))
        Try
            Dim page As String = Open("LangID=1&StaffID=1&StaffRoleID=1&InvenID=1", Url.Replace("InOutStockReport", "PublicCallsProbe"))
            Assert.Contains("<pre id=""probe"">Somchai  Jaidee||Group :Food=|Dept :Meat=|Pork=kg|เบิกสินค้า=15.00|รับสินค้า=23.00|รวม 2 รายการ=|-=|Dept :Vegetable=|Cabbage=kg|รับสินค้า=12.00|รวม 1 รายการ=|-=|Head Office=35.00|</pre>", page)
        Finally
            IO.File.Delete(probe)
        End Try
    End Sub
End Class
