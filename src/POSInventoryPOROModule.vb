Namespace POSInventoryPOROModule

    Public Class Document_Data
    End Class

    Public Class POSInventoryPOROModule
        Private objDB As POSMySQL.POSControl.CDBUtil
        Private objCnn As MySql.Data.MySqlClient.MySqlConnection
        Private staffID As Integer
        Private invID As Integer
        Private langID As Integer

        ''' <summary>
        ''' Keeps the caller's database helper, connection, staff, inventory and language for later
        ''' use; it opens and closes nothing itself, so the connection's lifetime stays with the
        ''' caller.
        ''' </summary>
        Public Sub New(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal staffID As Integer, ByVal invID As Integer, ByVal langID As Integer)
            Me.objDB = objDB
            Me.objCnn = objCnn
            Me.staffID = staffID
            Me.invID = invID
            Me.langID = langID
        End Sub
    End Class

End Namespace
