Imports AddinExpress.MSO

''' <summary>The add-in in Word: start, backups on save, Save As and close, on/off, quit.</summary>
Public Class WordTests
    Inherits AddinTest

    <Fact>
    Public Sub StartCreatesTheBackupFolderAndLoadsRibbonWithoutMenu()
        Assert.True(Directory.Exists(gstrBackupFolder))
        Assert.Equal(gstrBackupFolder, GetSetting("SmartTools", "WdAutoBackup", "BackupFolder", ""))
        Assert.Contains("xmlns:OBVATO=""SmartToolsAddIns""", objAddin.RibbonXml)
        Assert.Contains("<tab idQ=""OBVATO:SmartTools""", objAddin.RibbonXml)
        ' With the default AddinTest setup the add-in must keep the command bar popup whose tag
        ' starts with "aaaa" hidden; Word12Tests below expects the same popup visible.
        Assert.False(objAddin.GetContainer().Components.OfType(Of ADXCommandBarPopup).First(Function(c) c.ControlTag.StartsWith("aaaa")).Visible)
    End Sub

    <Fact>
    Public Sub SavingADocumentCopiesItIntoTheBackupFolder()
        Dim objDoc = objWord.Documents.Open(NewFile("Report.docx"))
        objDoc.Content.InsertAfter(" more")
        objDoc.Save()
        ' The backup is checked through WaitFor rather than right after Save, so the copy may
        ' appear after Save returns; exactly one file must result.
        Assert.True(WaitFor(Function() Backups.Length = 1))
        ' Backup names are a date (yyyy-MM-dd), two spaces, a time with hyphens for colons, then "
        ' - " and the original file name.
        Assert.Matches("^\d{4}-\d\d-\d\d  \d\d-\d\d-\d\d - Report\.docx$", Backups(0))
        ' The copy must hold the text as saved, including the inserted " more".
        Assert.Equal("text more", File.ReadAllText(gstrBackupFolder & Backups(0)))
    End Sub

    <Fact>
    Public Sub ANewDocumentSavedThroughSaveAsIsCopied()
        Dim objDoc = objWord.Documents.Add()
        objDoc.Content.InsertAfter("new")
        ' The handler is registered before Save because saving a document that has no path yet
        ' opens the Save As dialog, which would otherwise block the test.
        WhenOpen("WordDialog", Sub(frm)
                                   Find(Of TextBox)(frm).Text = Path.Combine(strDocs, "New.docx")
                                   Press(frm, "Save")
                               End Sub)
        objDoc.Save()
        Assert.True(WaitFor(Function() Backups.Length = 1))
        Assert.EndsWith(" - New.docx", Backups(0))
    End Sub

    <Fact>
    Public Sub TheLastDocumentIsSavedAndCopiedWhenItIsClosed()
        Dim objDoc = objWord.Documents.Open(NewFile("Last.docx"))
        objDoc.Content.InsertAfter(" changed")
        ' Closing a modified document asks whether to save; answering Yes must both save the file
        ' and produce one backup.
        WhenOpen("WordDialog", Sub(frm) Press(frm, "Yes"))
        objDoc.Close()
        Assert.Equal(0, objWord.Documents.Count)
        Assert.Equal("text changed", File.ReadAllText(Path.Combine(strDocs, "Last.docx")))
        Assert.EndsWith(" - Last.docx", Assert.Single(Backups))
    End Sub

    <Fact>
    Public Sub SwitchingOffStopsBackupsAndShowsOnTheButton()
        Dim objButton = RibbonControl("rbtnOnOff")
        ' Caption and glyph are captured before the click so the test can prove that both change.
        Dim strCaption = objButton.Caption, objGlyph = objButton.Glyph
        objAddin.ClickControl("rbtnOnOff")
        Assert.NotEqual(strCaption, objButton.Caption)
        Assert.NotSame(objGlyph, objButton.Glyph)
        Dim objDoc = objWord.Documents.Open(NewFile("Off.docx"))
        objDoc.Content.InsertAfter(" more")
        ' Only log text written after this offset is searched, so older entries cannot satisfy the
        ' wait.
        Dim intStart = LogText.Length
        objDoc.Save()
        ' Waiting for the save event's log entry shows the add-in handled the save, so the empty
        ' backup folder is not just a result of checking too early.
        Assert.True(WaitFor(Function() LogText.Substring(intStart).Contains("AIM/AfterSaveEvent, creating backup")))
        Assert.Empty(Backups)
    End Sub

    <Fact>
    Public Sub QuitShutsTheAddinDownWithoutAnError()
        Dim intStart = LogText.Length
        objWord.Quit()
        objAddin.Disconnect()
        Dim strLog = LogText.Substring(intStart)
        Assert.Contains("Quit...", strLog)
        Assert.DoesNotContain("ERROR", strLog)
        ' After Quit and Disconnect, both global references must be cleared.
        Assert.Null(gobjApplication)
        Assert.Null(gobjLICChecker)
    End Sub

    <Fact>
    Public Sub OpenBackupFolderStartsExplorerUnlessTooFewLicences()
        objAddin.ClickControl("rbtnOpenFolder")
        Assert.True(WaitFor(Function() File.Exists(strExplorerLog)))
        Assert.Equal(gstrBackupFolder, File.ReadAllText(strExplorerLog).Trim)
        ' The log is deleted so the second click is judged only by whether it writes a new one.
        File.Delete(strExplorerLog)
        gobjLICChecker.TooFewLICs = True
        WhenOpen("frmLICCheck", Sub(frm) frm.Close())
        objAddin.ClickControl("rbtnOpenFolder")
        ' Nothing is expected to appear, so a fixed pause replaces WaitFor.
        Threading.Thread.Sleep(500)
        Assert.False(File.Exists(strExplorerLog))
    End Sub

    <Fact>
    Public Sub HelpOpensTheHelpPageAndInfoShowsVersionAndLicence()
        objAddin.ClickControl("rbtnHelp")
        Assert.True(WaitFor(Function() File.Exists(strExplorerLog)))
        Assert.EndsWith("AutoBackup_de.html", File.ReadAllText(strExplorerLog).Trim)
        Dim strInfo = ""
        ' The handler is set before clicking Info so the label text is captured and the box
        ' closed.
        WhenOpen("frmMsgBoxEx", Sub(frm)
                                    strInfo = Find(Of Label)(frm).Text
                                    Press(frm, "OK")
                                End Sub)
        objAddin.ClickControl("rbtnInfo")
        Assert.Contains("v" & GetType(AddinModule).Assembly.GetName.Version.ToString(3), strInfo)
        Assert.Contains("Gratis", strInfo)
    End Sub

End Class

Public Class Word12Tests
    Inherits AddinTest

    Public Sub New()
        ' Passing 12 makes the base set up the add-in as under Word version 12.
        MyBase.New(12)
    End Sub

    <Fact>
    Public Sub Word12ShowsTheMenuWhoseButtonOpensTheBackupFolder()
        Assert.True(objAddin.GetContainer().Components.OfType(Of ADXCommandBarPopup).First(Function(c) c.ControlTag.StartsWith("aaaa")).Visible)
        ' ClickControl must report that it found the popup's button by this tag and clicked it.
        Assert.True(objAddin.ClickControl("431bc281-747e-4ca8-95de-f3ad9a206425"))
        Assert.True(WaitFor(Function() File.Exists(strExplorerLog)))
    End Sub

End Class
