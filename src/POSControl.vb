Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl

    Public Class CDBUtil

        'Opens the connection named POSMySQL in Web.config
        Public Function EstablishConnection() As MySqlConnection
            ' The caller owns the opened connection and must close it, as Report.Execute does with
            ' Using. With no POSMySQL entry, ConnectionStrings returns Nothing and this line
            ' throws.
            Dim cnn As New MySqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("POSMySQL").ConnectionString)
            cnn.Open()
            Return cnn
        End Function

        ''' <summary>
        ''' Runs a query with any parameters and returns every row; Fill opens a closed connection
        ''' for the call and leaves an open one open.
        ''' </summary>
        Public Function List(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal ParamArray params() As MySqlParameter) As DataTable
            Dim dt As New DataTable
            Using cmd As New MySqlCommand(sql, cnn)
                cmd.Parameters.AddRange(params)
                Using da As New MySqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
            Return dt
        End Function

    End Class

    Public Class FormatClass
        Public Culture As System.Globalization.CultureInfo
    End Class

    Public Class UtilityFunction

        'The formats of the language: 2 Thai, else English
        Public Sub FormatParam(ByRef formatObject As FormatClass, ByVal langID As Integer, ByVal cnn As MySqlConnection)
            ' Any langID other than 2 gets en-US.
            formatObject.Culture = New System.Globalization.CultureInfo(If(langID = 2, "th-TH", "en-US"))
        End Sub

    End Class

End Namespace
