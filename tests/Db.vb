Imports System.Data.Common
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Opens the stand-in database as the program does, and empties its tables before each test.
''' </summary>
Public MustInherit Class DbTest
    ''' <summary>
    ''' The connection is opened once and then shared by all tests, so parallel runs are off. The
    ''' company is forced to 1 whatever App.config says, and each table is emptied so no test sees
    ''' another's rows.
    ''' </summary>
    Protected Sub New()
        If gobjCommDB Is Nothing Then psb初期化()
        gintIni会社 = 1
        For Each table In {"hacyu", "tagtr", "haibn_m2", "syohn"}
            Execute($"delete from {table}")
        Next
    End Sub

    ''' <summary>
    ''' Binds the values as positional parameters in order, with Nothing sent as NULL, and returns
    ''' the first column of the first row, which is the count for count(*) queries.
    ''' </summary>
    Protected Shared Function Execute(sql As String, ParamArray values As Object()) As Object
        Using command As DbCommand = gobjCommDB.mcnnMate.CreateCommand()
            command.CommandText = sql
            For Each value In values
                Dim prm = command.CreateParameter()
                prm.Value = If(value, DBNull.Value)
                command.Parameters.Add(prm)
            Next
            Return command.ExecuteScalar()
        End Using
    End Function
End Class
