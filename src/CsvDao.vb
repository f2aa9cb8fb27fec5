' Checks for and deletes rows tagged with an import file name in the hacyu, tagtr and haibn_m2
' tables, filtered by company value gintIni会社. Both operations format that value and a
' quote-doubled file name into SQL text and run it on the gobjCommDB.mcnnMate connection,
' enlisting the constructor's optional transaction. On a database error the SQL goes to
' gobjCommDB.psbログ出力 before the exception is rethrown.
Imports System.Data.Common

Public Class CsvDao
    ''' <summary>
    ''' Taken when each instance is created; nothing here opens or closes it.
    ''' </summary>
    Private connection As DbConnection = gobjCommDB.mcnnMate
    Private transaction As DbTransaction

    ''' <summary>
    ''' Passing Nothing leaves each command without a transaction.
    ''' </summary>
    Public Sub New(Optional tran As DbTransaction = Nothing)
        transaction = tran
    End Sub

    Public Function ExistsImportFile(target As String) As Boolean
        ' rownum = 1 caps each branch at one row, so the union returns up to three rows and a
        ' single successful Read means at least one table holds the file.
        Dim sql As String = "select 1 from hacyu where kaisya={0} and import_file='{1}' and rownum =1 "
        sql &= "union all "
        sql &= "select 1 from tagtr where kaisya={0} and import_file='{1}' and rownum =1 "
        sql &= "union all "
        sql &= "select 1 from haibn_m2 where kaisya={0} and import_file='{1}' and rownum =1 "

        Using command = connection.CreateCommand()
            ' Each placeholder is reused in all three branches; a target of a'b becomes 'a''b'.
            command.CommandText = String.Format(sql, gintIni会社, EscapeSql(target))
            command.Transaction = transaction
            Try
                Using reader = command.ExecuteReader()
                    If reader.Read Then
                        Return True
                    End If
                End Using
            Catch e As Exception
                ' Receives the template with {0} and {1} unfilled, not the executed text.
                gobjCommDB.psbログ出力(sql)
                Throw e
            End Try
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Deletes run in this order and their row counts are discarded; an exception stops the later
    ''' deletes.
    ''' </summary>
    Public Sub DeleteImportFile(target As String)
        ExecuteNonQuery(String.Format("delete from hacyu where kaisya={0} and import_file='{1}'", gintIni会社, EscapeSql(target)))
        ExecuteNonQuery(String.Format("delete from tagtr where kaisya={0} and import_file='{1}'", gintIni会社, EscapeSql(target)))
        ExecuteNonQuery(String.Format("delete from haibn_m2 where kaisya={0} and import_file='{1}'", gintIni会社, EscapeSql(target)))
    End Sub

    Private Function EscapeSql(value As String) As String
        ' Nothing becomes an empty string, so the filter matches an empty import_file.
        Return If(value, String.Empty).Replace("'", "''")
    End Function

    Private Function ExecuteNonQuery(sql As String) As Integer
        Using command = connection.CreateCommand
            command.CommandText = sql
            command.Transaction = transaction
            Try
                Return command.ExecuteNonQuery
            Catch e As Exception
                gobjCommDB.psbログ出力(sql)
                Throw e
            End Try
        End Using

    End Function
End Class
