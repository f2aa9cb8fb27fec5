Imports Xunit

Public Class CsvLoaderTests
    ''' <summary>
    ''' A sheet with two stores (101 and 102 in columns P and Q, then the total and delivery-date
    ''' columns) and detail rows 1 and 2.
    ''' </summary>
    Friend Shared ReadOnly Sheet As String() = {
        "発注書",
        ",",
        ",,1234,,,,,,,,,,,2026,,12,,16,,,,,42",
        "No,品番,品名,部門,タグ日,タグコメント,メモ,サイズ,カラー,入数,単価,,売価,コメント,定価,店舗,,計,納期",
        ",,,,,,,,,,,,,,,101,102,計,納期",
        ",,,,,,,,,,,,,,,本店,駅前店",
        "1,AB-1,シャツ,10,20261201,タグ,メモ,M,RED,1,""1,200"",,""1,000"",備考,""2,000"",3,,3,20261220",
        "2,CD-2,パンツ,20,,,,,,,500,,400,,,,5,5,20261221"}

    ''' <summary>
    ''' Writes the sheet to a temporary file and deletes it after Load, so every later read must
    ''' come from what Load kept in memory.
    ''' </summary>
    Friend Shared Function Load(lines As String()) As CsvLoader
        Dim file = IO.Path.GetTempFileName()
        IO.File.WriteAllLines(file, lines)
        Dim loader As New CsvLoader(file)
        loader.Load()
        IO.File.Delete(file)
        Return loader
    End Function

    <Fact>
    Public Sub Load_ReadsHeaderStoresAndDetailRows()
        Dim loader = Load(Sheet)
        Assert.Equal({"1234", "2026", "12", "16", "42"}, {loader.Siire, loader.Year, loader.Month, loader.Day, loader.Tanto})
        Assert.Equal({101, 102}, loader.TenpoCodes)
        Assert.Equal({"本店", "駅前店"}, loader.TenpoCodes.Select(Function(cd) loader.TenpoName(cd)))
        Assert.Equal({1, 2}, loader.DetailNumbers)
        ' The quoted "1,200" comes back as "1200": the comma inside quotes doesn't split the cell,
        ' and the separator is dropped.
        Assert.Equal({"AB-1", "シャツ", "10", "20261201", "タグ", "メモ", "M", "RED", "1", "1200", "1000", "備考", "2000"},
                     {loader.Hinban(1), loader.SyohnName(1), loader.Bumon(1), loader.TagDate(1), loader.TagComment(1), loader.Memo(1),
                      loader.SSize(1), loader.Color(1), loader.Irisu(1), loader.Dkin(1), loader.Ukins(1), loader.Comment(1), loader.Teika(1)})
        ' An empty quantity cell stays "" here; CreateRows turns it into 0.
        Assert.Equal({"3", "", "3", "20261220"}, {loader.Kosu(1, 101), loader.Kosu(1, 102), loader.Total(1), loader.NDate(1)})
        Assert.Equal({"CD-2", "5", "5", "20261221"}, {loader.Hinban(2), loader.Kosu(2, 102), loader.Total(2), loader.NDate(2)})
    End Sub

    <Fact>
    Public Sub Load_GivesAnAbsentCellEmpty()
        Dim loader = Load(Sheet)
        ' Asking for a cell address, store code or detail number the sheet lacks gives "" rather
        ' than an exception.
        Assert.Equal("", loader("ZZ99"))
        Assert.Equal("", loader.TenpoName(999))
        Assert.Equal("", loader.Hinban(3))
    End Sub
End Class
