Imports System.Web.UI.WebControls
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports POSInventoryPOROModule.POSInventoryPOROModule
Imports POSInventoryStockCardModule
Imports pRoMiSeLanguage
Imports ClsWebInventory
Imports ClsWebInventory.Shops
Imports POSInventoryStockCardModule.StockCardModule
Imports System.Web

''' <summary>
''' Report page for stock movement. The user picks an inventory, a start date and an end date, an
''' optional material group, department and code, and whether to limit the report to materials with
''' movement. The page then renders the stock card as a paged HTML table into responseText, or sends
''' it as a download. Every report path goes through PrepareDataReportInOutStock, which calls
''' CreateStockCardInOutForBackOffice and turns its typed rows into table rows.
''' </summary>
Public Class Inventory_InOutStockReport
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Column heading labels. SetLanguage fills them from the language file, and both
    ''' PrepareColumns and PrepareDataReportInOutStock copy their Text into the table headers, so
    ''' they must be set before either of those runs.
    ''' </summary>
    Protected WithEvents lh1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lh2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lh3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lh4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lh5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lh6 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lb1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lb2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddlInv As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents RequiredFieldValidator7 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents lb7 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Day, month and year lists for the report's start date. StockCardData and ExportData combine
    ''' their three values into one DateTime.
    ''' </summary>
    Protected WithEvents RdoDocs_DdlDay As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents RdoDocs_DdlMonth As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents RdoDocs_DdlYear As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents RequiredFieldValidator1 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents RequiredFieldValidator2 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents RequiredFieldValidator3 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents lb4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddlMaterialGroup As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lb8 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Day, month and year lists for the report's end date, combined the same way as the start-date
    ''' lists.
    ''' </summary>
    Protected WithEvents RdoDues_DdlDay As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents RdoDues_DdlMonth As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents RdoDues_DdlYear As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents RequiredFieldValidator4 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents RequiredFieldValidator5 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents RequiredFieldValidator6 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents lb5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddlMaterialDept As Global.System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Its Checked state is passed as hasMovement to the stock card builder on every search and
    ''' every export.
    ''' </summary>
    Protected WithEvents cbMaterialHasMovement As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lb9 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lb6 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtMaterialCode As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnSearch As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnExportExcel As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents xButton As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Receives the rendered report table as raw HTML: first the heading-only table, then each page
    ''' of search results.
    ''' </summary>
    Protected WithEvents responseText As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Shows the exception message when building the report fails, for example when the chosen date
    ''' does not exist.
    ''' </summary>
    Protected WithEvents msgResponse As Global.System.Web.UI.WebControls.Label
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Database helper and the connection it opens in Page_Load. Every query on this page goes
    ''' through this pair, and Page_Unload closes the connection at the end of each request.
    ''' </summary>
    Dim objDB As New POSMySQL.POSControl.CDBUtil
    Dim objCnn As New MySql.Data.MySqlClient.MySqlConnection
    Dim xUtilsFunc As New UtilityFunction
    Dim formatObject As New FormatClass
#Region "Global Variable"
    Private Zero As Decimal = 0D
    Dim docData As POSInventoryPOROModule.Document_Data
    Dim objInv As POSInventoryPOROModule.POSInventoryPOROModule
    Dim InvC As System.Globalization.CultureInfo
    ''' <summary>
    ''' Inventory ID. Page_Load overwrites it from the InvenID query string before it is used.
    ''' </summary>
    Dim InvId As Integer = 1
    Dim toInvID As Integer = 0
    ''' <summary>
    ''' Language ID. It stays 2 when the query string has no numeric LangID, and it selects both the
    ''' label texts and the document type names.
    ''' </summary>
    Dim langID As Integer = 2
    Dim staffID As Integer = 2
    Dim staffRoleID As Integer = 2
    Dim ListLangData As New List(Of pRoMiSeLanguage.Language_Data)
    Dim pms_url As String = ""
    Private msgSave As String = "", msgApprove As String = "", msgCancel As String = "", msgDelete As String = ""
    Private DocumentTypeID As Integer = 1
    ''' <summary>
    ''' Set to 0 when the page was opened with InvenID 1, otherwise 1.
    ''' </summary>
    Dim headHQOrBranch As Integer = 0
    Private checkConHQ As Boolean = True
    Private objDBHQ As New POSMySQL.POSControl.CDBUtil
    Private objCnnHQ As New MySql.Data.MySqlClient.MySqlConnection
    Dim IPServer As String = ""
    Dim DBName As String = ""
