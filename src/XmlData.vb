''' <summary>
''' Holds a set of String values that are passed around as one unit. Because it is a structure, it
''' is copied on assignment, and every field starts as Nothing. The eighteen fields from Xmlメーカー to
''' Xml更新フラグ follow the same order as the Index members from Maker to Kosin.
''' </summary>
Public Structure XmlData
    Public Xml名称 As String
    Public Xmlタイトル As String
    Public Xml種別 As String
    Public Xmlヘダー As String
    Public Xmlメーカー As String
    Public Xml商品 As String
    Public Xml店舗 As String
    Public Xml伝票番号 As String
    Public Xml品番 As String
    Public Xmlカラー As String
    Public Xmlサイズ As String
    Public Xmlカラー番号 As String
    Public Xmlサイズ番号 As String
    Public Xml部門 As String
    Public Xml棚番 As String
    Public Xml上代 As String
    Public Xml発注数 As String
    Public Xml仕入数 As String
    Public Xml配分数 As String
    Public Xml済フラグ As String
    Public Xml更新日 As String
    Public Xml更新フラグ As String
    Public Xml読込ファイル As String
    Public Xml正常ファイル As String
    Public Xmlエラーファイル As String
    Public Xml帳票ヘッダーA As String
    Public Xmlプリンター As String
End Structure
