Namespace My
    Partial Friend Class MyApplication
        ''' <summary>
        ''' Calls psb初期化 when the Startup event fires, before the startup form is created.
        ''' </summary>
        Private Sub MyApplication_Startup(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            psb初期化()
        End Sub
    End Class
End Namespace
