' Stand-in for the maker's POSMySQL data library, which is not to be had: only the members that
' ReasonText.aspx.vb calls, doing the work with MySql.Data.
Namespace POSControl
    Public Class CDBUtil

        ''' <summary>
        ''' Opens a connection with the connection string POSMySQL from Web.config.
        ''' </summary>
        Public Function EstablishConnection() As MySqlConnection
            Dim cnn As New MySqlConnection(ConfigurationManager.ConnectionStrings("POSMySQL").ConnectionString)
            cnn.Open()
            Return cnn
        End Function

        Public Sub sqlExecute(ByVal sql As String, ByVal cnn As MySqlConnection)
            Using cmd As New MySqlCommand(sql, cnn)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Public Function List(ByVal sql As String, ByVal cnn As MySqlConnection) As DataTable
            Dim dt As New DataTable
            Using da As New MySqlDataAdapter(sql, cnn)
                da.Fill(dt)
            End Using
            Return dt
        End Function

    End Class
End Namespace
