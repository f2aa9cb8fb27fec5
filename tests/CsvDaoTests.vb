Imports Xunit

Public Class CsvDaoTests
    Inherits DbTest

    ''' <summary>
    ''' Fills only kaisya and import_file, so every other column of the row is left to its default.
    ''' </summary>
    Private Shared Sub Insert(table As String, kaisya As Integer, file As String)
        Execute($"insert into {table} (kaisya, import_file) values (?, ?)", kaisya, file)
    End Sub

    Private Shared Function Count(table As String, kaisya As Integer, file As String) As Integer
        Return CInt(Execute($"select count(*) from {table} where kaisya = ? and import_file = ?", kaisya, file))
    End Function

    ''' <summary>
    ''' Runs once for each table: a row in just one of the three tables is enough for the file to
    ''' count as imported, and a different name still gives False.
    ''' </summary>
    <Theory>
    <InlineData("hacyu")>
    <InlineData("tagtr")>
    <InlineData("haibn_m2")>
    Public Sub ExistsImportFile_FindsAFileInAnyOneTable(table As String)
        Insert(table, 1, "a.csv")
        Assert.True(New CsvDao().ExistsImportFile("a.csv"))
        Assert.False(New CsvDao().ExistsImportFile("b.csv"))
    End Sub

    ''' <summary>
    ''' DbTest sets the company to 1, so a row with kaisya 2 belongs to another company and must not
    ''' count.
    ''' </summary>
    <Fact>
    Public Sub ExistsImportFile_CountsOnlyThisCompanysRows()
        Insert("hacyu", 2, "a.csv")
        Assert.False(New CsvDao().ExistsImportFile("a.csv"))
    End Sub

    ''' <summary>
    ''' An apostrophe in the file name must still match the stored name rather than break the query.
    ''' </summary>
    <Fact>
    Public Sub ExistsImportFile_TakesANameWithAQuote()
        Insert("tagtr", 1, "o'clock.csv")
        Assert.True(New CsvDao().ExistsImportFile("o'clock.csv"))
    End Sub

    ''' <summary>
    ''' Each table gets a row of this company and file, one of company 2 and one of another file;
    ''' only the first kind may go.
    ''' </summary>
    <Fact>
    Public Sub DeleteImportFile_DeletesOnlyThisCompanysRowsOfThatFile()
        For Each table In {"hacyu", "tagtr", "haibn_m2"}
            Insert(table, 1, "a.csv")
            Insert(table, 2, "a.csv")
            Insert(table, 1, "b.csv")
        Next
        Using tran = gobjCommDB.mcnnMate.BeginTransaction()
            Call New CsvDao(tran).DeleteImportFile("a.csv")
            tran.Commit()
        End Using
        For Each table In {"hacyu", "tagtr", "haibn_m2"}
            Assert.Equal(0, Count(table, 1, "a.csv"))
            Assert.Equal(1, Count(table, 2, "a.csv"))
            Assert.Equal(1, Count(table, 1, "b.csv"))
        Next
    End Sub

    ''' <summary>
    ''' The delete runs on the transaction, so rolling it back must leave the row in place.
    ''' </summary>
    <Fact>
    Public Sub DeleteImportFile_RolledBackKeepsTheRows()
        Insert("haibn_m2", 1, "a.csv")
        Using tran = gobjCommDB.mcnnMate.BeginTransaction()
            Call New CsvDao(tran).DeleteImportFile("a.csv")
            tran.Rollback()
        End Using
        Assert.Equal(1, Count("haibn_m2", 1, "a.csv"))
    End Sub
End Class
