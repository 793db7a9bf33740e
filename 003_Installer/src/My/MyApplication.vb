Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            ' Builds a support message from the unhandled exception's text after two fixed
            ' paragraphs.
            Dim szMsg As String = "There was an unexpected error during installation." & vbCrLf & vbCrLf
            szMsg &= "Please contact support and report the message shown below." & vbCrLf & vbCrLf
            szMsg &= e.Exception.Message
        End Sub

    End Class

End Namespace
