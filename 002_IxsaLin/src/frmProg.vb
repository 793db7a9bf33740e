''' <summary>
''' Progress window whose Cancel button sets a flag, which polling loops read through CancelledOP,
''' and then closes the form; the button caption comes from g_szCancel on load.
''' </summary>
Public Class frmProg
    Private m_Cancelled As Boolean = False
    Public ReadOnly Property CancelledOP As Boolean
        Get
            Return m_Cancelled
        End Get
    End Property
    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        m_Cancelled = True
        Me.Close()
    End Sub
    Private Sub frmProg_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        btnCancel.Text = g_szCancel
    End Sub
End Class
