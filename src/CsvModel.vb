''' <summary>
''' Holds one imported CSV record. Its product, date and price values sit beside a TenpoList of
''' CsvTenpo entries, an IsError flag and the ImportFile name.
''' </summary>
Public Class CsvModel
    Public Property Siire As Integer
    Public Property SDate As Integer
    Public Property Tanto As Long
    Public Property Hinban As String
    Public Property SyohnName As String
    Public Property Bumon As Integer
    Public Property TagDate As Integer
    Public Property TagComment As String
    Public Property Memo As String
    Public Property SSize As String
    Public Property Color As String
    Public Property Irisu As Decimal
    Public Property Dkin As Decimal
    Public Property Ukins As Decimal
    Public Property Comment As String
    Public Property Teika As Decimal
    Public Property Total As Decimal
    Public Property NDate As Integer
    ''' <summary>
    ''' Not initialized here, so it stays Nothing until assigned.
    ''' </summary>
    Public Property TenpoList As CsvTenpoCollection
    ''' <summary>
    ''' A public field, unlike the surrounding properties.
    ''' </summary>
    Public LabelNo As Integer
    Public Property Jan As Long

    Public Property Dkins As Decimal
    Public Property IsError As Boolean
    Public Property ImportFile As String
End Class

Public Class CsvTenpoCollection
    Inherits ObjectModel.Collection(Of CsvTenpo)

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Collection(Of T) wraps the given list instead of copying it, so changes through either are
    ''' visible in both.
    ''' </summary>
    Public Sub New(list As IList(Of CsvTenpo))
        MyBase.New(list)
    End Sub
End Class
''' <summary>
''' Element type stored in CsvTenpoCollection.
''' </summary>
Public Class CsvTenpo
    Public Property Cd As Integer
    Public Property Name As String
    Public Property Kosu As Decimal
    Public Property HDenp As Integer
End Class
