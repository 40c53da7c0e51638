Imports POSInventoryStockCardModule
Imports POSMySQL.POSControl
Imports Xunit

'The stock card module on documents of its own, in an inventory (900) and a month (February 2020) that the sample leaves alone
Public Class StockCardTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit runs this before each test and Dispose after it, so every test starts from these five
    ''' documents in inventory 900: for material 1, one before the range, one on each end and one
    ''' after it, plus one in range for material 3.
    ''' </summary>
    Public Sub New()
        AddDocuments(100100, 1, 900, 1, #1/31/2020#, 1, 10)
        AddDocuments(100101, 1, 900, 2, #2/1/2020#, 1, 3)
        AddDocuments(100102, 1, 900, 1, #2/29/2020#, 1, 5)
        AddDocuments(100103, 1, 900, 2, #3/1/2020#, 1, 1)
        AddDocuments(100104, 1, 900, 1, #2/10/2020#, 3, 2)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveDocuments()
    End Sub

    Private Function StockCard(ByVal hasMovement As Boolean, ByVal groupID As Integer, ByVal deptID As Integer, ByVal code As String) As DataTable
        Dim objDB As New CDBUtil
        Dim result As New DataTable
        Using cnn = objDB.EstablishConnection()
            ' View 1, inventory 900, the whole second month of the year, two decimal places.
            StockCardModule.CreateStockCardInOutForBackOffice(objDB, cnn, 1, hasMovement, 900, 1, 2, 2020, 29, 2, 2020, groupID, deptID, code, 0, 0, 0, 0, 2, "test", result, "")
        End Using
        Return result
    End Function

    Private Function Lines(ByVal result As DataTable, ByVal lineType As Integer, ByVal column As String) As Object()
        ' Picks the rows of one line type and returns one column from each.
        Return result.Select("LineType=" & lineType).Select(Function(row) row(column)).ToArray()
    End Function

    <Fact>
    Public Sub BalanceStartsFromTheStockBeforeTheFromDateAndBothEndsCount()
        Dim result As DataTable = StockCard(False, -1, -1, "M001")
        Assert.Equal(New Object() {#2/1/2020#, #2/29/2020#}, Lines(result, 2, "DocumentDate"))
        ' 10 before the range, out 3 gives 7, in 5 gives 12; the document after the to-date never
        ' counts.
        Assert.Equal(New Object() {7D, 12D}, Lines(result, 2, "BalanceAmount"))
        Assert.Equal(New Object() {2, 5D, 3D}, {"DocumentAmount", "InAmount", "OutAmount"}.Select(Function(c) Lines(result, 3, c)(0)))
        ' Group header, dept header, material header, two documents, totals, spacer, and last the
        ' inventory total.
        Assert.Equal(New Object() {5, 5, 6, 2, 2, 3, 4, 1}, result.Rows.Cast(Of DataRow).Select(Function(row) row("LineType")))
        Assert.Equal(Of Decimal)(12D, Lines(result, 1, "BalanceAmount")(0))
    End Sub

    <Fact>
    Public Sub FiltersKeepMaterialsByMovementGroupDeptAndCode()
        ' With hasMovement only materials with a line in range stay, which keeps M001 and V001.
        Assert.Equal(New Object() {"M001", "V001"}, Lines(StockCard(True, -1, -1, ""), 6, "MaterialCode"))
        ' Without it every undeleted material is listed, in group, dept and code order.
        Assert.Equal(New Object() {"M001", "M002", "V001", "D001"}, Lines(StockCard(False, -1, -1, ""), 6, "MaterialCode"))
        Assert.Equal(New Object() {"D001"}, Lines(StockCard(False, 2, -1, ""), 6, "MaterialCode"))
        Assert.Equal(New Object() {"V001"}, Lines(StockCard(False, -1, 2, ""), 6, "MaterialCode"))
        Assert.Equal(New Object() {"M002"}, Lines(StockCard(False, -1, -1, "M002"), 6, "MaterialCode"))
    End Sub
End Class
