<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GSProgressBar
    Inherits System.Windows.Forms.UserControl

   ' Required by the Windows Form Designer
   Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
       If disposing Then
          If Not (components Is Nothing) Then
             components.Dispose()
          End If
       End If
       MyBase.Dispose(disposing)
    End Sub

   'NOTE: The following procedure is required by the Windows Form Designer
   'It can be modified using the Windows Form Designer.  
   'Do not modify it using the code editor.
   <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
      Me.SuspendLayout()
      '
      'GSProgressBar
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.BackColor = System.Drawing.Color.Gray
      Me.Name = "GSProgressBar"
      Me.Size = New System.Drawing.Size(285, 22)
      Me.ResumeLayout(False)

   End Sub

End Class
