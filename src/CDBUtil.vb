Imports MySql.Data.MySqlClient

Namespace Global.POSMySQL.POSControl
    Public Class CDBUtil
        ''' <summary>
        ''' Runs the query and returns all its rows in a new DataTable, enlisting the command in
        ''' objTrans when one is given.
        ''' </summary>
        Public Function List(ByVal strSql As String, ByVal objCnn As MySqlConnection, Optional ByVal objTrans As MySqlTransaction = Nothing) As DataTable
            Dim dtResult As New DataTable
            Dim objAdapter As New MySqlDataAdapter(New MySqlCommand(strSql, objCnn, objTrans))
            objAdapter.Fill(dtResult)
            Return dtResult
        End Function

        ''' <summary>
        ''' Returns the affected row count from ExecuteNonQuery.
        ''' </summary>
        Public Function sqlExecute(ByVal strSql As String, ByVal objCnn As MySqlConnection, Optional ByVal objTrans As MySqlTransaction = Nothing) As Integer
            Return New MySqlCommand(strSql, objCnn, objTrans).ExecuteNonQuery()
        End Function
    End Class
End Namespace
