Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace POSInventoryStockCardModule

    Public Module StockCardModule

        'The in/out stock card of an inventory from the from-date to the to-date, both whole, in rows by LineType:
        '5 group and dept headers, 6 material header, 2 a line per document with the running balance, 3 material totals, 4 spacer,
        'and last 1 the inventory's totals. Group or dept -1 and a blank code mean all; hasMovement keeps only materials with a document in the range.
        'viewReportBy 1 and 2 give the same rows; the amounts are rounded to decimalPlaces.
        Public Sub CreateStockCardInOutForBackOffice(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal viewReportBy As Integer, ByVal hasMovement As Boolean, ByVal invID As Integer,
                                                     ByVal fromDay As Integer, ByVal fromMonth As Integer, ByVal fromYear As Integer, ByVal toDay As Integer, ByVal toMonth As Integer, ByVal toYear As Integer,
                                                     ByVal materialGroupID As Integer, ByVal materialDeptID As Integer, ByVal materialCode As String,
                                                     ByVal reserved1 As Integer, ByVal reserved2 As Integer, ByVal reserved3 As Integer, ByVal reserved4 As Integer, ByVal decimalPlaces As Integer,
                                                     ByVal token As String, ByRef result As DataTable, ByVal paramRefNo As String)
            ' Both ends are midnight dates. An impossible day such as 31 in month 2 throws here,
            ' before any query runs, and result keeps the caller's value.
            Dim fromDate As New Date(fromYear, fromMonth, fromDay)
            Dim toDate As New Date(toYear, toMonth, toDay)
            ' Sorting by group, dept and code keeps each group's and dept's materials together,
            ' which the header logic below relies on; Trim makes an all-blank code mean every
            ' code.
            Dim materials As DataTable = objDB.List("SELECT g.MaterialGroupID,g.MaterialGroupName,d.MaterialDeptID,d.MaterialDeptName,m.MaterialID,m.MaterialCode,m.MaterialName,m.UnitName " &
                "FROM Materials m INNER JOIN MaterialDept d ON d.MaterialDeptID=m.MaterialDeptID INNER JOIN MaterialGroup g ON g.MaterialGroupID=d.MaterialGroupID " &
                "WHERE m.Deleted=0 AND d.Deleted=0 AND g.Deleted=0 AND (@GroupID=-1 OR g.MaterialGroupID=@GroupID) AND (@DeptID=-1 OR d.MaterialDeptID=@DeptID) AND (@Code='' OR m.MaterialCode=@Code) " &
                "ORDER BY g.MaterialGroupID,d.MaterialDeptID,m.MaterialCode", objCnn,
                New MySqlParameter("@GroupID", materialGroupID), New MySqlParameter("@DeptID", materialDeptID), New MySqlParameter("@Code", Trim(materialCode)))
            'The inventory's document lines up to the to-date, oldest first; MovementInStock is 1 for in, -1 for out
            Dim lines As DataTable = objDB.List("SELECT dd.MaterialID,h.DocumentDate,h.DocumentNumber,h.DocumentTypeID,dd.Amount,t.MovementInStock " &
                "FROM DocDetail dd INNER JOIN Document h ON h.DocumentID=dd.DocumentID INNER JOIN (SELECT DISTINCT DocumentTypeID,MovementInStock FROM documenttype) t ON t.DocumentTypeID=h.DocumentTypeID " &
                "WHERE h.Deleted=0 AND h.ProductLevelID=@InvID AND h.DocumentDate<=@ToDate ORDER BY h.DocumentDate,h.DocumentID,dd.DocDetailID", objCnn,
                New MySqlParameter("@InvID", invID), New MySqlParameter("@ToDate", toDate))
            ' Groups the lines by material, and each list keeps the query's date order, which the
            ' running balance depends on.
            Dim linesOf As New Dictionary(Of Integer, List(Of DataRow))
            For Each line As DataRow In lines.Rows
                If Not linesOf.ContainsKey(line("MaterialID")) Then linesOf(line("MaterialID")) = New List(Of DataRow)
                linesOf(line("MaterialID")).Add(line)
            Next

            ' Clone copies the material columns without their rows, so AddLine can copy a material
            ' row by column name.
            result = materials.Clone()
            result.Columns.Add("LineType", GetType(Integer))
            result.Columns.Add("DocumentDate", GetType(Date))
            result.Columns.Add("DocumentNumber", GetType(String))
            result.Columns.Add("DocumentTypeID", GetType(Integer))
            ' Holds the document count, set on type 3 rows only.
            result.Columns.Add("DocumentAmount", GetType(Integer))
            For Each name As String In {"InAmount", "OutAmount", "BalanceAmount"}
                result.Columns.Add(name, GetType(Decimal))
            Next

            ' -1 means no header written yet, so the first kept material gets both a group and a
            ' dept header.
            Dim groupID As Integer = -1, deptID As Integer = -1
            Dim totalIn As Decimal = 0, totalOut As Decimal = 0, totalBalance As Decimal = 0
            For Each material As DataRow In materials.Rows
                Dim balance As Decimal = 0
                Dim inRange As New List(Of DataRow)
                If linesOf.ContainsKey(material("MaterialID")) Then
                    For Each line As DataRow In linesOf(material("MaterialID"))
                        ' Lines before the from-date only build the opening balance. The query
                        ' already drops lines after the to-date, so the rest fall inside the range
                        ' with both ends included; in StockCardTests, 10 in before the range opens
                        ' M001 at 10.
                        If line("DocumentDate") < fromDate Then
                            balance += Math.Round(CDec(line("Amount")), decimalPlaces) * line("MovementInStock")
                        Else
                            inRange.Add(line)
                        End If
                    Next
                End If
                ' Skipped before any header is written, so a group or dept whose materials all
                ' lack movement leaves no rows.
                If hasMovement And inRange.Count = 0 Then Continue For

                If material("MaterialGroupID") <> groupID Then
                    groupID = material("MaterialGroupID")
                    ' Resetting deptID forces a dept header after every group header, even when
                    ' the next dept ID equals the previous one.
                    deptID = -1
                    ' The group header has dept and material IDs of -1, while the dept header
                    ' below has only its material ID at -1; readers tell the two apart this way.
                    With AddLine(result, 5, material)
                        .Item("MaterialDeptID") = -1
                        .Item("MaterialID") = -1
                    End With
                End If
                If material("MaterialDeptID") <> deptID Then
                    deptID = material("MaterialDeptID")
                    AddLine(result, 5, material).Item("MaterialID") = -1
                End If
                AddLine(result, 6, material)

                Dim materialIn As Decimal = 0, materialOut As Decimal = 0
                For Each line As DataRow In inRange
                    ' Each line is rounded before it is summed, so totals add rounded values.
                    ' Math.Round with no mode rounds halves to even, so 2.125 at two places gives
                    ' 2.12.
                    Dim amount As Decimal = Math.Round(CDec(line("Amount")), decimalPlaces)
                    ' Outs are kept as positive amounts and subtracted, and a MovementInStock of 0
                    ' counts as neither. Trace: opening 10, out 3 gives 7, then in 5 gives 12.
                    Dim inAmount As Decimal = If(line("MovementInStock") > 0, amount, 0D)
                    Dim outAmount As Decimal = If(line("MovementInStock") < 0, amount, 0D)
                    balance += inAmount - outAmount
                    materialIn += inAmount
                    materialOut += outAmount
                    With AddLine(result, 2, material)
                        .Item("DocumentDate") = line("DocumentDate")
                        .Item("DocumentNumber") = line("DocumentNumber")
                        .Item("DocumentTypeID") = line("DocumentTypeID")
                        .Item("InAmount") = inAmount
                        .Item("OutAmount") = outAmount
                        .Item("BalanceAmount") = balance
                    End With
                Next
                ' Material totals carry the count and the in and out sums, but BalanceAmount stays
                ' null here, so the closing balance appears only on the last type 2 row.
                With AddLine(result, 3, material)
                    .Item("DocumentAmount") = inRange.Count
                    .Item("InAmount") = materialIn
                    .Item("OutAmount") = materialOut
                End With
                AddLine(result, 4, material)
                totalIn += materialIn
                totalOut += materialOut
                ' Adds each kept material's closing balance, opening stock included, so a material
                ' with no line in range still raises the grand balance. That is why PageTests
                ' expects 45 while the shown balances are 23 and 12.
                totalBalance += balance
            Next

            ' An empty result, whether from filters or hasMovement, gets no total row and stays
            ' empty.
            If result.Rows.Count > 0 Then
                ' Nothing leaves every material column null on the total row.
                With AddLine(result, 1, Nothing)
                    .Item("InAmount") = totalIn
                    .Item("OutAmount") = totalOut
                    .Item("BalanceAmount") = totalBalance
                End With
            End If
        End Sub

        'Adds a row of the line type that carries the material's group, dept and material columns
        Private Function AddLine(ByVal result As DataTable, ByVal lineType As Integer, ByVal material As DataRow) As DataRow
            Dim row As DataRow = result.NewRow()
            row("LineType") = lineType
            If material IsNot Nothing Then
                For Each col As DataColumn In material.Table.Columns
                    row(col.ColumnName) = material(col)
                Next
            End If
            result.Rows.Add(row)
            Return row
        End Function

    End Module

End Namespace
