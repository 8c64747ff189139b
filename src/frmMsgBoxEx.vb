''' <summary>
''' The form MsgBoxEx shows and lays out. Each button's Tag holds its 1-based number.
''' </summary>
Public Class frmMsgBoxEx
    Inherits Form

    Public picIcon As New PictureBox With {.Location = New Point(12, 12), .Size = New Size(32, 32), .SizeMode = PictureBoxSizeMode.CenterImage}
    Public lblText As New Label With {.Location = New Point(56, 12), .AutoSize = False}
    Public chkDontAsk As New CheckBox With {.Name = "chkDontAsk", .AutoSize = True}
    ''' <summary>
    ''' WithEvents is needed for the Handles clause on tmrTimeOut_Tick. MsgBoxEx sets the interval
    ''' and starts the timer.
    ''' </summary>
    Public WithEvents tmrTimeOut As New Timer
    ''' <summary>
    ''' MsgBoxEx presets this with the result for closing without a button. Button_Click replaces it
    ''' with the button's Tag.
    ''' </summary>
    Public intResult As Integer

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        Controls.AddRange(New Control() {picIcon, lblText, chkDontAsk})
    End Sub

    Public Sub Button_Click(sender As Object, e As EventArgs)
        intResult = sender.Tag
        Close()
    End Sub

    ' Zeitlimit: unbeantwortet schließen / time-out: close unanswered
    Private Sub tmrTimeOut_Tick(sender As Object, e As EventArgs) Handles tmrTimeOut.Tick
        ' The timer is stopped first so no further tick fires while the form closes. intResult
        ' keeps its preset value.
        tmrTimeOut.Stop()
        Close()
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' The timer belongs to this form, so it is released here on every kind of close.
        tmrTimeOut.Dispose()
        MyBase.OnFormClosed(e)
    End Sub

End Class
