Imports Xunit

Public Class SyohnDaoTests
    Inherits DbTest

    ''' <summary>
    ''' Maker, department and both prices are fixed to match the sheet's first row; a deldate of 0
    ''' marks a product still in use.
    ''' </summary>
    Friend Shared Sub Insert(cd As Long, hinban As String, color As String, ssize As String, Optional deldate As Integer = 0)
        Execute("insert into syohn (cd, kaisya, maker, bumon, hinban, color, ssize, dkin, ukin, deldate) values (?, 1, 1234, 10, ?, ?, ?, 1200, 1000, ?)",
                cd, hinban, color, ssize, deldate)
    End Sub

    <Fact>
    Public Sub Find_ReturnsTheCodeOfTheMatchingProduct()
        Insert(11, "AB-1", "RED", "M")
        ' Colour and size swapped: found only if the values are bound in the wrong order.
        Insert(12, "AB-1", "M", "RED")
        Assert.Equal(11L, New SyohnDao().Find(1234, 10, "AB-1", "RED", "M", 1200D, 1000D))
        ' A sale price of 999 against the stored 1000 finds nothing.
        Assert.Null(New SyohnDao().Find(1234, 10, "AB-1", "RED", "M", 1200D, 999D))
    End Sub

    <Fact>
    Public Sub Find_MatchesAnEmptyColourOrSizeWithNull()
        ' Nothing goes in as NULL, and a search with "" or Nothing for colour or size must match
        ' it.
        Insert(21, "AB-1", Nothing, Nothing)
        Insert(22, "AB-1", "RED", Nothing)
        Assert.Equal(21L, New SyohnDao().Find(1234, 10, "AB-1", "", Nothing, 1200D, 1000D))
        Assert.Equal(22L, New SyohnDao().Find(1234, 10, "AB-1", "RED", "", 1200D, 1000D))
    End Sub

    <Fact>
    Public Sub Find_SkipsADeletedProduct()
        ' A nonzero deldate hides the product even though every other column matches.
        Insert(31, "AB-1", "RED", "M", 20261201)
        Assert.Null(New SyohnDao().Find(1234, 10, "AB-1", "RED", "M", 1200D, 1000D))
    End Sub

    <Fact>
    Public Sub Find_RaisesTheErrorOfAFailedQuery()
        ' Renaming the table makes Find's query fail. Finally renames it back, since each later
        ' test's constructor deletes from syohn.
        Execute("rename table syohn to syohn_away")
        Try
            Assert.ThrowsAny(Of System.Data.Common.DbException)(Function() New SyohnDao().Find(1234, 10, "AB-1", "RED", "M", 1200D, 1000D))
        Finally
            Execute("rename table syohn_away to syohn")
        End Try
    End Sub
End Class
