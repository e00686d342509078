Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' Fills the login data (g_CLogin) from the settings before the main form loads.
        ''' </summary>
        Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            mod_Main.AppInit()
        End Sub

    End Class

End Namespace
