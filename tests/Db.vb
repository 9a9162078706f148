<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Db
    ' Runs SQL on the stand-in server through the program's second connection.
    Sub Sql(query As String, ParamArray values() As Object)
        ConnectDatabase2()
        Dim cmd As New MySqlCommand(query, conn2)
        For i = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, values(i))
        Next
        cmd.ExecuteNonQuery()
        DisconnectDatabase2()
    End Sub
End Module
