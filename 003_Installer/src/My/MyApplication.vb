' Any exception the installer application leaves unhandled is reported in a critical message box
' that asks the user to contact support.
Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            ' Shows a support message: the unhandled exception's text after two fixed paragraphs.
            Dim szMsg As String = "There was an unexpected error during installation." & vbCrLf & vbCrLf
            szMsg &= "Please contact support and report the message shown below." & vbCrLf & vbCrLf
            ' Only the exception's Message text is shown, without its type, stack trace or inner
            ' exceptions.
            szMsg &= e.Exception.Message
            MsgBox(szMsg, MsgBoxStyle.Critical)
        End Sub

    End Class

End Namespace
