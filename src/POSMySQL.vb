Imports MySql.Data.MySqlClient

Namespace Global.POSMySQL.POSControl

    ''' <summary>
    ''' Database helper of the POS system.
    ''' </summary>
    Public Class CDBUtil

        ''' <summary>
        ''' Runs the query with its parameters and returns the rows. The connection is opened
        ''' and closed again when it is closed.
        ''' </summary>
        Public Function List(ByVal sql As String, ByVal objCnn As MySqlConnection, ByVal ParamArray params() As MySqlParameter) As DataTable
            Dim dtResult As New DataTable
            Using cmd As New MySqlCommand(sql, objCnn)
                cmd.Parameters.AddRange(params)
                Using adapter As New MySqlDataAdapter(cmd)
                    adapter.Fill(dtResult)
                End Using
            End Using
            Return dtResult
        End Function

    End Class

End Namespace
