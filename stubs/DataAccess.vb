' Stand-in for the framework's TTDataAccess (the maker's framework can't be had): runs
' parameterised commands on PostgreSQL, which stands in for SQL Server. Values bind to @p0, @p1, ...
Imports Npgsql

Namespace TTDataAccess.FRW.TTDataAccess
    Public Class DataAccess
        Public Function FnRtnDS(ByVal strSql As String, ByVal ParamArray values() As Object) As DataSet
            Dim ds As New DataSet
            Using con As New NpgsqlConnection(THEMEPROCBSFRW.FRW.CBS_Config.CBS_Config.ConnectionString)
                Using cmd As New NpgsqlCommand(strSql, con)
                    For i As Integer = 0 To values.Length - 1
                        cmd.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
                    Next
                    Using da As New NpgsqlDataAdapter(cmd)
                        da.Fill(ds)
                    End Using
                End Using
            End Using
            Return ds
        End Function

        Public Function FnRecordExists(ByVal strSql As String, ByVal ParamArray values() As Object) As Boolean
            Return FnRtnDS(strSql, values).Tables(0).Rows.Count > 0
        End Function
    End Class

    Public Class DAComCon
    End Class
End Namespace
