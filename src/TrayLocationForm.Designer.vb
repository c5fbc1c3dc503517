<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class TrayLocationForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'TrayLocationForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(100, 100)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = j.bz(619611893)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = j.bz(619611893)
        Me.ResumeLayout(False)

    End Sub

End Class
