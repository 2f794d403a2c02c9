Namespace My
    Partial Friend Class MyApplication
        ''' <summary>
        ''' Startup fires before the main form exists, so settings load first.
        ''' </summary>
        Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            AppSettings.LoadSettings()
        End Sub
    End Class
End Namespace
