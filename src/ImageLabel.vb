''' <summary>
''' A flat button with no border and transparent hover, press and checked colours, so it looks like
''' a label with its image before its text. When it is AutoSize and its size changes, it moves its
''' Target control to its right, centred vertically.
''' </summary>
Public Class ImageLabel
    Inherits System.Windows.Forms.Button

    Private m_Target As Windows.Forms.Control

    Public Property Target As Windows.Forms.Control
        Get
            Return m_Target
        End Get
        Set(value As Windows.Forms.Control)
            m_Target = value
        End Set
    End Property

    Public Sub New()
        m_Target = Nothing ''Default

        Me.FlatStyle = Windows.Forms.FlatStyle.Flat
        With Me.FlatAppearance
            .BorderSize = 0
            .CheckedBackColor = Color.Transparent
            .MouseDownBackColor = Color.Transparent
            .MouseOverBackColor = Color.Transparent
        End With
        Me.TextImageRelation = Windows.Forms.TextImageRelation.ImageBeforeText
    End Sub

    Private Sub ImageLabel_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        If Me.AutoSize And Not Target Is Nothing Then
            ' Places the target past both margins, e.g. right edge 100 with margins 3 and 2 gives
            ' Left 105.
            Target.Left = Me.Bounds.Right + Me.Margin.Right + Target.Margin.Left
            ' Centres on the label, e.g. Top 10, Height 30, target Height 20 gives 10 + 5 = 15.
            Target.Top = Me.Top + (Me.Height - Target.Height) / 2
        End If
    End Sub

End Class
