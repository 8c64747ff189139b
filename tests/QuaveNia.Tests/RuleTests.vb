Imports AddinExpress.MSO

''' <summary>The rules the backups rest on: names, deleting, excluding, numbering, confirming, logging.</summary>
Public Class BackupRuleTests
    Inherits AddinTest

    <Theory>
    <InlineData("1", "^Report\.docx$")>
    <InlineData("2", "^\d{4}-\d\d-\d\d  \d\d-\d\d-\d\d - Report\.docx$")>
    <InlineData("3", "^Report - \d{4}-\d\d-\d\d  \d\d-\d\d-\d\d\.docx$")>
    <InlineData("4", "^Report -00001\.docx$")>
    Public Sub FilenameAdditionsNameTheBackup(strSetting As String, strPattern As String)
        ' Connect runs after the setting is written, so the add-in reads the new value as it would
        ' when Word starts. The values 1 to 4 give, in turn, the plain name, a leading timestamp,
        ' a trailing timestamp and a five-digit running number.
        SaveSetting("SmartTools", "WdAutoBackup", "FilenameAdditions", strSetting)
        Connect()
        objAddin.CreateBackup(NewFile("Report.docx"))
        ' Assert.Single also checks that exactly one copy was made.
        Assert.Matches(strPattern, Assert.Single(Backups))
    End Sub

    <Fact>
    Public Sub PreviousBackupsAreDeletedAndNormalDotIsExcluded()
        SaveSetting("SmartTools", "WdAutoBackup", "DelPrevBackups", "1")
        SaveSetting("SmartTools", "WdAutoBackup", "ExclNormalDot", "1")
        Connect()
        ' The folder is joined by plain concatenation, so these files land inside it only if
        ' gstrBackupFolder ends with a separator.
        File.WriteAllText(gstrBackupFolder & "2020-01-01  10-00-00 - Report.docx", "old")
        File.WriteAllText(gstrBackupFolder & "2020-01-01  10-00-00 - Other.docx", "old")
        objAddin.CreateBackup(NewFile("Report.docx"))
        objAddin.CreateBackup(NewFile("Normal.dotm"))
        ' Two files are expected. The old Report copy is replaced by a new timestamped one, the
        ' Other copy is left alone, and Normal.dotm gets no copy at all.
        Assert.Equal(2, Backups.Length)
        ' Backups sorts by name, so the 2020 file comes before any copy stamped with a later year.
        Assert.Equal("2020-01-01  10-00-00 - Other.docx", Backups(0))
        Assert.Matches("^\d{4}-\d\d-\d\d  \d\d-\d\d-\d\d - Report\.docx$", Backups(1))
        Assert.NotEqual("2020-01-01  10-00-00 - Report.docx", Backups(1))
    End Sub

    <Fact>
    Public Sub RunningNumberRenamesAnUnnumberedCopyFirst()
        File.WriteAllText(gstrBackupFolder & "Report.docx", "old")
        ' The unnumbered Report.docx is renamed to -00001 first, so the next free number is 00002.
        Assert.Equal("Report -00002.docx", GetNextNumberName("Report.docx", gstrBackupFolder))
        ' Only the renamed file exists afterwards, which shows that GetNextNumberName returns the
        ' name without creating the file.
        Assert.Equal({"Report -00001.docx"}, Backups)
    End Sub

    <Fact>
    Public Sub ConfirmAnsweredNoSkipsTheCopyAndKeepsOldOnesAndTheTickedBoxTurnsItOff()
        SaveSetting("SmartTools", "WdAutoBackup", "DoConfirm", "1")
        SaveSetting("SmartTools", "WdAutoBackup", "DelPrevBackups", "1")
        Connect()
        File.WriteAllText(gstrBackupFolder & "2020-01-01  10-00-00 - Report.docx", "old")
        ' The answer is queued before CreateBackup because the confirm box is modal and the call
        ' blocks until it closes. The timer still ticks inside the dialog's message loop. The
        ' buttons are German because that is the language after the settings reset.
        WhenOpen("frmMsgBoxEx", Sub(frm) Press(frm, "Nein"))
        objAddin.CreateBackup(NewFile("Report.docx"))
        ' Answering No leaves the old copy even though DelPrevBackups is on.
        Assert.Equal({"2020-01-01  10-00-00 - Report.docx"}, Backups)
        WhenOpen("frmMsgBoxEx", Sub(frm)
                                    Find(Of CheckBox)(frm, "chkDontAsk").Checked = True
                                    Press(frm, "Ja")
                                End Sub)
        objAddin.CreateBackup(NewFile("Report.docx"))
        ' After Yes, the new copy replaces the 2020 one, so exactly one file remains.
        Assert.NotEqual("2020-01-01  10-00-00 - Report.docx", Assert.Single(Backups))
        Assert.False(DoConfirm)
        ' Ticking the box turns confirming off both in memory and in the stored settings.
        Assert.Equal("0", GetSetting("SmartTools", "WdAutoBackup", "DoConfirm", ""))
    End Sub

    <Fact>
    Public Sub DoProtoDecidesWhetherDebugLinesAreLogged()
        For Each strProto In {"1", "0"}
            SaveSetting("SmartTools", "WdAutoBackup", "DoProto", strProto)
            ' A new application domain starts the add-in's modules afresh, as a new Word does.
            Dim objDomain = AppDomain.CreateDomain("DoProto" & strProto, Nothing, AppDomain.CurrentDomain.SetupInformation)
            ' DoCallBack needs a shared method. LogDebugLine runs in the new domain, where the
            ' logger is set up anew from the DoProto value just saved.
            objDomain.DoCallBack(AddressOf LogDebugLine)
            AppDomain.Unload(objDomain)
            ' The logged text carries this round's DoProto value, so the round for "0" cannot pass
            ' on the line written in the round for "1".
            Assert.Equal(strProto = "1", LogText.Contains("Debug line, DoProto " & strProto))
        Next
    End Sub

    Private Shared Sub LogDebugLine()
        gobjLogger.Debug("Debug line, DoProto " & GetSetting("SmartTools", "WdAutoBackup", "DoProto", ""))
    End Sub

End Class

''' <summary>The licence check and its dialog.</summary>
Public Class LicenceTests
    Inherits AddinTest

    <Fact>
    Public Sub CheckLicensesStopsOnlyOnTooFewUsersOrAnInvalidLicence()
        ' In the free version with nothing flagged, CheckLicenses returns False, meaning nothing
        ' stops.
        Assert.True(GratisVers)
        Assert.False(CheckLicenses())
        Dim bWarned As Boolean
        gobjLICChecker.TooFewLICs = True
        ' The licence dialog opens modally inside CheckLicenses, so it must be closed here or the
        ' call would not return.
        WhenOpen("frmLICCheck", Sub(frm)
                                    bWarned = True
                                    frm.Close()
                                End Sub)
        Assert.True(CheckLicenses())
        Assert.True(bWarned)
        gobjLICChecker.TooFewLICs = False
        ' A licence type of -1 counts as invalid; with TooFewLICs cleared, this is the only reason
        ' left for stopping.
        LICInfos.intLicType = -1
        WhenOpen("frmLICCheck", Sub(frm) frm.Close())
        Assert.True(CheckLicenses())
    End Sub

    <Fact>
    Public Sub TheLicenceDialogListsTheCheckersUsers()
        gobjLICChecker.Messages.Add(New clsLICMessages With {.strUserName = "ANNA", .strCompName = "pc-2", .dtLoggedOn = Now})
        Dim strUsers = ""
        WhenOpen("frmLICCheck", Sub(frm)
                                    strUsers = String.Join(",", Find(Of ListView)(frm).Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                                    frm.Close()
                                End Sub)
        ShowLICDialog(Nothing, False)
        ' The current user comes first, upper-cased, followed by the users in the checker's
        ' messages.
        Assert.Equal(UCase(NetworkUserName()) & ",ANNA", strUsers)
    End Sub

End Class

''' <summary>The options dialog: stored changes and the switch to English (ribbon and help follow).</summary>
Public Class OptionsTests
    Inherits AddinTest

    <Fact>
    Public Sub ChangesInTheDialogAreStored()
        Directory.Delete(gstrBackupFolder, True)
        WhenOpen("frmAutoBackup", Sub(frm)
                                      Press(frm, "obRunNum")
                                      Find(Of CheckBox)(frm, "cbSmallIcons").Checked = True
                                      Press(frm, "btnDone")
                                  End Sub)
        objAddin.ClickControl("rbtnOptions")
        ' The obRunNum option is stored as 4, the running-number setting.
        Assert.Equal("4", GetSetting("SmartTools", "WdAutoBackup", "FilenameAdditions", ""))
        ' Ticking cbSmallIcons gives the ribbon button its regular rather than large size.
        Assert.Equal(ADXRibbonXControlSize.Regular, RibbonControl("rbtnOpenFolder").Size)
        Assert.True(Directory.Exists(gstrBackupFolder))
    End Sub

    <Fact>
    Public Sub SwitchingToEnglishReopensTheDialogAndTheRibbonInEnglish()
        Dim strGermanCaption = RibbonControl("rbtnOpenFolder").Caption
        Dim strGermanDone = "", strEnglishDone = "", strTag = ""
        Dim bDoneInside As Boolean
        WhenOpen("frmAutoBackup", Sub(frm)
                                      Dim btnDone = Find(Of Button)(frm, "btnDone")
                                      strGermanDone = btnDone.Text
                                      bDoneInside = frm.ClientRectangle.Contains(frm.RectangleToClient(btnDone.RectangleToScreen(btnDone.ClientRectangle)))
                                      ' The handler for the English dialog is queued before the
                                      ' language changes. Passing frm as the excluded form keeps
                                      ' the German dialog, still open, from being taken for the
                                      ' new one.
                                      WhenOpen("frmAutoBackup", Sub(frmEnglish)
                                                                    strEnglishDone = Find(Of Button)(frmEnglish, "btnDone").Text
                                                                    Press(frmEnglish, "btnDone")
                                                                End Sub, frm)
                                      Dim cboLanguage = Find(Of ComboBox)(frm)
                                      cboLanguage.SelectedItem = cboLanguage.Items.Cast(Of Object).First(Function(i) i.ToString = "English")
                                      strTag = frm.Tag
                                  End Sub)
        objAddin.ClickControl("rbtnOptions")
        Assert.True(bDoneInside)
        Assert.Equal("!", strTag)
        Assert.NotEqual("", strGermanDone)
        Assert.NotEqual(strGermanDone, strEnglishDone)
        Assert.Equal("en-US", GetSetting("SmartTools", "WdAutoBackup", "LangCode", ""))
        Assert.Equal("1", GetSetting("SmartTools", "WdAutoBackup", "CurrLang", ""))
        Assert.Equal(1, CurrLang)
        Assert.NotEqual(strGermanCaption, RibbonControl("rbtnOpenFolder").Caption)
        Assert.StartsWith("Status: Active" & vbNewLine, RibbonControl("rbtnOnOff").Caption)
        objAddin.ClickControl("rbtnHelp")
        Assert.True(WaitFor(Function() File.Exists(strExplorerLog)))
        Assert.EndsWith("AutoBackup_en.html", File.ReadAllText(strExplorerLog).Trim)
    End Sub

End Class
