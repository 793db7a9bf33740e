<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProg
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.prog = New IxsaLin.GSProgressBar
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'prog
        '
        Me.prog.BackColor = System.Drawing.Color.Gray
        Me.prog.ColorScheme = IxsaLin.GSProgressBar.GSPB_COLORSCHEME.GS_GREEN
        Me.prog.GSBackcolor = System.Drawing.Color.Gray
        Me.prog.Location = New System.Drawing.Point(12, 11)
        Me.prog.Maximum = 100
        Me.prog.Minimum = 0
        Me.prog.Name = "prog"
        Me.prog.Size = New System.Drawing.Size(356, 18)
        Me.prog.TabIndex = 0
        Me.prog.Value = 0
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancel.Location = New System.Drawing.Point(135, 40)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(115, 28)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Button1"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmProg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(380, 80)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.prog)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmProg"
        Me.Text = "frmProg"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents prog As IxsaLin.GSProgressBar
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