#End Region


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Opened on every request, postbacks included, because the lookups below and any search
        ' made in this request need it.
        objCnn = objDB.EstablishConnection()

        ' A missing or non-numeric LangID keeps the default. For LangID=abc, IsNumeric fails and
        ' langID stays 2; StaffID below follows the same rule.
        If (Request.QueryString("LangID") IsNot Nothing) And IsNumeric(Request.QueryString("LangID")) Then
            langID = CInt(Request.QueryString("LangID"))
        End If
        If (Request.QueryString("StaffID") IsNot Nothing) And IsNumeric(Request.QueryString("StaffID")) Then
            staffID = CInt(Request.QueryString("StaffID"))
        End If
        'The role is the staff's own, as the database holds it; none for an unknown staff
        Dim staffData As Staff_Data = Nothing
        ' If() reads staffData only when the lookup returns True, so an unknown staff ID gives
        ' role 0 without touching a Nothing object. The role decides which inventories ShopInfo
        ' offers.
        staffRoleID = If(Staffs.StaffInfo(objDB, objCnn, staffID, staffData, ""), staffData.StaffRoleID, 0)


        ' Query suffix that carries the caller's context. For LangID 2, StaffID 5, role 3 and
        ' InvenID 1 it reads "&LangID=2&StaffID=5&StaffRoleID=3&InvenID=1".
        pms_url = "&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&InvenID=" & Request.QueryString("InvenID")

        Dim defaultInventory = New List(Of Shop_Data)

        Shops.InventoryDefault(objDB, objCnn, defaultInventory, "")
        ' Compares the raw query string value with 1. Only InvenID 1 counts as HQ; every other
        ' value counts as a branch.
        If Request.QueryString("InvenID") = 1 Then
            'default จะเป็น HQ
            headHQOrBranch = 0 'HQ
        Else
            headHQOrBranch = 1 'Branch
        End If


        InvId = CInt(Request.QueryString("InvenID"))
        docData = New POSInventoryPOROModule.Document_Data
        ' Built only after InvId, staffID and langID have been parsed, since the constructor takes
        ' all three.
        objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)
        ' Runs before the first-load block so that PrepareColumns finds the localized headings in
        ' lh1 to lh6.
        SetLanguage()
        xUtilsFunc.FormatParam(formatObject, langID, objCnn)
        InvC = New System.Globalization.CultureInfo("en-US")

        ' On first load only, fill the date lists and default the range to the 1st of the current
        ' month through today; on the 15th, the report covers the 1st to the 15th of the same
        ' month and year. Setting each SelectedValue relies on the current year, month and day
        ' being among the list entries. Postbacks keep the lists from view state, so they are not
        ' refilled.
        If Not Page.IsPostBack Then
            ShowYear(0)
            RdoDocs_DdlYear.SelectedValue = Now.Year
            ShowDueYear()
            RdoDues_DdlYear.SelectedValue = Now.Year

            ShowMonth(0)
            RdoDocs_DdlMonth.SelectedValue = Now.Month
            ShowDueMonth()
            RdoDues_DdlMonth.SelectedValue = Now.Month

            ShowDay(0)
            RdoDocs_DdlDay.SelectedValue = 1
            ShowDueDay()
            RdoDues_DdlDay.SelectedValue = Now.Day

            'ชื่อร้าน
            ShopInfo(0)

            ' ShopInfo must run first so that ddlInv holds the inventories this role may view. The
            ' inventory named by InvenID is then preselected.
            ddlInv.SelectedValue = InvId

            'Show Material group
            ListMaterialGroup()

            'Show Material dept
            ListMaterialDept()

            Dim dtStockData As New DataTable

            'Display table
            PrepareColumns()
        End If

        ' The pager is a plain HTML select named ddlDisplay, rendered in the report footer rather
        ' than as a server control, so its value is read from the posted form. Its onchange
        ' submits the form, and this block re-runs the search with the criteria still held in the
        ' server controls, so the chosen page is shown.
        If Request.Form("ddlDisplay") IsNot Nothing Then
            If IsNumeric(Request.Form("ddlDisplay")) Then
                'Search Data
                StockCardData(cbMaterialHasMovement.Checked, ddlInv.SelectedValue, CInt(RdoDocs_DdlDay.SelectedValue), CInt(RdoDocs_DdlMonth.SelectedValue), CInt(RdoDocs_DdlYear.SelectedValue), CInt(RdoDues_DdlDay.SelectedValue), CInt(RdoDues_DdlMonth.SelectedValue), CInt(RdoDues_DdlYear.SelectedValue), CInt(ddlMaterialGroup.SelectedValue), CInt(ddlMaterialDept.SelectedValue), txtMaterialCode.Text, langID)

            End If
        End If

    End Sub

