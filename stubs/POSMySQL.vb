' Stand-in for the POS suite's POSMySQL library (not to be had here): the database helper that
' the host hands to every public call.
Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl
    Public Class CDBUtil
        Public Function List(ByVal strSQL As String, ByVal objCnn As MySqlConnection) As DataTable
            Dim dt As New DataTable
            Using adapter As New MySqlDataAdapter(strSQL, objCnn)
                adapter.Fill(dt)
            End Using
            Return dt
        End Function
    End Class
End Namespace
