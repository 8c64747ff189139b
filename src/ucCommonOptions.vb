''' <summary>
''' Common options of the add-ins: the UI language (caption and combo box with flags).
''' </summary>
Public Class ucCommonOptions
    Inherits UserControl

    ' Raised only when the user picks another language; strLang is its LangCode
    Public Event ucCO_LanguageChanged(strLang As String)

    ''' <summary>
    ''' The order of the items matters: cboLanguage_SelectedIndexChanged stores SelectedIndex as
    ''' CurrLang.
    ''' </summary>
    Friend WithEvents cboLanguage As New LanguageComboBox
    Friend lblLanguage As New ImageLabel
    Private bHideLanguage As Boolean
    Private bVertical As Boolean
    ''' <summary>
    ''' Set while Load selects the stored language, so that cboLanguage_SelectedIndexChanged ignores
    ''' that selection and saves nothing.
    ''' </summary>
    Private bLoading As Boolean

    Public Sub New()
        cboLanguage.Width = 160
        ' The third argument becomes the item's Tag, which is compared with LangCode on Load and
        ' becomes LangCode on a change.
        cboLanguage.Items.Add("Deutsch", My.Resources.de, "de-DE")
        cboLanguage.Items.Add("English", My.Resources.us, "en-US")
        ' With AutoSize the ImageLabel places its Target beside itself
        lblLanguage.Target = cboLanguage
        lblLanguage.AutoSize = True
        lblLanguage.AutoSizeMode = AutoSizeMode.GrowAndShrink
        lblLanguage.Text = IIf(CurrLang = eLanguage.German, "Sprache:", "Language:")
        Controls.Add(lblLanguage)
        Controls.Add(cboLanguage)
    End Sub

    Public Property HideLanguageSettings As Boolean
        Get
            Return bHideLanguage
        End Get
        Set(value As Boolean)
            bHideLanguage = value
            lblLanguage.Visible = Not value
            cboLanguage.Visible = Not value
        End Set
    End Property

    ' True: caption above the combo box; False: beside it
    Public Property ArrangeVertically As Boolean
        Get
            Return bVertical
        End Get
        Set(value As Boolean)
            bVertical = value
            ' When vertical, AutoSize is turned off and the label is sized once to its preferred
            ' size. The combo box then sits 3 pixels below the label, aligned on its left edge.
            lblLanguage.AutoSize = Not value
            If value Then
                lblLanguage.Size = lblLanguage.PreferredSize
                cboLanguage.Location = New Point(lblLanguage.Left, lblLanguage.Bottom + 3)
            Else
                ' The combo box sits 6 pixels right of the label and is centred on it vertically.
                ' For example, a label 23 high and a combo 21 high give (23-21)\2 = 1, so the
                ' combo's top is one pixel below the label's.
                cboLanguage.Location = New Point(lblLanguage.Right + 6, lblLanguage.Top + (lblLanguage.Height - cboLanguage.Height) \ 2)
            End If
        End Set
    End Property

    Private Sub ucCommonOptions_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' An error skips to the next statement, so bLoading is still reset at the end of Load.
        On Error Resume Next
        bLoading = True
        For Each objItem As LanguageComboBoxItem In cboLanguage.Items
            ' If no Tag equals LangCode, no item gets selected.
            If objItem.Tag = LangCode Then cboLanguage.SelectedItem = objItem
        Next
        bLoading = False
    End Sub

    Private Sub cboLanguage_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboLanguage.SelectedIndexChanged
        On Error Resume Next
        Dim strLang As String
        If bLoading Or cboLanguage.SelectedItem Is Nothing Then Exit Sub
        strLang = cboLanguage.SelectedItem.Tag
        ' Picking the language that is already current saves nothing and raises no event.
        If strLang = LangCode Then Exit Sub

        ' Registry and globals change together (see rdlOptions_OnClick); item 0 German, 1 English
        LangCode = strLang
        CurrLang = cboLanguage.SelectedIndex
        ' SaveSetting writes to the current user's Visual Basic program settings in the registry,
        ' storing CurrLang as its number in text.
        SaveSetting("SmartTools", "WdAutoBackup", "CurrLang", CStr(CurrLang))
        SaveSetting("SmartTools", "WdAutoBackup", "LangCode", LangCode)
        gobjLogger.Info("Language changed: " & LangCode)
        ' Raised last, so handlers already see the new LangCode and CurrLang.
        RaiseEvent ucCO_LanguageChanged(strLang)
    End Sub

End Class