#Region "Language"

    Public Sub SetLanguage()
        ' Any failure, such as a missing file or a section with fewer entries than are read here,
        ' is swallowed and leaves the remaining labels with their markup text.
        Try
            Dim i As Integer = 0
            Dim FileName As String = "Language02.xml"
            Dim sFilePath As String
            ' The resource path is the application's physical root plus Resources\Language02.xml,
            ' whatever langID is; langID is passed to ListLangInfo separately.
            sFilePath = Request.PhysicalApplicationPath
            sFilePath = sFilePath & "\Resources\"
            sFilePath = sFilePath + FileName

            ' Each ListLangInfo call returns texts by position for one section. The first section
            ' holds button captions, the second holds criteria labels and the third holds the
            ' table headings.
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10013, 1, -1, langID, sFilePath)
            btnSearch.InnerText = ListLangData(0).Lang
            btnExportExcel.InnerText = ListLangData(1).Lang

            'Criteria label
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10013, 2, -1, langID, sFilePath)
            lb1.Text = ListLangData(0).Lang
            lb2.Text = ListLangData(1).Lang

            ' Position 2 of the criteria section is skipped, so lb4 takes position 3. Label
            ' numbers follow the resource positions, not a running count.
            lb4.Text = ListLangData(3).Lang
            lb5.Text = ListLangData(4).Lang
            lb6.Text = ListLangData(5).Lang
            lb7.Text = ListLangData(6).Lang
            lb8.Text = ListLangData(7).Lang
            lb9.Text = ListLangData(8).Lang

            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10013, 3, -1, langID, sFilePath)
            lh1.Text = ListLangData(0).Lang
            lh2.Text = ListLangData(1).Lang
            lh3.Text = ListLangData(2).Lang
            lh4.Text = ListLangData(3).Lang
            lh5.Text = ListLangData(4).Lang
            lh6.Text = ListLangData(5).Lang

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills the start-year list. With selYear 0 it adds every year from the shared date source.
    ''' With any other value it adds only the matching year, and leaves the list empty if no entry
    ''' matches.
    ''' </summary>
    Sub ShowYear(ByVal selYear As Integer)
        RdoDocs_DdlYear.Items.Clear()
        Dim yearTable As List(Of ClsWebInventory.DropDownListDate_Data) = Shops.DropDownListDate.Year(langID, 3)

        If yearTable.Count > 0 Then
            Dim yearList As ListItem
            If selYear = 0 Then
                For i As Integer = 0 To yearTable.Count - 1
                    yearList = New ListItem()
                    yearList.Text = yearTable(i).Text
                    yearList.Value = yearTable(i).Value
                    RdoDocs_DdlYear.Items.Add(yearList)
                Next
            Else
                For j As Integer = 0 To yearTable.Count - 1
                    If selYear = yearTable(j).Value Then
                        yearList = New ListItem()
                        yearList.Text = yearTable(j).Text
                        yearList.Value = yearTable(j).Value
                        RdoDocs_DdlYear.Items.Add(yearList)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the end-year list with every entry; unlike ShowYear, it has no single-year mode.
    ''' </summary>
    Sub ShowDueYear()
        RdoDues_DdlYear.Items.Clear()
        Dim yearTable As List(Of ClsWebInventory.DropDownListDate_Data) = Shops.DropDownListDate.Year(langID, 3)

        If yearTable.Count > 0 Then
            Dim yearList As ListItem

            For i As Integer = 0 To yearTable.Count - 1
                yearList = New ListItem()
                yearList.Text = yearTable(i).Text
                yearList.Value = yearTable(i).Value
                RdoDues_DdlYear.Items.Add(yearList)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills the start-month list with the same two modes as ShowYear: 0 adds every month, any
    ''' other value adds only that month.
    ''' </summary>
    Sub ShowMonth(ByVal selMonth As Integer)
        RdoDocs_DdlMonth.Items.Clear()
        Dim monthTable As List(Of ClsWebInventory.DropDownListDate_Data) = Shops.DropDownListDate.Month(langID)

        If monthTable.Count > 0 Then
            Dim monthList As ListItem
            If selMonth = 0 Then
                For i As Integer = 0 To monthTable.Count - 1
                    monthList = New ListItem()
                    monthList.Text = monthTable(i).Text
                    monthList.Value = monthTable(i).Value
                    RdoDocs_DdlMonth.Items.Add(monthList)
                Next
            Else
                For j As Integer = 0 To monthTable.Count - 1
                    If selMonth = monthTable(j).Value Then
                        monthList = New ListItem()
                        monthList.Text = monthTable(j).Text
                        monthList.Value = monthTable(j).Value
                        RdoDocs_DdlMonth.Items.Add(monthList)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the end-month list with every month.
    ''' </summary>
    Sub ShowDueMonth()
        RdoDues_DdlMonth.Items.Clear()
        Dim monthTable As List(Of ClsWebInventory.DropDownListDate_Data) = Shops.DropDownListDate.Month(langID)

        If monthTable.Count > 0 Then
            Dim monthList As ListItem

            For i As Integer = 0 To monthTable.Count - 1
                monthList = New ListItem()
                monthList.Text = monthTable(i).Text
                monthList.Value = monthTable(i).Value
                RdoDues_DdlMonth.Items.Add(monthList)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills the start-day list with the same 0-means-all rule. Page_Load then selects day 1.
    ''' </summary>
    Sub ShowDay(ByVal selDay As Integer)
        RdoDocs_DdlDay.Items.Clear()
        Dim dayTable As List(Of ClsWebInventory.DropDownListDate_Data) = Shops.DropDownListDate.Day(langID)

        If dayTable.Count > 0 Then
            Dim dayList As ListItem
            If selDay = 0 Then
                For i As Integer = 0 To dayTable.Count - 1
                    dayList = New ListItem()
                    dayList.Text = dayTable(i).Text
                    dayList.Value = dayTable(i).Value
                    RdoDocs_DdlDay.Items.Add(dayList)
                Next
            Else
                For j As Integer = 0 To dayTable.Count - 1
                    If selDay = dayTable(j).Value Then
                        dayList = New ListItem()
                        dayList.Text = dayTable(j).Text
                        dayList.Value = dayTable(j).Value
                        RdoDocs_DdlDay.Items.Add(dayList)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the end-day list with every day. Page_Load then selects today's day.
    ''' </summary>
    Sub ShowDueDay()
        RdoDues_DdlDay.Items.Clear()
        Dim dayTable As List(Of ClsWebInventory.DropDownListDate_Data) = Shops.DropDownListDate.Day(langID)

        If dayTable.Count > 0 Then
            Dim dayList As ListItem
            For i As Integer = 0 To dayTable.Count - 1
                dayList = New ListItem()
                dayList.Text = dayTable(i).Text
                dayList.Value = dayTable(i).Value
                RdoDues_DdlDay.Items.Add(dayList)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills ddlInv with the inventories GetInventoryViewForStock returns for the current staff
    ''' role. Each item shows ProductLevelName and posts ProductLevelID, and item i takes
    ''' shopData(i) in the order returned.
    ''' </summary>
    Sub ShopInfo(ByVal selShop As Integer)
        Dim shopData As New List(Of Shop_Data)
        shopData = Shops.GetInventoryViewForStock(objDB, objCnn, staffRoleID)

        ddlInv.Items.Clear()
        If ddlInv.Items.Count = 0 Then
            For i As Integer = 0 To shopData.Count - 1
                ddlInv.Items.Insert(i, shopData(i).ProductLevelName)
                ddlInv.Items(i).Value = shopData(i).ProductLevelID
            Next
        End If
    End Sub

    ''' <summary>
    ''' Looks up a staff member and returns the first and last name joined by two spaces, or an
    ''' empty string when the lookup fails.
    ''' </summary>
    Public Function StaffInfo(ByVal staffId As Integer) As String
        Dim errMsg As String = ""
        Dim staffData As ClsWebInventory.Staff_Data = Nothing
        Dim result As String = ""
        If Staffs.StaffInfo(objDB, objCnn, staffId, staffData, errMsg) Then
            result = staffData.StaffFirstName & "  " & staffData.StaffLastName
        Else
            result = ""
        End If
        Return result
    End Function

