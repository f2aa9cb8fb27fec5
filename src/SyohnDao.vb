''' <summary>
''' Looks up the CD value of one SYOHN row that matches the configured company, maker, department,
''' item number, color, size and both prices, and has DELDATE 0. It returns Nothing when no row
''' matches. Numeric keys are written straight into the SQL text, while the string keys are bound as
''' named parameters. The command runs on the shared gobjCommDB.mcnnMate connection, inside the
''' transaction given to the constructor if there is one. Database errors are logged together with
''' the SQL and then rethrown.
''' </summary>
Public Class SyohnDao
    Private connection As System.Data.Common.DbConnection
    Private transaction As System.Data.Common.DbTransaction

    ''' <summary>
    ''' The connection is read once, when the object is built. Passing a transaction makes Find run
    ''' inside it, and Nothing leaves the command without one.
    ''' </summary>
    Public Sub New(Optional tran As System.Data.Common.DbTransaction = Nothing)
        connection = gobjCommDB.mcnnMate
        transaction = tran
    End Sub

    '* 検索（PK）
    Public Function Find(maker As Integer, bumon As Integer, hinban As String, color As String, ssize As String, dkin As Decimal, ukin As Decimal) As Long?

        Dim cmdTarget As System.Data.Common.DbCommand
        Dim SQL As String
        Dim rRead As System.Data.Common.DbDataReader
        Dim prm As System.Data.Common.DbParameter

        SQL = "SELECT CD "
        SQL &= " FROM SYOHN "
        SQL &= "      WHERE KAISYA  =  " & gintIni会社
        SQL &= "        AND MAKER   =  " & maker
        SQL &= "        AND BUMON   =  " & bumon
        SQL &= "        AND HINBAN  = :HINBAN"
        ' An empty or Nothing color has to become IS NULL, because "= :COLOR" never matches a NULL
        ' column. For example, color "" gives "COLOR IS NULL" and adds no COLOR parameter.
        If String.IsNullOrEmpty(color) Then
            SQL &= "        AND COLOR IS NULL"
        Else
            SQL &= "        AND COLOR  = :COLOR"
        End If
        If String.IsNullOrEmpty(ssize) Then
            SQL &= "        AND SSIZE IS NULL"
        Else
            SQL &= "        AND SSIZE  = :SSIZE"
        End If
        SQL &= "        AND DKIN    =  " & dkin
        SQL &= "        AND UKIN   =  " & ukin
        SQL &= "        AND DELDATE = 0 "

        cmdTarget = connection.CreateCommand
        Using cmdTarget
            With cmdTarget
                .CommandText = SQL
                .Transaction = transaction

                prm = .CreateParameter
                prm.ParameterName = "HINBAN"
                ' A Nothing item number is bound as "", so the HINBAN placeholder always gets a
                ' value.
                prm.Value = If(hinban, "")
                .Parameters.Add(prm)
                ' This condition must mirror the SQL branch above, so that a parameter is added
                ' exactly when its placeholder exists.
                If Not String.IsNullOrEmpty(color) Then
                    prm = .CreateParameter
                    prm.ParameterName = "COLOR"
                    prm.Value = color
                    .Parameters.Add(prm)
                End If
                If Not String.IsNullOrEmpty(ssize) Then
                    prm = .CreateParameter
                    prm.ParameterName = "SSIZE"
                    prm.Value = ssize
                    .Parameters.Add(prm)
                End If

                Try
                    '検索処理実行
                    rRead = .ExecuteReader
                    Using rRead
                        If rRead.Read Then
                            ' Only the first row is read. With no ORDER BY, which row wins when
                            ' several match is up to the database.
                            Return CLng(rRead("CD"))
                        End If
                    End Using
                Catch myException As System.Data.Common.DbException
                    ' Database errors are logged with the SQL, then rethrown so that the caller
                    ' doesn't take them for no match.
                    Call gobjCommDB.psbログ出力(myException.Message + " " + SQL)
                    Throw
                End Try
            End With
        End Using

        ' This is reached only when the reader returned no row, and it gives the caller an empty
        ' Long?.
        Return Nothing
    End Function

End Class
