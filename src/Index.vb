''' <summary>
''' 選択されるタブ番号を示します
''' </summary>
Public Enum Index
    ''' <summary>
    ''' Numbering starts at 2 and rises by one per member, ending with Kosin at 19.
    ''' </summary>
    Maker = 2
    Jan = 3
    Tenpo = 4
    HDenp = 5
    Hinban = 6
    Color = 7
    SSize = 8
    ColoNo = 9
    SizeNo = 10
    Bumon = 11
    Tana = 12
    Ukin = 13
    HacyuSuu = 14
    SiireSuu = 15
    Kosu = 16
    Sumi = 17
    KosinDate = 18
    Kosin = 19

End Enum
