Imports Microsoft.VisualBasic.FileIO
Imports System.Text
''' <summary>
''' Holds the whole CSV file in memory, addressed like spreadsheet cells: a key joins column letters
''' and the 1-based line number, such as "C3". Header values come from fixed cells. Detail values
''' come from the line found for a number in column A. Store quantities come from the column found
''' for a store code in row 5. Load must run first, because until then every property returns an
''' empty string.
''' </summary>
Public Class CsvLoader
    Private _file As String

    ''' <summary>
    ''' Cell values keyed by column letters plus line number, with commas already stripped by Load.
    ''' </summary>
    Private _csvData As New Dictionary(Of String, String)
    ''' <summary>
    ''' Maps a detail number read from column A to the line it was found on.
    ''' </summary>
    Private _detailNo As New Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Maps each store code read from row 5 to the column letters it sits in, for example 101 to
    ''' "P".
    ''' </summary>
    Private _tenpoCd As New Dictionary(Of Integer, String)

    ''' <summary>
    ''' An absent cell reads as an empty string instead of throwing.
    ''' </summary>
    Default Public ReadOnly Property Item(key As String) As String
        Get
            If Not _csvData.ContainsKey(key) Then
                Return String.Empty
            End If
            Return _csvData(key)
        End Get
    End Property
    Public ReadOnly Property DetailNumbers As IEnumerable(Of Integer)
        Get
            Return _detailNo.Keys
        End Get
    End Property
    Public ReadOnly Property TenpoCodes As IEnumerable(Of Integer)
        Get
            Return _tenpoCd.Keys
        End Get
    End Property

    Public ReadOnly Property Siire As String
        Get
            Return Item("C3")
        End Get
    End Property
    Public ReadOnly Property Year As String
        Get
            Return Item("N3")
        End Get
    End Property
    Public ReadOnly Property Month As String
        Get
            Return Item("P3")
        End Get
    End Property
    Public ReadOnly Property Day As String
        Get
            Return Item("R3")
        End Get
    End Property
    Public ReadOnly Property Tanto As String
        Get
            Return Item("W3")
        End Get
    End Property
    ''' <summary>
    ''' An unknown store code gives an empty column, so the key is just "6". That key never exists,
    ''' so the result is empty.
    ''' </summary>
    Public ReadOnly Property TenpoName(tenpoCd As Integer) As String
        Get
            ' For example, if row 5 holds 101 in column P, the store name is read from cell P6.
            Return Item(TenpoCdToColumn(tenpoCd) & "6")
        End Get
    End Property
    Public ReadOnly Property Hinban(detailNo As Integer) As String
        Get
            Return Detail("B", detailNo)
        End Get
    End Property
    Public ReadOnly Property SyohnName(detailNo As Integer) As String
        Get
            Return Detail("C", detailNo)
        End Get
    End Property
    Public ReadOnly Property Bumon(detailNo As Integer) As String
        Get
            Return Detail("D", detailNo)
        End Get
    End Property
    Public ReadOnly Property TagDate(detailNo As Integer) As String
        Get
            Return Detail("E", detailNo)
        End Get
    End Property
    Public ReadOnly Property TagComment(detailNo As Integer) As String
        Get
            Return Detail("F", detailNo)
        End Get
    End Property
    Public ReadOnly Property Memo(detailNo As Integer) As String
        Get
            Return Detail("G", detailNo)
        End Get
    End Property
    Public ReadOnly Property SSize(detailNo As Integer) As String
        Get
            Return Detail("H", detailNo)
        End Get
    End Property
    Public ReadOnly Property Color(detailNo As Integer) As String
        Get
            Return Detail("I", detailNo)
        End Get
    End Property
    Public ReadOnly Property Irisu(detailNo As Integer) As String
        Get
            Return Detail("J", detailNo)
        End Get
    End Property

    Public ReadOnly Property Dkin(detailNo As Integer) As String '2020/11/19 単価内税追加
        Get
            Return Detail("K", detailNo)
        End Get
    End Property
    Public ReadOnly Property Ukins(detailNo As Integer) As String
        Get
            Return Detail("M", detailNo)
        End Get
    End Property

    Public ReadOnly Property Comment(detailNo As Integer) As String
        Get
            Return Detail("N", detailNo)
        End Get
    End Property
    Public ReadOnly Property Teika(detailNo As Integer) As String
        Get
            Return Detail("O", detailNo)
        End Get
    End Property
    Public ReadOnly Property Kosu(detailNo As Integer, tenpoCd As Integer) As String
        Get
            Return Detail(TenpoCdToColumn(tenpoCd), detailNo)
        End Get
    End Property
    ''' <summary>
    ''' Before Load runs, the index is 0, which is column A.
    ''' </summary>
    Public ReadOnly Property Total(detailNo As Integer) As String
        Get
            Return Detail(columns(_totalIndex), detailNo)
        End Get
    End Property
    Public ReadOnly Property NDate(detailNo As Integer) As String
        Get
            Return Detail(columns(_nDateIndex), detailNo)
        End Get
    End Property
    ''' <summary>
    ''' Set by Load to the index of the first cell in row 5, from column P on, that is not an
    ''' integer.
    ''' </summary>
    Private _totalIndex As Integer
    Private _nDateIndex As Integer

    Public Sub New(file As String)
        ' Only stores the path, because the file is opened and read in Load.
        _file = file
    End Sub

    ''' <summary>
    ''' Calling Load twice on the same instance throws, because Dictionary.Add rejects the cell keys
    ''' and detail numbers already stored.
    ''' </summary>
    Public Sub Load()
        ' Starts at 1 so keys match spreadsheet row numbers.
        Dim lineNo = 1
        ' Becomes True at the first empty or non-integer cell of row 5 from column P on, which
        ' stops store-code scanning for the rest of that row.
        Dim isDateTotal = False
        ' Encoding.Default is the system ANSI code page.
        Using parser As TextFieldParser = New TextFieldParser(_file, System.Text.Encoding.Default)
            parser.TextFieldType = FieldType.Delimited
            parser.SetDelimiters(",")
            Do Until parser.EndOfData
                ' CSVファイルから1行読み込む
                Dim values As String() = parser.ReadFields()
                For Each val In values.Select(Function(Value, Index) (New With {.Value = Value, .Index = Index}))
                    ' Removes thousands separators, so "1,200" becomes "1200". A line with more
                    ' than 702 fields fails here because columns has no entry for the extra
                    ' fields.
                    _csvData.Add($"{columns(val.Index)}{lineNo}", val.Value.Replace(",", ""))
                    If val.Index = 0 Then
                        Dim detailNo = 0
                        ' Any line whose first field is an integer counts as a detail row. A
                        ' repeated number makes Add throw.
                        If Not String.IsNullOrEmpty(val.Value) AndAlso Integer.TryParse(val.Value, detailNo) Then
                            _detailNo.Add(detailNo, lineNo)
                        End If
                    End If
                    ' columns.IndexOf("P") is 15. For example, if P5 is "101", Q5 is "102" and R5
                    ' is "Total", then stores 101 and 102 map to P and Q. _totalIndex becomes 17
                    ' (R) and _nDateIndex becomes 18 (S), and later cells in row 5 are ignored.
                    If isDateTotal = False AndAlso lineNo = 5 AndAlso val.Index >= columns.IndexOf("P") Then
                        Dim tenpoCd = 0
                        If Not String.IsNullOrEmpty(val.Value) AndAlso Integer.TryParse(val.Value, tenpoCd) Then
                            ' A repeated store code in row 5 makes Add throw.
                            _tenpoCd.Add(tenpoCd, columns(val.Index))
                        Else
                            isDateTotal = True
                            _totalIndex = val.Index
                            _nDateIndex = val.Index + 1
                        End If
                    End If
                Next
                lineNo += 1
            Loop
        End Using
    End Sub


    Private _columns As List(Of String)
    ''' <summary>
    ''' Built on first use and reused afterwards. Index 0 is "A", 25 is "Z" and 26 is "AA".
    ''' </summary>
    Private ReadOnly Property columns As List(Of String)
        Get
            If _columns Is Nothing Then
                ' 702 = 26 + 26 × 26, which covers A through ZZ.
                _columns = Enumerable.Range(0, 702).Select(Function(i) ToAlphabet(i)).ToList
            End If
            Return _columns
        End Get
    End Property

    Private ReadOnly Property Detail(column As String, detailNo As Integer) As String
        Get
            Dim key = $"{column}{DetailNoToLine(detailNo)}"
            If Not _csvData.ContainsKey(key) Then
                Return String.Empty
            End If
            Return _csvData(key)
        End Get
    End Property

    Private ReadOnly Property DetailNoToLine(detailNo As Integer) As Integer
        Get
            If Not _detailNo.ContainsKey(detailNo) Then
                Return 0
            End If
            Return _detailNo(detailNo)
        End Get
    End Property

    Private ReadOnly Property TenpoCdToColumn(tenpoCd As Integer) As String
        Get
            If Not _tenpoCd.ContainsKey(tenpoCd) Then
                Return String.Empty
            End If
            Return _tenpoCd(tenpoCd)
        End Get
    End Property
    Private ReadOnly Property ToAlphabet(i As Integer) As String
        Get
            If i < 0 Then
                Return String.Empty
            End If
            ' Bijective base 26. For example, 27 gives m = 1 ("B"), then recurses on 0 ("A"),
            ' giving "AB". 26 gives "AA".
            Dim m = i Mod 26
            ' 65 is the character code of "A", so m from 0 to 25 gives "A" to "Z".
            Dim ch = Chr(m + 65).ToString

            ' i - m is a multiple of 26, so the division is exact. Subtracting 1 makes the prefix
            ' bijective: 701 gives m = 25 ("Z"), then (701 - 25) / 26 - 1 = 25 ("Z"), so the
            ' result is "ZZ". At 0 the recursion receives -1 and stops.
            Return ToAlphabet(CInt((i - m) / 26) - 1) & ch
        End Get
    End Property
End Class
