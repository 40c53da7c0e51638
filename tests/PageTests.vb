Imports System.Globalization
Imports Xunit

'The page's jobs through the running host, as a browser sends them
Public Class PageTests
    ''' <summary>
    ''' English, staff 1, role 1, inventory 1; Post sends the same query again on every post back.
    ''' </summary>
    Private Const Query As String = "LangID=1&StaffID=1&StaffRoleID=1&InvenID=1"
    ''' <summary>
    ''' Formatted the way the report prints dates, month first with invariant digits, so expected
    ''' rows compare as text.
    ''' </summary>
    Private ReadOnly FirstDay As String = New Date(Today.Year, Today.Month, 1).ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)
    Private ReadOnly ToDate As String = Today.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)

    <Fact>
    Public Sub OpenShowsTheCriteriaInTheLanguageWithTheRoleInventories()
        Dim page As String = Open(Query)
        ' Every criteria control, button and message holder must be on the opened page.
        For Each id As String In {"form1", "lh1", "lh6", "lb1", "lb2", "ddlInv", "lb7", "RdoDocs_DdlDay", "RdoDocs_DdlMonth", "RdoDocs_DdlYear", "lb4", "ddlMaterialGroup", "lb8",
                                  "RdoDues_DdlDay", "RdoDues_DdlMonth", "RdoDues_DdlYear", "lb5", "ddlMaterialDept", "cbMaterialHasMovement", "lb9", "lb6", "txtMaterialCode",
                                  "btnSearch", "btnExportExcel", "xButton", "responseText", "msgResponse"}
            Assert.Contains("id=""" & id & """", page)
        Next
        Assert.Contains("<span id=""lb2"">Inventory</span>", page)
        Assert.Contains(">Search</button>", page)
        ' Opening alone shows the table head with an empty body until a search runs.
        Assert.Contains("<th nowrap=""nowrap"" style=""width:15%;"">Balance</th></tr></thead><tbody></tbody>", page)
        Assert.Contains("<option selected=""selected"" value=""1"">Head Office</option>", page)
        Assert.Contains("<option value=""2"">Siam Branch</option>", page)
        ' The defaults run from the first of this month to today; Selected falls back to a list's
        ' first option when none is marked.
        Assert.Equal({"1", Today.Month.ToString(), Today.Year.ToString(), Today.Day.ToString(), Today.Month.ToString(), Today.Year.ToString()},
                     {"RdoDocs_DdlDay", "RdoDocs_DdlMonth", "RdoDocs_DdlYear", "RdoDues_DdlDay", "RdoDues_DdlMonth", "RdoDues_DdlYear"}.Select(Function(name) Selected(page, name)))
        Assert.Contains(">" & CultureInfo.InvariantCulture.DateTimeFormat.GetMonthName(Today.Month) & "</option>", page)
        ' All is the chosen first option of the group list, ahead of the real groups.
        Assert.Matches("<option selected=""selected"" value=""-1"">-- All --</option>\s*<option value=""1"">Food</option>", page)
        Assert.Contains(">Meat</option>", page)
        Assert.DoesNotContain("Old Stock", page)
        Assert.DoesNotContain("Old Shelf", page)

        'Staff 2's role is 2, whatever role the address names
        page = Open("LangID=2&StaffID=2&StaffRoleID=1&InvenID=2")
        ' LangID 2 swaps the labels and month names.
        Assert.Contains("<span id=""lb2"">คลังสินค้า</span>", page)
        Assert.Contains(">มกราคม</option>", page)
        ' The inventory list then holds only Siam Branch, selected because InvenID is 2.
        Assert.Contains("<option selected=""selected"" value=""2"">Siam Branch</option>", page)
        Assert.DoesNotContain("Head Office", page)
    End Sub

    <Fact>
    Public Sub SearchShowsTheStockCardAndNothingForAnImpossibleDate()
        Dim page As String = Open(Query)
        ' Pork: out 5 gives 15, then in 8 gives 23. The grand balance of 45 exceeds 23 + 12
        ' because materials with no line in range still add their opening stock, and Rows keeps
        ' HTML entities, so the name stays encoded.
        Assert.Equal({"Group :Food", "Dept :Meat", "M001|Pork|kg",
                      "1.|" & FirstDay & "|RQ-0001|Requisition|0|5.00|15.00", "2.|" & ToDate & "|RC-0002|Receive|8.00|0|23.00", "Total 2 Document|8.00|5.00", "",
                      "M002|Chicken|kg", "Total 0 Document|0|0", "",
                      "Dept :Vegetable", "V001|Cabbage|kg", "1.|" & ToDate & "|RC-0002|Receive|12.00|0|12.00", "Total 1 Document|12.00|0", "",
                      "Group :Beverage", "Dept :Soft Drink", "D001|Cola &lt;330 ml&gt;|bottle", "Total 0 Document|0|0", "",
                      "Head Office|20.00|5.00|45.00"},
                     Rows(Post(Query, page, "__EVENTTARGET", "btnSearch")))

        ' Day 31 in month 2 cannot form a date, so the page renders the table head but no rows.
        Dim impossible As String = Post(Query, page, "__EVENTTARGET", "btnSearch", "RdoDocs_DdlDay", "31", "RdoDocs_DdlMonth", "2")
        Assert.Contains("Balance</th>", impossible)
        Assert.Empty(Rows(impossible))
    End Sub

    <Fact>
    Public Sub PageSelectShowsTheRowsOfThatPage()
        ' 5001 one-unit lines for material 3 in inventory 2, on top of the sample data, give 5,020
        ' rows: a page of 5000 and a second page of 20.
        AddDocuments(100000, 5001, 2, 1, New Date(Today.Year, Today.Month, 1), 3, 1)
        Try
            Dim branch As String = "LangID=1&StaffID=1&StaffRoleID=1&InvenID=2"
            Dim firstPage As String = Post(branch, Open(branch), "__EVENTTARGET", "btnSearch")
            Assert.Contains("View  1-5000 of 5,020", firstPage)
            ' Choosing page 2 in the display list posts back without naming any search event.
            Dim secondPage As String = Post(branch, firstPage, "ddlDisplay", "2")
            Assert.Contains("View  5001-5020 of 5,020", secondPage)
            ' Qualified because the local named rows would otherwise hide the Rows function, since
            ' VB names are case-insensitive.
            Dim rows As List(Of String) = Report.Rows(secondPage)
            Assert.Equal(20, rows.Count)
            Assert.EndsWith("|Receive|1.00|0|4990.00", rows(0))
            Assert.Equal("Siam Branch|5001.00|7.00|5044.00", rows.Last())
        Finally
            ' Removes the added documents even when an assert fails, because the tests share one
            ' database.
            RemoveDocuments()
        End Try
    End Sub

    <Fact>
    Public Sub ExportAnswersTheReportAsAnAttachmentAndNoFileForAnImpossibleDate()
        Dim page As String = Open(Query)
        Dim file As String = Post(Query, page, "__EVENTTARGET", "btnExportExcel")
        ' The file name carries a 14-digit stamp.
        Assert.Matches("^attachment; filename=ReportInOutStock_\d{14}\.xls$", LastHeaders("Content-Disposition"))
        ' The export holds the same rows that the search shows.
        Assert.Equal(Rows(Post(Query, page, "__EVENTTARGET", "btnSearch")), Rows(file))
        Assert.Contains("Head Office|20.00|5.00|45.00", Rows(file))

        Dim impossible As String = Post(Query, page, "__EVENTTARGET", "btnExportExcel", "RdoDocs_DdlDay", "31", "RdoDocs_DdlMonth", "2")
        ' An impossible date gives no attachment, only a message in msgResponse.
        Assert.Null(LastHeaders("Content-Disposition"))
        Assert.Matches("<span id=""msgResponse"">[^<]+</span>", impossible)
    End Sub
End Class
