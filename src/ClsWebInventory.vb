Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace ClsWebInventory

    Public Class Shop_Data
        Public ProductLevelID As Integer
        Public ProductLevelName As String
    End Class

    Public Class DropDownListDate_Data
        Public Text As String
        Public Value As Integer
    End Class

    Public Class Staff_Data
        Public StaffFirstName As String
        Public StaffLastName As String
        Public StaffRoleID As Integer
    End Class

    Public Class Shops

        'The default (HQ) inventory
        Public Shared Function InventoryDefault(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal result As List(Of Shop_Data), ByRef errMsg As String) As Boolean
            ' Appends to the caller's list rather than replacing it, so every ProductLevel row
            ' flagged IsDefault is added, and Count also covers anything the list already held.
            result.AddRange(ToShopData(objDB.List("SELECT ProductLevelID,ProductLevelName FROM ProductLevel WHERE IsDefault=1", objCnn)))
            ' Only an empty list sets errMsg; on success errMsg keeps whatever the caller passed
            ' in.
            If result.Count = 0 Then errMsg = "No default inventory"
            Return result.Count > 0
        End Function

        'The inventories that the staff role may view
        Public Shared Function GetInventoryViewForStock(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffRoleID As Integer) As List(Of Shop_Data)
            ' The inner join drops inventories that have no StaffRoleInventory row for the role. A
            ' role with none gets an empty list, never Nothing, and rows come in ascending
            ' ProductLevelID order.
            Return ToShopData(objDB.List("SELECT p.ProductLevelID,p.ProductLevelName FROM ProductLevel p INNER JOIN StaffRoleInventory r ON r.ProductLevelID=p.ProductLevelID WHERE r.StaffRoleID=@StaffRoleID ORDER BY p.ProductLevelID", objCnn, New MySqlParameter("@StaffRoleID", staffRoleID)))
        End Function

        ''' <summary>
        ''' Turns each row into a Shop_Data in table order; an empty table gives an empty list.
        ''' </summary>
        Private Shared Function ToShopData(ByVal dt As DataTable) As List(Of Shop_Data)
            Dim result As New List(Of Shop_Data)
            For Each row As DataRow In dt.Rows
                result.Add(New Shop_Data With {.ProductLevelID = row("ProductLevelID"), .ProductLevelName = row("ProductLevelName")})
            Next
            Return result
        End Function

        Public Class DropDownListDate

            'The last yearCount years, up to this one
            Public Shared Function Year(ByVal langID As Integer, ByVal yearCount As Integer) As List(Of DropDownListDate_Data)
                Dim result As New List(Of DropDownListDate_Data)
                ' Counts up to the current year: with yearCount 3 and current year Y it yields
                ' Y-2, Y-1, Y. A yearCount of 0 or less puts the start past the end, so the list
                ' is empty.
                For y As Integer = Now.Year - yearCount + 1 To Now.Year
                    result.Add(New DropDownListDate_Data With {.Text = y.ToString(), .Value = y})
                Next
                Return result
            End Function

            'The twelve months, named in the language
            Public Shared Function Month(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Dim thaiMonths() As String = {"มกราคม", "กุมภาพันธ์", "มีนาคม", "เมษายน", "พฤษภาคม", "มิถุนายน", "กรกฎาคม", "สิงหาคม", "กันยายน", "ตุลาคม", "พฤศจิกายน", "ธันวาคม"}
                Dim result As New List(Of DropDownListDate_Data)
                For m As Integer = 1 To 12
                    ' langID 2 takes thaiMonths(m - 1), so index 0 is month 1, and any other
                    ' langID gets the invariant English name. Value is the month number 1 to 12
                    ' either way.
                    result.Add(New DropDownListDate_Data With {.Text = If(langID = 2, thaiMonths(m - 1), Globalization.CultureInfo.InvariantCulture.DateTimeFormat.GetMonthName(m)), .Value = m})
                Next
                Return result
            End Function

            Public Shared Function Day(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Dim result As New List(Of DropDownListDate_Data)
                ' Lists 1 to 31 whatever month is chosen, so a day the month lacks can be picked,
                ' and building the Date from it then throws, as in
                ' CreateStockCardInOutForBackOffice.
                For d As Integer = 1 To 31
                    result.Add(New DropDownListDate_Data With {.Text = d.ToString(), .Value = d})
                Next
                Return result
            End Function

        End Class

    End Class

    Public Class Staffs

        Public Shared Function StaffInfo(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByRef staffData As Staff_Data, ByRef errMsg As String) As Boolean
            Dim dt As DataTable = objDB.List("SELECT StaffFirstName,StaffLastName,StaffRoleID FROM Staffs WHERE StaffID=@StaffID", objCnn, New MySqlParameter("@StaffID", staffID))
            ' With no row, errMsg names the ID and staffData stays as the caller passed it.
            If dt.Rows.Count = 0 Then
                errMsg = "Staff " & staffID & " not found"
                Return False
            End If
            ' Only the first row is read, and its columns are converted implicitly into the field
            ' types.
            staffData = New Staff_Data With {.StaffFirstName = dt.Rows(0)("StaffFirstName"), .StaffLastName = dt.Rows(0)("StaffLastName"), .StaffRoleID = dt.Rows(0)("StaffRoleID")}
            Return True
        End Function

    End Class

End Namespace
