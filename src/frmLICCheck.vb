''' <summary>
''' Lizenzdialog / licence dialog: edition, serial, users and the LED of gobjLICChecker.
''' clsLICCheck calls UpdateDialog on the default instance while it is open.
''' </summary>
Public Class frmLICCheck
    Inherits Form

    ''' <summary>
    ''' UpdateDialog reads this to show or hide the red warning. The constructor's call sees False,
    ''' so set it and call UpdateDialog again to show the warning.
    ''' </summary>
    Public bWarning As Boolean
    Private lblWarning As New Label, lblInfo As New Label, lblLED As New Label, lblLEDText As New Label
    Private lvUsers As New ListView, btnOK As New Button

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(444, 340)
        lblWarning.SetBounds(12, 10, 420, 20)
        lblWarning.ForeColor = Color.Red
        lblWarning.Font = New Font(Font, FontStyle.Bold)
        lblInfo.SetBounds(12, 36, 420, 68)
        lblLED.SetBounds(12, 110, 16, 16)
        lblLED.BorderStyle = BorderStyle.FixedSingle
        lblLEDText.SetBounds(34, 110, 398, 20)
        With lvUsers
            .SetBounds(12, 136, 420, 160)
            .View = View.Details
            .FullRowSelect = True
            ' The headers start empty, and UpdateDialog fills them in the current language on
            ' every call.
            .Columns.Add("", 130)
            .Columns.Add("", 130)
            .Columns.Add("", 150)
        End With
        btnOK.SetBounds(357, 306, 75, 25)
        btnOK.Text = "OK"
        btnOK.DialogResult = DialogResult.OK
        AcceptButton = btnOK
        ' The single button is both accept and cancel button, so Enter and Esc both close the
        ' dialog with DialogResult.OK.
        CancelButton = btnOK
        Controls.AddRange(New Control() {lblWarning, lblInfo, lblLED, lblLEDText, lvUsers, btnOK})
        ' This fills the dialog at once, even before gobjLICChecker exists. In that case the grey
        ' LED, zero used licences and an empty list are shown.
        UpdateDialog()
    End Sub

    Public Sub UpdateDialog()
        ' A failing statement is skipped and the next one runs, so one unreadable value leaves its
        ' control as it was while the rest still update.
        On Error Resume Next
        Dim bDE As Boolean = (CurrLang = eLanguage.German)
        Dim objLIC As clsLICCheck = gobjLICChecker
        Dim lngUsed As Integer = 0

        Text = txtTitel & IIf(bDE, " - Lizenz", " - Licence")
        If Not objLIC Is Nothing Then lngUsed = objLIC.UsedLICs

        lblWarning.Visible = bWarning
        ' -1 in intLicType is the invalid-licence case. The text is chosen either way, but only
        ' bWarning makes it visible.
        If LICInfos.intLicType = -1 Then
            lblWarning.Text = IIf(bDE, "Die Lizenz ist ungültig.", "The licence is invalid.")
        Else
            lblWarning.Text = IIf(bDE, "Zu wenige Lizenzen: mehr Benutzer als lizenziert.", "Too few licences: more users than licensed.")
        End If

        lblInfo.Text = "Edition: " & LICEditionText() & vbNewLine &
            IIf(bDE, "Seriennummer: ", "Serial number: ") & LICInfos.strSerNum & vbNewLine &
            IIf(bDE, "Lizenzierte Benutzer: ", "Licensed users: ") & LICInfos.intLicType & vbNewLine &
            IIf(bDE, "Benutzte Lizenzen: ", "Used licences: ") & lngUsed

        If objLIC Is Nothing Then
            lblLED.BackColor = Color.Gray
            lblLEDText.Text = IIf(bDE, "Lizenzprüfung nicht gestartet", "Licence check not started")
        ElseIf objLIC.LEDRed Or objLIC.TooFewLICs Then
            lblLED.BackColor = Color.Red
            lblLEDText.Text = IIf(bDE, "Zu wenige Lizenzen", "Too few licences")
        ElseIf objLIC.LEDLila Then
            lblLED.BackColor = Color.MediumPurple
            lblLEDText.Text = IIf(bDE, "Terminalserver-Sitzung", "Terminal server session")
        ElseIf objLIC.LEDYellow Then
            lblLED.BackColor = Color.Yellow
            lblLEDText.Text = IIf(bDE, "Lizenzprüfung angehalten", "Licence check stopped")
        ElseIf objLIC.LEDBlue Then
            lblLED.BackColor = Color.Blue
            lblLEDText.Text = IIf(bDE, "Lizenzprüfung sendet nicht", "Licence check not sending")
        Else
            lblLED.BackColor = Color.LimeGreen
            lblLEDText.Text = IIf(bDE, "Lizenzen in Ordnung", "Licences OK")
        End If

        lvUsers.Columns(0).Text = IIf(bDE, "Benutzer", "User")
        lvUsers.Columns(1).Text = IIf(bDE, "Computer", "Computer")
        lvUsers.Columns(2).Text = IIf(bDE, "Angemeldet seit", "Logged on since")
        ' The list is cleared on every call so that repeated updates do not add the same rows
        ' twice.
        lvUsers.Items.Clear()
        If objLIC Is Nothing Then Exit Sub
        For Each objMsg As clsLICMessages In objLIC.Messages
            ' "g" is the current culture's short date with short time.
            lvUsers.Items.Add(New ListViewItem(New String() {objMsg.strUserName, objMsg.strCompName, objMsg.dtLoggedOn.ToString("g")}))
        Next
    End Sub

End Class
