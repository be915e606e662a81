Partial Class DirList

    Private ReadOnly components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'DirList
        '
        Me.LineColor = System.Drawing.Color.Black
        Me.ResumeLayout(False)

    End Sub

End Class
