''' <summary>
''' The main window: 読込 reads an order sheet and lists its rows, and the second grid shows the
''' stores of the row selected.
''' </summary>
Public Class MainForm
    Inherits Form

    Private WithEvents rows As New BindingSource
    Private WithEvents 読込Button As New Button With {.Text = "読込", .Dock = DockStyle.Top}
    Private ReadOnly 明細Grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False}
    Private ReadOnly 店舗Grid As New DataGridView With {.Dock = DockStyle.Bottom, .ReadOnly = True, .AllowUserToAddRows = False}

    Public Sub New()
        Text = "H0291HT"
        ClientSize = New Drawing.Size(1000, 600)
        Controls.Add(明細Grid)
        Controls.Add(店舗Grid)
        Controls.Add(読込Button)
    End Sub

    Private Sub 読込Button_Click(sender As Object, e As EventArgs) Handles 読込Button.Click
        Using dialog As New OpenFileDialog With {.Filter = "CSV (*.csv)|*.csv"}
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            Dim loader As New CsvLoader(dialog.FileName)
            loader.Load()
            Dim importFile = IO.Path.GetFileName(dialog.FileName)
            If New CsvDao().ExistsImportFile(importFile) Then
                If MessageBox.Show(Me, $"{importFile} は取込済みです。削除しますか？", Text, MessageBoxButtons.YesNo) <> DialogResult.Yes Then Return
                Using tran = gobjCommDB.mcnnMate.BeginTransaction()
                    Try
                        Call New CsvDao(tran).DeleteImportFile(importFile)
                        tran.Commit()
                    Catch ex As Exception
                        tran.Rollback()
                        MessageBox.Show(Me, ex.Message, Text)
                        Return
                    End Try
                End Using
            End If
            rows.DataSource = CreateRows(loader, importFile)
            ' Bound here, not in New: under Mono a grid bound to the still empty BindingSource makes
            ' no columns when the rows arrive.
            明細Grid.DataSource = rows
        End Using
    End Sub

    Private Sub rows_CurrentChanged(sender As Object, e As EventArgs) Handles rows.CurrentChanged
        店舗Grid.DataSource = TryCast(rows.Current, CsvModel)?.TenpoList
    End Sub

    ''' <summary>
    ''' One CsvModel for each detail row of the sheet, with its product code from SYOHN; IsError
    ''' marks a row whose product SYOHN doesn't hold.
    ''' </summary>
    Public Shared Function CreateRows(loader As CsvLoader, importFile As String) As List(Of CsvModel)
        Dim list As New List(Of CsvModel)
        For Each no In loader.DetailNumbers
            Dim model As New CsvModel With {
                .Siire = CInt(ToNumber(loader.Siire)),
                .SDate = CInt(ToNumber(loader.Year) * 10000 + ToNumber(loader.Month) * 100 + ToNumber(loader.Day)),
                .Tanto = CLng(ToNumber(loader.Tanto)),
                .Hinban = loader.Hinban(no),
                .SyohnName = loader.SyohnName(no),
                .Bumon = CInt(ToNumber(loader.Bumon(no))),
                .TagDate = CInt(ToNumber(loader.TagDate(no))),
                .TagComment = loader.TagComment(no),
                .Memo = loader.Memo(no),
                .SSize = loader.SSize(no),
                .Color = loader.Color(no),
                .Irisu = ToNumber(loader.Irisu(no)),
                .Dkin = ToNumber(loader.Dkin(no)),
                .Ukins = ToNumber(loader.Ukins(no)),
                .Comment = loader.Comment(no),
                .Teika = ToNumber(loader.Teika(no)),
                .Total = ToNumber(loader.Total(no)),
                .NDate = CInt(ToNumber(loader.NDate(no))),
                .TenpoList = New CsvTenpoCollection(loader.TenpoCodes.Select(
                    Function(cd) New CsvTenpo With {.Cd = cd, .Name = loader.TenpoName(cd), .Kosu = ToNumber(loader.Kosu(no, cd))}).ToList()),
                .ImportFile = importFile}
            Dim jan = New SyohnDao().Find(model.Siire, model.Bumon, model.Hinban, model.Color, model.SSize, model.Dkin, model.Ukins)
            model.Jan = jan.GetValueOrDefault()
            model.IsError = Not jan.HasValue
            list.Add(model)
        Next
        Return list
    End Function

    ''' <summary>
    ''' An empty number cell counts as 0.
    ''' </summary>
    Private Shared Function ToNumber(value As String) As Decimal
        Return If(value = "", 0D, CDec(value))
    End Function
End Class
