Partial Class clsDrawRelative

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'List1
        '
        Me.List1.Size = New System.Drawing.Size(637, 454)
        '
        'clsDrawRelative
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 17.0!)
        Me.ClientSize = New System.Drawing.Size(637, 454)
        Me.Name = "clsDrawRelative"
        Me.ResumeLayout(False)

    End Sub

End Class
