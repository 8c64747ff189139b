Partial Class LanguageComboBox
    Inherits System.Windows.Forms.ComboBox

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'LanguageComboBox
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Size = New System.Drawing.Size(121, 21)
        Me.ResumeLayout(False)

    End Sub

End Class
