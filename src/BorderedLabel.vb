''' <summary>
''' Label with a thin border, drawn in the ForeColor when UseForegroundColor is True.
''' </summary>
Public Class BorderedLabel
    Inherits Label

    Private bUseForegroundColor As Boolean

    Public Property UseForegroundColor As Boolean
        Get
            Return bUseForegroundColor
        End Get
        Set(value As Boolean)
            bUseForegroundColor = value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Using objPen As New Pen(If(bUseForegroundColor, ForeColor, SystemColors.ControlDark))
            e.Graphics.DrawRectangle(objPen, 0, 0, Width - 1, Height - 1)
        End Using
    End Sub

End Class