#End Region

    ''' <summary>
    ''' Closes the connection opened in Page_Load. Unload fires after rendering, so every query of
    ''' the request has finished by then.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub

    ''' <summary>
    ''' Binds all non-deleted material groups, then inserts "-- All --" at position 0 with value -1.
    ''' The insert must follow DataBind, which rebuilds the items and would drop it. Value -1 is
    ''' what ListMaterialDept tests as "no group filter", and what a search passes on when All is
    ''' chosen.
    ''' </summary>
    Private Sub ListMaterialGroup()
        Dim dtMaterialGroup As New DataTable
        dtMaterialGroup = objDB.List("SELECT MaterialGroupID,MaterialGroupName FROM MaterialGroup WHERE Deleted=0", objCnn)

        ddlMaterialGroup.DataTextField = "MaterialGroupName"
        ddlMaterialGroup.DataValueField = "MaterialGroupID"
        ddlMaterialGroup.DataSource = dtMaterialGroup
        ddlMaterialGroup.DataBind()
        ddlMaterialGroup.Items.Insert(0, "-- All --")
        ddlMaterialGroup.Items(0).Value = -1

    End Sub
    ''' <summary>
    ''' Binds non-deleted departments, narrowed to the selected group when one is chosen (a value
    ''' above -1), and puts its own "-- All --" with value -1 first. On this page it runs only on
    ''' first load, right after ListMaterialGroup, while the group list still sits on "-- All --",
    ''' so every non-deleted department is listed.
    ''' </summary>
    Private Sub ListMaterialDept()
        Dim dtMaterialDept As DataTable
        Dim strSQL As String = ""

        strSQL = "SELECT MaterialDeptID,MaterialDeptName FROM MaterialDept  WHERE Deleted=0"
        If (ddlMaterialGroup.SelectedValue > -1) Then
            ' CInt turns the posted value into a number before it is appended, so for group 4 the
            ' clause reads " AND MaterialGroupID=4".
            strSQL = strSQL & " AND MaterialGroupID=" & CInt(ddlMaterialGroup.SelectedValue)
        End If

        dtMaterialDept = objDB.List(strSQL, objCnn)

        ddlMaterialDept.DataTextField = "MaterialDeptName"
        ddlMaterialDept.DataValueField = "MaterialDeptID"
        ddlMaterialDept.DataSource = dtMaterialDept
        ddlMaterialDept.DataBind()
        ddlMaterialDept.Items.Insert(0, "-- All --")
        ddlMaterialDept.Items(0).Value = -1
    End Sub

    ''' <summary>
    ''' Renders the empty report table (headings, an empty body and a pager row) into responseText,
    ''' so the first load shows the column layout before any search. There are seven columns, a
    ''' "No." column plus the six localized headings, matching the footer's colspan of 7.
    ''' </summary>
    Private Sub PrepareColumns()
        Dim errorMsg As String = ""
        Dim strSQL As New System.Text.StringBuilder

        Dim intDisplay = 0
        Dim paramRefNo As String = ""

        'Display Table Status
        strSQL = New System.Text.StringBuilder()
        strSQL.Append("<table class=""adminlist"" cellspacing=""1"">")

        strSQL.Append("<thead>")
        strSQL.Append("<tr style=""height:30px;"">")
        strSQL.Append("<th style=""width:2%;"">No.</th>")
        strSQL.Append("<th nowrap=""nowrap"" style=""width:15%;"">" & lh1.Text & "</th>")
        strSQL.Append("<th nowrap=""nowrap"" style=""width:15%;"">" & lh2.Text & "</th>")
        strSQL.Append("<th nowrap=""nowrap"" style=""width:15%;"">" & lh3.Text & "</th>")
        strSQL.Append("<th nowrap=""nowrap"" style=""width:15%;"">" & lh4.Text & "</th>")
        strSQL.Append("<th nowrap=""nowrap"" style=""width:15%;"">" & lh5.Text & "</th>")
        strSQL.Append("<th nowrap=""nowrap"" style=""width:15%;"">" & lh6.Text & "</th>")
        strSQL.Append("</tr>")
        strSQL.Append("</thead>")

        strSQL.Append("<tbody>")

        strSQL.Append("</tbody>")
        strSQL.Append("<tfoot>")
        strSQL.Append("<tr style=""height:25px;"">")
        strSQL.Append("<td colspan=""7"">")
        strSQL.Append("<div class=""pagination"">")

        strSQL.Append("</div>")
        strSQL.Append("</td>")
        strSQL.Append("</tr>")
        strSQL.Append("</tfoot>")
        strSQL.Append("</table>")

        responseText.InnerHtml = strSQL.ToString()

    End Sub

    ''' <summary>
    ''' Builds a DataTable of six text columns from the same stock card rows the HTML report uses:
    ''' one output row per input row, with no paging. viewReportBy picks builder mode 1 or 2; any
    ''' other value leaves the source empty and returns only the column definitions.
    ''' </summary>
    Public Function PrepareDataReportInOutStockForExport(viewReportBy As Integer, hasMovement As Boolean, fromDay As Integer, fromMonth As Integer, fromYear As Integer, toDay As Integer, toMonth As Integer, toYear As Integer, groupOfInvId As Integer, mGroupId As Integer, mDeptId As Integer, mCode As String, langId As Integer) As DataTable
        Dim result = New DataTable
        Dim do_result = New DataTable
        Dim resultNew = New DataTable
        Dim errMsg As String = ""
        Dim strSQL As New System.Text.StringBuilder


        Dim addSearchParameter As String = ""

        Dim pageNumber As Integer = 1
        Dim pageSize As Integer = 5000
        Dim listCount As Integer = 0

        Dim startRowNumber As Integer = 0
        Dim maximumRows As Integer = pageSize
        Dim pageNumberStart As Integer = 0
        Dim pageNumberEnd As Integer = 0

        'Local token .not for user login
        Dim token As String = Session.SessionID
        Dim paramRefNo As String = ""
        ' Lookups for the Detail column: document type names in the requested language, and
        ' inventory names for the subtotal row.
        Dim DocumentTypeResult As DataTable = ListDocument(langId)
        Dim InvDataResult As DataTable = ListInvData()

        Select Case viewReportBy
            Case 1
                CreateStockCardInOutForBackOffice(objDB, objCnn, 1, hasMovement, groupOfInvId, fromDay, fromMonth, fromYear, toDay, toMonth, toYear, mGroupId, mDeptId, mCode, 0, 0, 0, 0, 2, token, result, paramRefNo)
            Case 2
                CreateStockCardInOutForBackOffice(objDB, objCnn, 2, hasMovement, groupOfInvId, fromDay, fromMonth, fromYear, toDay, toMonth, toYear, mGroupId, mDeptId, mCode, 0, 0, 0, 0, 2, token, result, paramRefNo)
            Case Else
        End Select

        resultNew = New DataTable
        resultNew.Clear()
        resultNew.Columns.Add("Date")
        resultNew.Columns.Add("DocumentNo")
        resultNew.Columns.Add("Detail")
        resultNew.Columns.Add("Receive")
        resultNew.Columns.Add("Spend")
        resultNew.Columns.Add("Remain")
        If result.Rows.Count > 0 Then
            Dim rowItem As DataRow
            Dim Doc_Items_Pos As Integer = 0
            For i As Integer = 0 To result.Rows.Count - 1
                rowItem = resultNew.NewRow()
                ' Each LineType fills the six columns differently. 6 is a material heading, 5 a
                ' group or department heading, 4 a blank separator, 3 a material total, 2 one
                ' document and 1 the inventory subtotal.
                Select Case result.Rows(i)("LineType")
                    Case 6

                        rowItem("Date") = ""
                        ' The material code and unit go into the DocumentNo and Remain columns, so
                        ' the heading row lines up with the document rows beneath it.
                        rowItem("DocumentNo") = result.Rows(i)("MaterialCode")
                        rowItem("Detail") = result.Rows(i)("MaterialName")
                        rowItem("Receive") = ""
                        rowItem("Spend") = ""
                        rowItem("Remain") = result.Rows(i)("UnitName")

                    Case 5

                        rowItem("Date") = ""
                        rowItem("DocumentNo") = ""
                        ' Both IDs at -1 mark a group heading; a department ID with MaterialID -1
                        ' marks a department heading. For MaterialDeptID 7 and MaterialID -1,
                        ' Detail reads "Dept :" followed by the department name; for any other
                        ' pair, Detail is left unset.
                        If result.Rows(i)("MaterialDeptID") = -1 And result.Rows(i)("MaterialID") = -1 Then
                            rowItem("Detail") = "Group :" & result.Rows(i)("MaterialGroupName")
                        ElseIf result.Rows(i)("MaterialDeptID") <> -1 And result.Rows(i)("MaterialID") = -1 Then
                            rowItem("Detail") = "Dept :" & result.Rows(i)("MaterialDeptName")
                        End If
                        rowItem("Receive") = ""
                        rowItem("Spend") = ""
                        rowItem("Remain") = ""

                    Case 4

                        rowItem("Date") = ""
                        rowItem("DocumentNo") = ""
                        rowItem("Detail") = "-"
                        rowItem("Receive") = ""
                        rowItem("Spend") = ""
                        rowItem("Remain") = ""

                    Case 3

                        rowItem("Date") = ""
                        rowItem("DocumentNo") = ""
                        ' Only langId 1 gets English: for DocumentAmount 4 the text reads "Total 4
                        ' Document". Language 2 and every other value get the Thai wording.
                        If langId = 1 Then
                            rowItem("Detail") = ("Total " & result.Rows(i)("DocumentAmount") & " Document")
                        ElseIf langId = 2 Then
                            rowItem("Detail") = ("รวม " & result.Rows(i)("DocumentAmount") & " รายการ")
                        Else
                            rowItem("Detail") = ("รวม " & result.Rows(i)("DocumentAmount") & " รายการ")
                        End If

                        rowItem("Receive") = (result.Rows(i)("InAmount"))
                        rowItem("Spend") = (result.Rows(i)("OutAmount"))
                        rowItem("Remain") = ""

                    Case 2

                        rowItem("Date") = result.Rows(i)("DocumentDate")
                        rowItem("DocumentNo") = result.Rows(i)("DocumentNumber")

                        ' The document type name is looked up by ID in the language-specific list.
                        ' The first match is used, and no match leaves Detail empty.
                        Dim criteria As String = "DocumentTypeID=" & result.Rows(i)("DocumentTypeID")
                        Dim DocumentTypeRows As DataRow() = DocumentTypeResult.Select(criteria)
                        If DocumentTypeRows.GetUpperBound(0) >= 0 Then
                            rowItem("Detail") = DocumentTypeRows(0)("DocumentTypeName")
                        Else
                            rowItem("Detail") = ""
                        End If

                        rowItem("Receive") = result.Rows(i)("InAmount")
                        rowItem("Spend") = result.Rows(i)("OutAmount")
                        rowItem("Remain") = result.Rows(i)("BalanceAmount")

                    Case 1

                        rowItem("Date") = ""
                        rowItem("DocumentNo") = ""
                        ' The subtotal is labelled with the name of the inventory chosen for the
                        ' report (groupOfInvId), not with a value from the row itself. Spend stays
                        ' blank on this line.
                        Dim criteria As String = "ProductLevelID=" & groupOfInvId
                        Dim InvDataRows As DataRow() = InvDataResult.Select(criteria)
                        If InvDataRows.GetUpperBound(0) >= 0 Then
                            rowItem("Detail") = InvDataRows(0)("ProductLevelName")
                        Else
                            rowItem("Detail") = ""
                        End If

                        rowItem("Receive") = result.Rows(i)("InAmount")
                        rowItem("Spend") = ""
                        rowItem("Remain") = result.Rows(i)("BalanceAmount")

                End Select
                resultNew.Rows.Add(rowItem)
            Next
        End If

        Return resultNew

    End Function

    ''' <summary>
    ''' Search entry point used by Page_Load's pager branch and by the Search button. It turns the
    ''' six date parts into two DateTime values. An impossible date, such as day 31 in a 30-day
    ''' month, throws, and the message is shown in msgResponse. It then renders in mode 1; the HTML
    ''' lands in responseText inside PrepareDataReportInOutStock, and the copy returned in
    ''' reportHtml goes no further.
    ''' </summary>
    Private Sub StockCardData(materialHasMovement As Boolean, groupOfInvId As String, dayFrom As Integer, monthFrom As Integer, yearFrom As Integer, dayTo As Integer, monthTo As Integer, yearTo As Integer, materialGroupId As Integer, materialDeptId As Integer, materialCode As String, langId As Integer)
        Dim resultData As DataTable = New DataTable
        Dim dateFrom As DateTime
        Dim dateTo As DateTime
        Dim result As New DataTable
        Dim errMessage As String = ""
        Dim token As String = Session.SessionID

        Dim pageNumber As Integer = 1
        Dim pageSize As Integer = 5000
        Dim listCount As Integer = 0

        Dim startRowNumber As Integer = 0
        Dim maximumRows As Integer = pageSize
        Dim pageNumberStart As Integer = 0
        Dim pageNumberEnd As Integer = 0

        Dim result_data As New DataTable
        Dim reportHtml As String = ""


        Dim errorMsg As String = ""
        Dim strSQL As New System.Text.StringBuilder

        Dim intDisplay = 0

        Dim paramRefNo As String = ""

        Try

            dateFrom = New DateTime(yearFrom, monthFrom, dayFrom)
            dateTo = New DateTime(yearTo, monthTo, dayTo)

            ' Day, month and year are read back from the DateTime values, so they equal the
            ' dropdown values whenever no exception was thrown.
            PrepareDataReportInOutStock(1, materialHasMovement, dateFrom.Day, dateFrom.Month, dateFrom.Year, dateTo.Day, dateTo.Month, dateTo.Year, CInt(groupOfInvId), materialGroupId, materialDeptId, materialCode, langId, reportHtml)

        Catch ex As Exception
            msgResponse.Text = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Builds the report HTML. It asks CreateStockCardInOutForBackOffice for the stock card rows of
    ''' the given inventory, range and filters, keyed by the session ID. It renders one page of at
    ''' most 5000 rows plus a page selector, then both returns the HTML in resultData and puts it
    ''' into responseText. Search and export share this method, so a change here changes both
    ''' outputs.
    ''' </summary>
    Public Sub PrepareDataReportInOutStock(viewReportBy As Integer, hasMovement As Boolean, fromDay As Integer, fromMonth As Integer, fromYear As Integer, toDay As Integer, toMonth As Integer, toYear As Integer, groupOfInvId As Integer, mGroupId As Integer, mDeptId As Integer, mCode As String, langId As Integer, ByRef resultData As String)
        Dim errorMsg As String = ""
        Dim strSQL As New System.Text.StringBuilder

        Dim intDisplay As Integer
        ' Page number to show. It is 1 when the form has no ddlDisplay (the first search), the
        ' posted value when that is numeric, or else a numeric ddlDisplay from the query string.
        ' If none of these applies, it stays 0.
        If Request.Form("ddlDisplay") Is Nothing Then
            intDisplay = 1
        ElseIf IsNumeric(Request.Form("ddlDisplay")) Then
            intDisplay = CInt(Request.Form("ddlDisplay"))
        ElseIf IsNumeric(Request.QueryString("ddlDisplay")) Then
            intDisplay = CInt(Request.QueryString("ddlDisplay"))
        End If

        Dim paramRefNo As String = ""

        Dim addSearchParameter As String = ""

        Dim pageNumber As Integer = 1
        Dim pageSize As Integer = 5000
        Dim listCount As Integer = 0

        Dim startRowNumber As Integer = 0
        Dim maximumRows As Integer = pageSize
        Dim pageNumberStart As Integer = 0
        Dim pageNumberEnd As Integer = 0

        Dim StockCardInOut As New DataTable

        'Local token .not for user login
        Dim token As String = Session.SessionID

        Dim DocumentTypeResult As DataTable = ListDocument(langId)
        Dim InvDataResult As DataTable = ListInvData()

        ' The third argument selects the builder's mode. Only 1 and 2 fill StockCardInOut; any
        ' other value renders the headings with an empty body.
        Select Case viewReportBy
            Case 1
                CreateStockCardInOutForBackOffice(objDB, objCnn, 1, hasMovement, groupOfInvId, fromDay, fromMonth, fromYear, toDay, toMonth, toYear, mGroupId, mDeptId, mCode, 0, 0, 0, 0, 2, token, StockCardInOut, paramRefNo)

            Case 2

                CreateStockCardInOutForBackOffice(objDB, objCnn, 2, hasMovement, groupOfInvId, fromDay, fromMonth, fromYear, toDay, toMonth, toYear, mGroupId, mDeptId, mCode, 0, 0, 0, 0, 2, token, StockCardInOut, paramRefNo)
        End Select
        Dim resultDisplayData As String = ""
        Dim intNumber As Integer = 0


        'Display Table Status
        strSQL = New System.Text.StringBuilder()
        strSQL.Append("<table class=""adminlist"" cellspacing=""1"">")

        strSQL.Append("<thead>")
        strSQL.Append("<tr style=""height:30px;"">")
        strSQL.Append("<th style=""width:2%;"">No.</th>")
        ' These headings use narrower fixed widths than those in PrepareColumns, and the third
        ' heading has no width, so it takes the remaining space.
        strSQL.Append("<th nowrap=""nowrap"" style=""width:10%;"">" & lh1.Text & "</th>")
        strSQL.Append("<th nowrap=""nowrap"" style=""width:15%;"">" & lh2.Text & "</th>")
        strSQL.Append("<th nowrap=""nowrap"">" & lh3.Text & "</th>")
        strSQL.Append("<th nowrap=""nowrap"" style=""width:10%;"">" & lh4.Text & "</th>")
        strSQL.Append("<th nowrap=""nowrap"" style=""width:10%;"">" & lh5.Text & "</th>")
        strSQL.Append("<th nowrap=""nowrap"" style=""width:10%;"">" & lh6.Text & "</th>")
        strSQL.Append("</tr>")
        strSQL.Append("</thead>")

        strSQL.Append("<tbody>")
        Dim cntData As Integer = 0
        Dim totalRowsInDatabase As Integer = 0
        Dim pageAll As Integer = 0
        Dim fromRow As Integer = 0
        Dim toRow As Integer = 0
        If StockCardInOut.Rows.Count > 0 Then


            Dim Doc_Items_Pos As Integer = 0
            Dim sumAmount As Decimal = 0
            Dim intCount As Integer = 0
            Dim dateTemp As String = ""
            Dim intCntData_Detail As Integer = StockCardInOut.Rows.Count
            cntData = StockCardInOut.Rows.Count
            Dim dPage As Integer = 1
            Dim lastPage As Integer = 0
            Dim totalRowsInPage As Integer = 0
            Dim cntDisplay As Integer = 0
            Dim cntDen As Integer = 0

            ' Total number of records stored in the Database
            totalRowsInDatabase = StockCardInOut.Rows.Count
            'Convert number of Records to Pages
            pageAll = System.Math.Ceiling(totalRowsInDatabase / pageSize)
            resultDisplayData = "<span>View  " & totalRowsInDatabase & " records</div>"

            ' VB's / operator gives a fractional quotient, so Ceiling rounds up: 12,000 rows give
            ' 2.4 and thus 3 pages. A page number beyond the last is pulled back to the last page.
            ' Page 2 then covers rows 5000 to 9999 and page 3 covers rows 10000 to 11999, since
            ' the last page always ends at the final row.
            If intDisplay > pageAll Then
                intDisplay = pageAll
                ' row number of the first row to display on page
                fromRow = ((pageAll - 1) * pageSize)
            Else
                'row number of the first row to display on page
                fromRow = ((intDisplay - 1) * pageSize)
            End If
            If intDisplay = pageAll Then
                toRow = (totalRowsInDatabase - 1)
            Else
                toRow = fromRow + (pageSize - 1)
            End If
            'Current Page Number
            dPage = 1
            'last Page Number
            lastPage = pageAll

            ' Each row i of the builder's output becomes one table row. intNumber alternates the
            ' row1 and row0 classes, so rows stripe by their position on the page.
            For i As Integer = fromRow To toRow
                If intNumber = 0 Then
                    strSQL.Append("<tr class=""row1"" >")
                    intNumber = 1
                Else
                    strSQL.Append("<tr class=""row0"" >")
                    intNumber = 0
                End If

                ' ----------------------Detail----------------------
                Select Case StockCardInOut.Rows(i)("LineType")
                    Case 6 'header product

                        strSQL.Append("<td style=""text-align:left;""></td>")
                        strSQL.Append("<td style=""text-align:left;""></td>")
                        ' Text values from the data are HTML-encoded before they are placed in
                        ' cells. The amounts and the document date further down are appended in
                        ' their default string form.
                        strSQL.Append("<td style=""text-align:left;""><b>" & HttpUtility.HtmlEncode(StockCardInOut.Rows(i)("MaterialCode")) & "</b></td>")
                        strSQL.Append("<td style=""text-align:left;""><b>" & HttpUtility.HtmlEncode(StockCardInOut.Rows(i)("MaterialName")) & "</b></td>")
                        strSQL.Append("<td style=""text-align:center;""></td>")
                        strSQL.Append("<td style=""text-align:center;""></td>")
                        strSQL.Append("<td style=""text-align:center;""><b>" & HttpUtility.HtmlEncode(StockCardInOut.Rows(i)("UnitName")) & "</b></td>")
                        ' Doc_Items_Pos numbers the document lines within one block and is reset
                        ' by every non-document line. A material heading followed by three
                        ' documents therefore shows 1., 2. and 3.
                        Doc_Items_Pos = 0
                    Case 5 'header product Group Dept

                        strSQL.Append("<td style=""text-align:left;""></td>")
                        strSQL.Append("<td style=""text-align:left;""></td>")
                        ' Same group-versus-department test as in the export: both IDs at -1 give
                        ' "Group :", and a department ID with MaterialID -1 gives "Dept :".
                        If StockCardInOut.Rows(i)("MaterialDeptID") = -1 And StockCardInOut.Rows(i)("MaterialID") = -1 Then
                            strSQL.Append("<td style=""text-align:left;""><b>Group :" & HttpUtility.HtmlEncode(StockCardInOut.Rows(i)("MaterialGroupName")) & "</b></td>")
                        ElseIf StockCardInOut.Rows(i)("MaterialDeptID") <> -1 And StockCardInOut.Rows(i)("MaterialID") = -1 Then
                            strSQL.Append("<td style=""text-align:left;""><b>Dept :" & HttpUtility.HtmlEncode(StockCardInOut.Rows(i)("MaterialDeptName")) & "</b></td>")
                        End If

                        strSQL.Append("<td style=""text-align:left;""></td>")
                        strSQL.Append("<td style=""text-align:center;""></td>")
                        strSQL.Append("<td style=""text-align:center;""></td>")
                        strSQL.Append("<td style=""text-align:center;""></td>")
                        Doc_Items_Pos = 0

                    Case 4

                        ' Separator line: a single cell spanning all seven columns.
                        strSQL.Append("<td colspan=""7"">")
                        Doc_Items_Pos = 0
                    Case 3 'footer product

                        strSQL.Append("<td style=""text-align:left;""></td>")
                        strSQL.Append("<td style=""text-align:left;""></td>")
                        strSQL.Append("<td style=""text-align:center;""></td>")
                        ' Material totals: the document count goes in the fourth column, then the
                        ' summed in and out amounts. The balance column stays empty.
                        strSQL.Append("<td style=""text-align:left;""><b>Total " & StockCardInOut.Rows(i)("DocumentAmount") & " Document</b></td>")
                        strSQL.Append("<td style=""text-align:center;""><b>" & StockCardInOut.Rows(i)("InAmount") & "</b></td>")
                        strSQL.Append("<td style=""text-align:center;""><b>" & StockCardInOut.Rows(i)("OutAmount") & "</b></td>")
                        strSQL.Append("<td style=""text-align:center;""></td>")
                        Doc_Items_Pos = 0
                    Case 2   ' Detail 

                        ' Shows the running position within the current block followed by a dot,
                        ' so the first document after a heading shows "1.".
                        strSQL.Append("<td style=""text-align:center;"">" & Doc_Items_Pos + 1 & ".</td>")
                        strSQL.Append("<td style=""text-align:left;"">" & StockCardInOut.Rows(i)("DocumentDate") & "</td>")
                        strSQL.Append("<td style=""text-align:left;"">" & HttpUtility.HtmlEncode(StockCardInOut.Rows(i)("DocumentNumber")) & "</td>")

                        Dim criteria As String = "DocumentTypeID=" & StockCardInOut.Rows(i)("DocumentTypeID")
                        Dim DocumentTypeRows As DataRow() = DocumentTypeResult.Select(criteria)
                        If DocumentTypeRows.GetUpperBound(0) >= 0 Then
                            strSQL.Append("<td style=""text-align:left;"">" & HttpUtility.HtmlEncode(DocumentTypeRows(0)("DocumentTypeName")) & "</td>")
                        Else
                            strSQL.Append("<td style=""text-align:left;""></td>")
                        End If

                        strSQL.Append("<td style=""text-align:center;"">" & StockCardInOut.Rows(i)("InAmount") & "</td>")
                        strSQL.Append("<td style=""text-align:center;"">" & StockCardInOut.Rows(i)("OutAmount") & "</td>")
                        strSQL.Append("<td style=""text-align:center;"">" & StockCardInOut.Rows(i)("BalanceAmount") & "</td>")

                        Doc_Items_Pos += 1
                    Case 1   ' footer sub-total per Branch


                        strSQL.Append("<td style=""text-align:left;""></td>")
                        strSQL.Append("<td style=""text-align:left;""></td>")
                        strSQL.Append("<td style=""text-align:center;""></td>")

                        ' Labels the subtotal with the name of the inventory passed in as
                        ' groupOfInvId, looked up in the ProductLevel list. No match leaves the
                        ' cell empty.
                        Dim criteria As String = "ProductLevelID=" & groupOfInvId
                        Dim InvDataRows As DataRow() = InvDataResult.Select(criteria)
                        If InvDataRows.GetUpperBound(0) >= 0 Then
                            strSQL.Append("<td style=""text-align:left;""><b>" & HttpUtility.HtmlEncode(InvDataRows(0)("ProductLevelName")) & "</b></td>")
                        Else
                            strSQL.Append("<td style=""text-align:left;""></td>")
                        End If
                        strSQL.Append("<td style=""text-align:center;""><b>" & StockCardInOut.Rows(i)("InAmount") & "</b></td>")
                        strSQL.Append("<td style=""text-align:center;""><b>" & StockCardInOut.Rows(i)("OutAmount") & "</b></td>")
                        strSQL.Append("<td style=""text-align:center;""><b>" & StockCardInOut.Rows(i)("BalanceAmount") & "</b></td>")
                        Doc_Items_Pos = 0

                End Select
                ' ----------------------End Detail----------------------
                strSQL.Append("</tr>")
            Next
        End If
        strSQL.Append("</tbody>")
        '--Pagination--
        strSQL.Append("<tfoot>")
        strSQL.Append("<tr>")
        strSQL.Append("<td colspan=""7"">")
        strSQL.Append("<div class=""pagination"">")
        ' Shows the 1-based row range and the formatted total, for example "View 5001-10000 of
        ' 12,000" on page 2 of 12,000 rows.
        strSQL.Append("<span>View  " & (fromRow + 1) & "-" & (toRow + 1) & " of " & Format(totalRowsInDatabase, "#,##0") & "</span>  ")
        strSQL.Append("<span>  Page</span>")
        ' The select is named ddlDisplay so that Page_Load and the page-number logic above find
        ' the chosen page in Request.Form. Its onchange submits the whole form.
        strSQL.Append("<select name=""ddlDisplay"" id=""ddlDisplay"" style=""width:50px;"" onchange=""submit()"">")
        ' One option per page. When there are no rows, pageAll is 0 and the select has no options.
        For h As Integer = 1 To pageAll
            If h = intDisplay Then
                strSQL.Append("<option value=""" & h & """ selected=""selected"">" & h & "</option>")
            Else
                strSQL.Append("<option value=""" & h & """>" & h & "</option>")
            End If

        Next
        strSQL.Append("</select>")

        strSQL.Append("</div>")
        strSQL.Append("</td>")
        strSQL.Append("</tr>")
        strSQL.Append("</tfoot>")

        strSQL.Append("</table>")
        ' The same HTML goes to the caller through resultData and into responseText, so both
        ' search and export leave the table on the page.
        resultData = strSQL.ToString
        responseText.InnerHtml = strSQL.ToString()


    End Sub
    ''' <summary>
    ''' Document type IDs and names for one language. DISTINCT folds repeated pairs, and the report
    ''' uses the first row Select finds for an ID.
    ''' </summary>
    Private Function ListDocument(LangID As Integer) As DataTable
        Dim dt = objDB.List("select distinct documenttypeid,documenttypename from documenttype where Langid=" & LangID, objCnn)
        Return dt
    End Function

    ''' <summary>
    ''' Every ProductLevel row, with no Deleted filter, used as the name source for the inventory
    ''' subtotal line.
    ''' </summary>
    Private Function ListInvData() As DataTable
        Dim strSql As String = "SELECT ProductLevelID,ProductLevelName FROM ProductLevel "
        Dim dt = objDB.List(strSql, objCnn)
        Return dt
    End Function

    ''' <summary>
    ''' Export entry point. It applies the same date validation and rendering as StockCardData, then
    ''' sends the resulting HTML table to the browser as an attachment with a .xls name. Because the
    ''' rendering reads ddlDisplay from the posted form, the file holds the page currently selected
    ''' in the pager, up to 5000 rows.
    ''' </summary>
    Public Sub ExportData(materialHasMovement As Boolean, groupOfInvId As String, dayFrom As Integer, monthFrom As Integer, yearFrom As Integer, dayTo As Integer, monthTo As Integer, yearTo As Integer, materialGroupId As Integer, materialDeptId As Integer, materialCode As String, langId As Integer)
        Dim resultData As DataTable = New DataTable
        Dim dateFrom As DateTime
        Dim dateTo As DateTime
        Dim result As New DataTable
        Dim errMessage As String = ""
        Dim token As String = Session.SessionID

        Dim pageNumber As Integer = 1
        Dim pageSize As Integer = 5000
        Dim listCount As Integer = 0

        Dim startRowNumber As Integer = 0
        Dim maximumRows As Integer = pageSize
        Dim pageNumberStart As Integer = 0
        Dim pageNumberEnd As Integer = 0

        Dim result_data As New DataTable
        Dim reportHtml As String = ""


        Dim errorMsg As String = ""
        Dim strSQL As New System.Text.StringBuilder

        Dim intDisplay = 0

        Dim paramRefNo As String = ""
        Try

            dateFrom = New DateTime(yearFrom, monthFrom, dayFrom)
            dateTo = New DateTime(yearTo, monthTo, dayTo)

            PrepareDataReportInOutStock(1, materialHasMovement, dateFrom.Day, dateFrom.Month, dateFrom.Year, dateTo.Day, dateTo.Month, dateTo.Year, CInt(groupOfInvId), materialGroupId, materialDeptId, materialCode, langId, reportHtml)


        Catch ex As Exception
            'No file when the report fails: the page tells why
            msgResponse.Text = ex.Message
            Exit Sub
        End Try

        ' The name carries a timestamp of day, month, year, hour, minute and second, so repeated
        ' exports get names that differ to the second.
        Dim fileName As String = "ReportInOutStock_" & DateTime.Now.ToString("ddMMyyyHHmmss")
        Dim context As HttpContext = HttpContext.Current
        context.Response.ContentType = "text/csv"
        context.Response.Charset = "utf-8"
        context.Response.ContentEncoding = System.Text.Encoding.GetEncoding("utf-8")
        ' The attachment disposition makes the browser offer the HTML table as a file download
        ' instead of showing it in the page.
        context.Response.AppendHeader("Content-Disposition", "attachment; filename=" & fileName & ".xls")
        context.Response.Write(reportHtml)
        ' Response.End stops the page after the file is written, so no page markup follows the
        ' table. It sits after the Try block, so the abort it raises is not caught and shown as an
        ' error in msgResponse.
        context.Response.End()

    End Sub


    ''' <summary>
    ''' Passes the criteria exactly as the pager branch in Page_Load does. ddlInv's value goes in as
    ''' a string, and StockCardData converts it.
    ''' </summary>
    Protected Sub btnSearch_ServerClick(sender As Object, e As EventArgs) Handles btnSearch.ServerClick
        'Search Data
        StockCardData(cbMaterialHasMovement.Checked, ddlInv.SelectedValue, CInt(RdoDocs_DdlDay.SelectedValue), CInt(RdoDocs_DdlMonth.SelectedValue), CInt(RdoDocs_DdlYear.SelectedValue), CInt(RdoDues_DdlDay.SelectedValue), CInt(RdoDues_DdlMonth.SelectedValue), CInt(RdoDues_DdlYear.SelectedValue), CInt(ddlMaterialGroup.SelectedValue), CInt(ddlMaterialDept.SelectedValue), txtMaterialCode.Text, langID)
    End Sub

    ''' <summary>
    ''' Export uses the same criteria. When rendering succeeds, ExportData ends the response, so
    ''' this postback returns only the file.
    ''' </summary>
    Protected Sub btnExportExcel_ServerClick(sender As Object, e As EventArgs) Handles btnExportExcel.ServerClick
        ExportData(cbMaterialHasMovement.Checked, ddlInv.SelectedValue, CInt(RdoDocs_DdlDay.SelectedValue), CInt(RdoDocs_DdlMonth.SelectedValue), CInt(RdoDocs_DdlYear.SelectedValue), CInt(RdoDues_DdlDay.SelectedValue), CInt(RdoDues_DdlMonth.SelectedValue), CInt(RdoDues_DdlYear.SelectedValue), CInt(ddlMaterialGroup.SelectedValue), CInt(ddlMaterialDept.SelectedValue), txtMaterialCode.Text, langID)

    End Sub

#Region "New after gen control"

    ''' <summary>
    ''' Values start at -1 for Initail, so Code is 0 and VAT is 6.
    ''' </summary>
    Enum FocusControl
        Initail = -1
        Code
        Amount
        Price
        Unit
        Discount
        isDiscount
        VAT
    End Enum


#End Region
End Class
