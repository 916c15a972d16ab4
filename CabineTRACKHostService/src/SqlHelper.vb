Imports System.Data.SqlClient

''' <summary>
''' Copies a table's rows from one database to the same table in another.
''' </summary>
Public NotInheritable Class SqlHelper

    ''' <summary>
    ''' Calling Open on a connection that is already open throws, so the state is checked first.
    ''' </summary>
    Public Shared Sub OpenConnection(Conn As SqlConnection)
        If Conn.State <> ConnectionState.Open Then Conn.Open()
    End Sub

    ''' <summary>
    ''' A batch size of 0 sends every row in a single batch, and 30 seconds applies to the delete,
    ''' the select and the bulk copy alike.
    ''' </summary>
    Public Shared Function CopyDataFromSqlToSql(SrcConn As SqlConnection, DstConn As SqlConnection, TableName As String) As Boolean
        Return BulkCopyTable(SrcConn, DstConn, TableName, 0, 30)
    End Function

    ''' <summary>
    ''' Replaces the destination table's rows with the source's in one transaction; False, with the
    ''' destination unchanged, when any step fails.
    ''' </summary>
    Public Shared Function BulkCopyTable(SrcConn As SqlConnection, DstConn As SqlConnection, TableName As String, BatchSize As Integer, TimeoutSeconds As Integer) As Boolean
        ' Closing brackets are doubled so the name stays one bracket-quoted identifier; a dotted
        ' name such as dbo.T becomes [dbo.T], a single identifier.
        Dim Name As String = "[" & TableName.Replace("]", "]]") & "]"
        ' DstConn must already be open. The delete and the bulk copy both run in this transaction,
        ' so a failed copy also undoes the delete.
        Dim Trans As SqlTransaction = DstConn.BeginTransaction()
        Try
            Using Clear As New SqlCommand("DELETE FROM " & Name, DstConn, Trans) With {.CommandTimeout = TimeoutSeconds}
                Clear.ExecuteNonQuery()
            End Using
            ' The source read runs on SrcConn outside the transaction, so SrcConn must be open
            ' too.
            Using Read As New SqlCommand("SELECT * FROM " & Name, SrcConn) With {.CommandTimeout = TimeoutSeconds},
                  Rows As SqlDataReader = Read.ExecuteReader(),
                  Copy As New SqlBulkCopy(DstConn, SqlBulkCopyOptions.Default, Trans) With {.DestinationTableName = Name, .BatchSize = BatchSize, .BulkCopyTimeout = TimeoutSeconds}
                ' Columns are mapped by name, so column order may differ, but each source column
                ' needs a same-named destination column.
                For i As Integer = 0 To Rows.FieldCount - 1
                    Copy.ColumnMappings.Add(Rows.GetName(i), Rows.GetName(i))
                Next
                Copy.WriteToServer(Rows)
            End Using
            Trans.Commit()
            Return True
        Catch ex As Exception
            Logger.Log(Logger.LogLevel.Error, "Copy of table {0} failed: {1}", TableName, ex.Message)
            ' A failing rollback is ignored so that the caller still gets False.
            Try
                Trans.Rollback()
            Catch
            End Try
            Return False
        End Try
    End Function

End Class
