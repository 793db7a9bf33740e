' Shuts the application down whenever an exception escapes unhandled.
Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            ' Setting True makes the framework exit once this handler returns.
            e.ExitApplication = True
        End Sub

    End Class

End Namespace
