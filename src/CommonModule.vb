''' <summary>
''' Globals shared by the data classes, set by psb初期化 when the program starts.
''' </summary>
Public Module CommonModule
    Public gobjCommDB As CommDB
    Public gintIni会社 As Integer

    ''' <summary>
    ''' Reads the company code from App.config and opens the Mate database.
    ''' </summary>
    Public Sub psb初期化()
        gintIni会社 = CInt(Configuration.ConfigurationManager.AppSettings("会社"))
        gobjCommDB = New CommDB
    End Sub
End Module
