Imports System.Data.Common

''' <summary>
''' The Mate database connection, opened from the "Mate" connection string of App.config, and the
''' program's log.
''' </summary>
Public Class CommDB
    Public mcnnMate As DbConnection

    Public Sub New()
        Dim setting = Configuration.ConfigurationManager.ConnectionStrings("Mate")
        mcnnMate = DbProviderFactories.GetFactory(setting.ProviderName).CreateConnection()
        mcnnMate.ConnectionString = setting.ConnectionString
        mcnnMate.Open()
    End Sub

    ''' <summary>
    ''' Appends the message, with the time, to H0291HT.log beside the program.
    ''' </summary>
    Public Sub psbログ出力(message As String)
        IO.File.AppendAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "H0291HT.log"),
                              $"{DateTime.Now:yyyy/MM/dd HH:mm:ss} {message}{Environment.NewLine}")
    End Sub
End Class
