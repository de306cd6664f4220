Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl

    ''' <summary>
    ''' Database access for the report pages. The connection string "pos" in Web.config points at
    ''' the server.
    ''' </summary>
    Public Class CDBUtil

        Public Function EstablishConnection() As MySqlConnection
            Dim objCnn As New MySqlConnection(Configuration.ConfigurationManager.ConnectionStrings("pos").ConnectionString)
            objCnn.Open()
            Return objCnn
        End Function

        ''' <summary>
        ''' Runs a query and returns its rows. The values are bound in order to @p0, @p1, ...
        ''' </summary>
        Public Function List(ByVal strSQL As String, ByVal objCnn As MySqlConnection, ByVal ParamArray Values() As Object) As DataTable
            Dim objCmd As New MySqlCommand(strSQL, objCnn)
            For i As Integer = 0 To Values.Length - 1
                objCmd.Parameters.AddWithValue("@p" & i, Values(i))
            Next
            Dim dt As New DataTable
            Using objAdapter As New MySqlDataAdapter(objCmd)
                objAdapter.Fill(dt)
            End Using
            Return dt
        End Function

    End Class

    Public Class ClsInfo
    End Class

End Namespace
