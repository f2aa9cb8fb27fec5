Imports Xunit

Public Class MainFormTests
    Inherits DbTest

    <Fact>
    Public Sub CreateRows_BuildsARowForEachItemWithItsProductCode()
        ' Only AB-1 gets a product, with maker 1234, department 10 and prices 1200 and 1000
        ' matching the first row; CD-2 has none.
        SyohnDaoTests.Insert(4900000000011, "AB-1", "RED", "M")
        Dim rows = MainForm.CreateRows(CsvLoaderTests.Load(CsvLoaderTests.Sheet), "a.csv")

        Assert.Equal(2, rows.Count)
        Dim found = rows(0)
        ' SDate is 2026 * 10000 + 12 * 100 + 16 = 20261216.
        Assert.Equal({1234, 20261216, 42, 1200, 1000, 3, 20261220}, {found.Siire, found.SDate, found.Tanto, found.Dkin, found.Ukins, found.Total, found.NDate})
        Assert.Equal({"AB-1", "RED", "M", "a.csv"}, {found.Hinban, found.Color, found.SSize, found.ImportFile})
        Assert.Equal(4900000000011L, found.Jan)
        Assert.False(found.IsError)
        ' Store 102's empty cell becomes 0 through ToNumber.
        Assert.Equal({"101 本店 3", "102 駅前店 0"}, found.TenpoList.Select(Function(t) $"{t.Cd} {t.Name} {t.Kosu}"))

        Dim missing = rows(1)
        Assert.Equal("CD-2", missing.Hinban)
        Assert.True(missing.IsError)
        ' With no product found, GetValueOrDefault leaves Jan at 0.
        Assert.Equal(0L, missing.Jan)
    End Sub
End Class
