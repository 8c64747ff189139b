' Runs a Word add-in built on Add-in Express that copies each saved document into a backup folder.
' Startup reads the user's options from the registry into shared flags such as IsActive, DoDate,
' DateInFront, DoRunNum, DoConfirm and DelPrevBackups, sizes the ribbon, and starts a background
' license check whose completion sets up automatic updates. Saves reach CreateBackup through the
' events of clsSaveActionsHandler, and the DocumentBeforeSave handler follows the same steps on
' its own: build a backup name, optionally ask the user, delete older matching backups, then copy
' the file. IsMySaveAs is set around saves the add-in makes itself so they do not start another
' backup, and InBackStage records whether the backstage Save view is open.
Imports AddinExpress.MSO
Imports SmartTools

Partial Public Class AddinModule


    ''' <summary>
    ''' Reads the language settings from the registry and applies them to the thread and the
    ''' application before InitializeComponent, so the designer resources loaded there come from
    ''' that culture. The defaults are "0" and "de-DE" when nothing is stored.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Windows.Forms.Application.EnableVisualStyles()


        ' sprachabhängige Variable initialisieren
        CurrLang = GetSetting("SmartTools", "WdAutoBackup", "CurrLang", "0")     ' 0 = Deutsch; 1 = Englisch
        LangCode = GetSetting("SmartTools", "WdAutoBackup", "LangCode", "de-DE")
        ' CultureInfo throws on an unknown culture name, and nothing here catches it, so an
        ' unusable LangCode value in the registry ends construction with an exception.
        Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(LangCode)
        ' Set UI language
        My.Application.ChangeUICulture(LangCode)
        My.Application.ChangeCulture(LangCode)

        'This call is required by the Component Designer.
        InitializeComponent()
    End Sub

	''' <summary>
	''' Returns the host application typed as Word; the cast throws if the host object does not
	''' support that interface.
	''' </summary>
	Public ReadOnly Property WordApp() As Microsoft.Office.Interop.Word._Application
		Get
			Return CType(HostApplication, Microsoft.Office.Interop.Word._Application)
		End Get
	End Property

    ''' <summary>
    ''' Runs on the BackgroundWorker's thread, started at the end of AddinStartupComplete; the
    ''' completion handler then reads the results through LICInfos.
    ''' </summary>
    Private Sub bgwInitLICChecker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgwInitLICChecker.DoWork
        Call InitLICChecker()
    End Sub

    Private Sub bgwInitLICChecker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwInitLICChecker.RunWorkerCompleted
        ' Works out the maintenance end date that is passed to the update client.
        Dim dtCreationTime As Date = Nothing, dtMaintEnd As Date = Nothing
        ' The condition is the constant False, so strPro is always "wd-autobackup".
        Dim strPro As String = IIf(False, "wd-autobackup-pro", "wd-autobackup")
        If Not String.IsNullOrEmpty(LICInfos.strCreationTime) Then
            Try
                ' Text that fails to parse leaves dtCreationTime at Date's default, which equals
                ' Date.MinValue and counts as unknown below.
                dtCreationTime = Date.Parse(LICInfos.strCreationTime)
            Catch ex As Exception
            End Try
        End If

        ' The end date is chosen in this order: no end (MaxValue) for the free version, then a
        ' stored maintenance end, then the creation time plus one year, then MinValue. For
        ' example, with no stored end but a parsed creation time, the end falls one year after
        ' that time. A stored end that fails to parse leaves dtMaintEnd at its default, the same
        ' as MinValue.
        If GratisVers Then
            dtMaintEnd = Date.MaxValue
        Else
            If Not String.IsNullOrEmpty(LICInfos.strMaintenanceEnd) Then
                Try
                    dtMaintEnd = Date.Parse(LICInfos.strMaintenanceEnd)
                Catch ex As Exception
                End Try
            Else
                If Not dtCreationTime = Date.MinValue Then
                    dtMaintEnd = dtCreationTime.AddYears(1)
                Else
                    dtMaintEnd = Date.MinValue
                End If
            End If
        End If

        ' The update client gets this assembly's path and version, the registry key holding this
        ' add-in's settings, the maintenance end and a folder under AppDataPath. Its automatic
        ' mode is stopped again in AddinBeginShutdown.
        gobjAutoUpdate = New AutoUpdate.Controller.ServerClient(AutoUpdate.Controller.ServerClient.OfficeApplicationNames.ohaWd, "SmartTools AutoBackup", Reflection.Assembly.GetExecutingAssembly.Location, strPro, Reflection.Assembly.GetExecutingAssembly.GetName.Version, "HKEY_CURRENT_USER\Software\VB and VBA Program Settings\SmartTools\WdAutoBackup", dtMaintEnd, IO.Path.Combine(AppDataPath, "AutoUpdate"), False, Logging.Logger.LoggingLevel.eExceptions)
        gobjAutoUpdate.StartAutomatic()
    End Sub

    ''' <summary>
    ''' Created in AddinStartupComplete, waited on at shutdown, and its save events are handled at
    ''' the end of the class.
    ''' </summary>
    Private WithEvents SaveActionsWatcher As clsSaveActionsHandler = Nothing
    ''' <summary>
    ''' Set and cleared by the backstage Save view's show and hide events; DocumentBeforeSave reads
    ''' it.
    ''' </summary>
    Private InBackStage As Boolean = True
    ''' <summary>
    ''' True only while the add-in itself is saving, either through its own Save call or through the
    ''' separate Word instance used for online files. DocumentBeforeSave returns at once while it is
    ''' set.
    ''' </summary>
    Private IsMySaveAs As Boolean = False


    ' Hinweise:
    ' In dieser Proceduren steht der Code des Add-Ins beim Laden des Add-Ins
    ' Note: In this procedure is the code of the Add-Ins when loading
    Private Sub AddinModule_AddinInitialize(sender As Object, e As System.EventArgs) Handles Me.AddinInitialize
        ' --- Initialisierungscode ----
        On Error Resume Next

        gobjApplication = WordApp
        ' Both globals hold the same host object.
        gobjWord = WordApp

        gstrProgID = GetProgID()
        ' Gives "/32" for a 32-bit host and "/64" for any other.
        gstrOffBitness = IIf(HostBitness = ADXHostBitness.aAddinBitness_x86, "/32", "/64")


        Call GetTitleText()
    End Sub

    Private Sub AddinModule_OnRibbonBeforeLoad(sender As Object, e As ADXRibbonBeforeLoadEventArgs) Handles Me.OnRibbonBeforeLoad
        On Error Resume Next
        ' Replaces every "shared:" prefix in the ribbon XML, case-sensitive. The Shared tab and
        ' group then use the OBVATO namespace.
        e.Xml = Replace(e.Xml, "shared:", "OBVATO:", 1, , vbBinaryCompare)
        ' The second pass covers the token when it follows the colon instead of coming before it.
        ' Both passes compare in binary, so different capitalisation is left untouched.
        e.Xml = Replace(e.Xml, ":shared", ":OBVATO", 1, , vbBinaryCompare)
    End Sub

    ' --- Ribbon-Objekt zuweisen ---
    Private Sub AddinModule_OnRibbonLoaded(sender As Object, ribbon As IRibbonUI) Handles Me.OnRibbonLoaded
        ' Kept so later code can call Invalidate on it, as the options handler does after a
        ' language change.
        MyRibbon = ribbon
    End Sub

    Private Sub AddinModule_AddinStartupComplete(sender As Object, e As System.EventArgs) Handles Me.AddinStartupComplete
        On Error Resume Next

        Dim strAppDataFolder As String
        Dim strTemp As String
        Dim lngVersion As Long = HostMajorVersion
        ' For example, HostMajorVersion 16 with the application name "Word" gives
        ' "...\Office\16.0\Word\Resiliency\DoNotDisableAddinList", and the ProgID is written there
        ' as a DWord value of 4.
        Dim strRegPath As String = "HKEY_CURRENT_USER\Software\Microsoft\Office\" & lngVersion.ToString & ".0\" & GetApplicationName() & "\Resiliency\DoNotDisableAddinList"


        ' Fremd-Add-Ins nicht mehr als deaktiviert kennzeichnen
        If String.IsNullOrEmpty(gstrProgID) Then gstrProgID = Me.GetProgID()
        ' HKEY_CURRENT_USER\Software\Microsoft\Office\15.0\Word\Resiliency\DoNotDisableAddinList
        My.Computer.Registry.SetValue(strRegPath, gstrProgID, 4, Microsoft.Win32.RegistryValueKind.DWord)

        ' From here on the watcher delivers the save events that lead to CreateBackup.
        SaveActionsWatcher = New clsSaveActionsHandler(Me.HostApplication)
        ' Initial current language from registry to var 
        strAppDataFolder = AppDataPath()

        strTemp = GetSetting("SmartTools", "WdAutoBackup", "CurrLang", "0")
        ' Val turns the stored text into a number, and text that is not numeric gives 0.
        CurrLang = Val(strTemp)


        ' Ordner für Backup-Kopien einlesen
        strTemp = GetSetting("SmartTools", "WdAutoBackup", "BackupFolder", "")
        ' When no folder is stored, a default under the user's Documents folder is built and saved
        ' with a trailing slash so that later starts read it back. CreatePathDirs gets the path
        ' without the trailing slash, and gstrBackupFolder keeps it with one.
        If strTemp = "" Then
            ' SmartTools AutoBackup im Benutzerprofil anlegen
            strTemp = AddSlash(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)) & "SmartTools\" & GetApplicationName() & " AutoBackup"
            SaveSetting("SmartTools", "WdAutoBackup", "BackupFolder", AddSlash(strTemp))
        End If
        CreatePathDirs(SubSlash(strTemp))
        gstrBackupFolder = AddSlash(strTemp)


        ' AutoBackup kontrollieren
        strTemp = GetSetting("SmartTools", "WdAutoBackup", "IsActive", "1")
        ' Each flag is true only when the stored text is exactly "1". The defaults turn IsActive
        ' and DoSound on and leave the others off.
        IsActive = (strTemp = "1")

        strTemp = GetSetting("SmartTools", "WdAutoBackup", "DoSound", "1")
        DoSound = (strTemp = "1")

        ' Rückfrage vor jedem Backup:
        strTemp = GetSetting("SmartTools", "WdAutoBackup", "DoConfirm", "0")
        DoConfirm = (strTemp = "1")

        ' normale.vorlage von Backups ausschließen
        strTemp = GetSetting("SmartTools", "WdAutoBackup", "ExclNormalDot", "0")
        ExclNormalDot = (strTemp = "1")

        ' Vorherige Backups löschen
        strTemp = GetSetting("SmartTools", "WdAutoBackup", "DelPrevBackups", "0")
        DelPrevBackups = (strTemp = "1")

        strTemp = GetSetting("SmartTools", "WdAutoBackup", "FilenameAdditions", "2")
        ' FilenameAdditions "2" puts the date in front, "3" puts it behind, and "4" uses a running
        ' number; any other value, such as "1", leaves the name unchanged. For example, "3" gives
        ' DoDate True, DateInFront False and DoRunNum False.
        DoDate = (strTemp = "2" Or strTemp = "3")
        DateInFront = (strTemp = "2")
        DoRunNum = (strTemp = "4")      ' "1", "Kein Datum anhängen"

        ' Depends on IsActive and CurrLang, so it runs after they are read.
        UpdateRibbonUI()

        ' Hides the popup for host versions above 12.
        If GetApplicationVersion() > 12 Then
            adxPopupOBVATO.Visible = False
        End If

        GetTitleText()

        ' Fragenachdem Speichern von Normal.dot unterschlagen:
        gobjWord.NormalTemplate.Saved = True

        ' Started last, once every setting is in place; the worker and its completion handler set
        ' up the license check and the update client.
        bgwInitLICChecker.RunWorkerAsync()

    End Sub

    Private Sub AddinModule_AddinBeginShutdown(sender As Object, e As System.EventArgs) Handles Me.AddinBeginShutdown
        ' --- hier beginnt der Shutdown-Code das Add-Ins ----
        ' Note: In this procedure is the code of the Add-Ins when shutting down
        On Error Resume Next

        If Not IsNothing(SaveActionsWatcher) Then
            ' Waits until the watcher's work is done before the reference is dropped.
            SaveActionsWatcher.WaitForWorkDone()
            SaveActionsWatcher = Nothing
        End If

        ' If the completion handler never created the update client, this call fails, and On Error
        ' Resume Next lets the rest of the shutdown run.
        gobjAutoUpdate.StopAutomatic()
        ResetLICChecker()

        MyRibbon = Nothing
        ' Fragenachdem Speichern von Normal.dot unterschlagen:
        gobjWord.NormalTemplate.Saved = True
        gobjWord = Nothing
        gobjApplication = Nothing
        gobjAssy = Nothing

    End Sub

    ''' <summary>
    ''' Reads SmallIcons on every call: "1" makes the three buttons Regular size, and any other
    ''' value makes them Large. The caption has two lines only when the value is "0"; otherwise it
    ''' is one line joined by a comma. The glyph and caption follow IsActive and CurrLang.
    ''' </summary>
    Public Sub UpdateRibbonUI()
        ' hier den Ribbon und die Symbole aktualisieren
        ' Note: here you update the symbols of the Ribbons

        On Error Resume Next
        Dim strTemp As String

        strTemp = GetSetting("SmartTools", "WdAutoBackup", "SmallIcons", "0")
        rbtnOpenFolder.Size = IIf(strTemp = "1", ADXRibbonXControlSize.Regular, ADXRibbonXControlSize.Large)
        rbtnOnOff.Size = IIf(strTemp = "1", ADXRibbonXControlSize.Regular, ADXRibbonXControlSize.Large)
        sbtnOptions.Size = IIf(strTemp = "1", ADXRibbonXControlSize.Regular, ADXRibbonXControlSize.Large)

        rbtnOnOff.Glyph = IIf(IsActive, My.Resources.Toggle_ON, My.Resources.Toggle_OFF)
        If strTemp = "0" Then
            rbtnOnOff.Caption = IIf(CurrLang = eLanguage.German, IIf(IsActive, "Status: Aktiv", "Status: Inaktiv") & vbNewLine & IIf(IsActive, "Ausschalten", "Einschalten"), IIf(IsActive, "Status: Active", "Status: Inactive") & vbNewLine & IIf(IsActive, "Switch OFF", "Switch ON"))
        Else
            rbtnOnOff.Caption = IIf(CurrLang = eLanguage.German, IIf(IsActive, "Status: Aktiv, ", "Status: Inaktiv, ") & IIf(IsActive, "Ausschalten", "Einschalten"), IIf(IsActive, "Status: Active, ", "Status: Inactive, ") & IIf(IsActive, "switch off", "switch on"))
        End If
    End Sub

    Private Sub rbtnOpenFolder_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles rbtnOpenFolder.OnClick

        ' Reuses the menu handler, so the license check there applies to the ribbon button too.
        mbtnOpenFolder_Click(mbtnOpenFolder)

    End Sub

    Private Sub rbtnOnOff_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles rbtnOnOff.OnClick

        ' The change stays in memory; nothing here writes IsActive back to the registry.
        IsActive = Not IsActive
        UpdateRibbonUI()

    End Sub

    Private Sub rbtnHelp_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles rbtnHelp.OnClick
        ShowHelp()
    End Sub

    Private Sub rbtnInfo_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles rbtnInfo.OnClick
        ShowInfo("", "")
    End Sub

    ''' <summary>
    ''' Shows the options dialog in a loop, repeating while the form leaves "!" in its Tag. Each
    ''' round disposes the dialog, refreshes the ribbon if RibbonUpdate was set, and reloads the
    ''' ribbon texts when the stored LangCode has changed.
    ''' </summary>
    Private Sub rdlOptions_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles sbtnOptions.OnClick, rbtnOptions.OnClick
        On Error Resume Next
        Dim strTag As String
        Dim strLastLang As String
        Dim objfrm As frmAutoBackup

        ' Lange Laufzeit? Zuerst kontrolieren, ob die Laufzeit noch OK ist
        CheckLicenses()
        DoEvents()

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        DoEvents()

        Do
            strLastLang = LangCode
            objfrm = New frmAutoBackup
            With objfrm
                .ShowDialog()
                strTag = .Tag
                .Dispose()
            End With
            DoEvents()

            System.Windows.Forms.Cursor.Current = Cursors.Default
            DoEvents()

            If RibbonUpdate = True Then
                UpdateRibbonUI()
                RibbonUpdate = False
            End If

            ' Compares the stored language with the value taken before the dialog opened. The
            ' culture is then set from the LangCode variable, not from the registry value just
            ' read.
            If GetSetting("SmartTools", "WdAutoBackup", "LangCode", "de-DE") <> strLastLang Then
                Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(LangCode)
                ' Set UI language
                My.Application.ChangeUICulture(LangCode)
                My.Application.ChangeCulture(LangCode)

                MyRibbon.Invalidate()
                adxOBVATORibbonGroup.Invalidate()

                ' Resources for this class are applied again under the new culture and then passed
                ' to SwitchRibbonLanguage for the group's controls.
                Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(Me.GetType())
                resources.ApplyResources(Me, "$this")
                SwitchRibbonLanguage(adxOBVATORibbonGroup, resources)

                UpdateRibbonUI()
            End If

        Loop While strTag = "!"    ' Return "!" means: repeat calling the dialog!

    End Sub

    Private Sub mbtnRunAddIn_Click(sender As Object) Handles mbtnRunAddIn.Click
        On Error Resume Next
        Dim objfrm As frmAutoBackup

        ' Lange Laufzeit? Zuerst kontrolieren, ob die Laufzeit noch OK ist
        CheckLicenses()


        ' Shows the dialog once; unlike the options handler, it does not repeat on "!" and does
        ' not refresh the ribbon afterwards.
        Windows.Forms.Cursor.Current = Cursors.WaitCursor

        objfrm = New frmAutoBackup
        With objfrm
            .ShowDialog()
            .Close()
            .Dispose()
        End With


        System.Windows.Forms.Cursor.Current = Cursors.Default
        objfrm = Nothing


    End Sub

    Private Sub mbtnOpenFolder_Click(sender As Object) Handles mbtnOpenFolder.Click
        On Error Resume Next

        ' Lange Laufzeit? Zuerst kontrolieren, ob die Laufzeit noch OK ist
        If CheckLicenses() Then Exit Sub

        ' The folder is wrapped in Chr(34) quotes so that a path containing spaces reaches
        ' explorer as one argument.
        Shell("explorer.exe " & Chr(34) & gstrBackupFolder & Chr(34), AppWinStyle.NormalFocus)

    End Sub

    Private Sub adxBackstageViewSave_OnShow(sender As Object, context As Object) Handles adxBackstageViewSave.OnShow
        InBackStage = True
    End Sub


    Private Sub adxBackstageViewSave_OnHide(sender As Object, context As Object) Handles adxBackstageViewSave.OnHide
        InBackStage = False
    End Sub

    ' Kopie des <filename> anlegen und dieses bei Bedarf löschen
    Public Sub CreateBackup(ByVal filename As String)
        ' Called by the watcher's save handlers with the full name of the saved file. Errors while
        ' copying are caught by the inner Try, logged and shown to the user; any other exception
        ' reaches the outer Catch and is only logged.
        Dim strMask As String
        Dim lngResult As Long
        Dim strBackupDest As String = ""
        Dim strBackupName As String = ""
        Dim strMessage As String = ""
        Dim wdApp As Microsoft.Office.Interop.Word.Application = Nothing
        Dim wdDoc As Microsoft.Office.Interop.Word.Document = Nothing

        Try
            gobjLogger.Debug("! UserControl: " & gobjWord.UserControl.ToString)

            ' A backup is made only while the add-in is active and Word is under user control, so
            ' a Word started by automation makes none.
            If Not IsActive Or Not gobjWord.UserControl Then Exit Sub

            strBackupDest = filename

            strBackupName = FilenameOnly(strBackupDest)

            If ExclNormalDot Then
                gobjLogger.Info("Checking: " & strBackupName)
                ' This is a substring test on the lower-case name, so "Normal.dotm" and
                ' "normal.dotx" both match.
                If strBackupName.ToLower.Contains("normal.dot") Then
                    gobjLogger.Info("Excluding " & strBackupName & "...")
                    GoTo CB_On_ERR_Exit    'Exit Sub
                End If
            End If

            ' For "Report.docx", putting the date in front gives "yyyy-MM-dd  HH-mm-ss -
            ' Report.docx" with the current time filled in, and putting it behind gives "Report -
            ' yyyy-MM-dd  HH-mm-ss.docx". The two spaces between date and time must match the
            ' masks used for deleting.
            If DoDate Then
                If DateInFront Then
                    strBackupName = Format(Now(), "yyyy-MM-dd  HH-mm-ss") & " - " & strBackupName
                Else
                    strBackupName = AddSlash(PathOnly(strBackupName)) & NameOnly(strBackupName) & " - " & Format(Now(), "yyyy-MM-dd  HH-mm-ss") & "." & ExtOnly(strBackupName)
                End If
            Else
                ' aktuellen Dateinamen vorbereiten:
                If DoRunNum Then
                    strBackupName = GetNextNumberName(strBackupName, gstrBackupFolder)
                End If
            End If

            strBackupDest = AddSlash(gstrBackupFolder) & strBackupName

            If DoConfirm Then
                strMessage = IIf(CurrLang = eLanguage.German, "Backup von " & vbNewLine & vbNewLine & filename & vbNewLine & vbNewLine & "anlegen unter" & vbNewLine & vbNewLine & strBackupDest,
                                                "Create backup of " & vbNewLine & vbNewLine & filename & vbNewLine & vbNewLine & "as" & vbNewLine & vbNewLine & strBackupDest)
                lngResult = MsgBoxEx(strMessage, IIf(CurrLang = eLanguage.German, {"Ja", "Nein", "Deaktivieren"}, {"Yes", "No", "Deactivate"}), eIcons.vbQuestion, 0, 0, True, txtTitel, "", "", -1, -1, 0, Nothing, False, False, False)
                ' A result above 256 carries an extra flag. In that case confirmations are
                ' switched off and "0" is saved, and 256 is subtracted, so 258 is handled like 2.
                ' A result of 2 ends without a backup, 3 also sets IsActive to False and refreshes
                ' the ribbon, and any other value goes on.
                If lngResult > 256 Then
                    DoConfirm = False
                    SaveSetting("SmartTools", "WdAutoBackup", "DoConfirm", "0")
                    lngResult = lngResult - 256
                End If
                If lngResult = 2 Then GoTo CB_On_ERR_Exit    'Exit Sub
                If lngResult = 3 Then
                    IsActive = False
                    UpdateRibbonUI()
                    GoTo CB_On_ERR_Exit    'Exit Sub
                End If
            End If

            ' Old backups are deleted only once the backup is confirmed, just before the copy, so an
            ' answer of No or Deactivate keeps them.
            If DelPrevBackups Then
                gobjLogger.Info("DelPrevBackups: True...")
                ' alle Dateien mit Datum 00-00-00 löschen
                Dim dirinfo As New IO.DirectoryInfo(gstrBackupFolder)
                strMask = ""
                ' The mask follows the same naming option as the name built above; with neither
                ' dates nor running numbers it is only the extension pattern.
                If DoDate Then
                    If DateInFront Then
                        ' Matches names built above, for example "yyyy-MM-dd  HH-mm-ss - Report"
                        ' plus the extension. The two spaces between date and time must stay the
                        ' same in both places.
                        strMask = "????-??-??  ??-??-?? - " & IO.Path.GetFileNameWithoutExtension(FilenameOnly(filename))
                    Else
                        ' Matches names built above, for example "Report - yyyy-MM-dd  HH-mm-ss"
                        ' plus the extension.
                        strMask = IO.Path.GetFileNameWithoutExtension(FilenameOnly(filename)) & " - ????-??-??  ??-??-??"
                    End If
                Else
                    If DoRunNum Then
                        ' Five ? wildcards follow the base name and " -".
                        strMask = IO.Path.GetFileNameWithoutExtension(FilenameOnly(filename)) & " -?????"
                    End If
                End If
                ' Word hosts use ".doc*" and other hosts ".xl*". For example, a Word host with the
                ' date behind gives "Report - ????-??-??  ??-??-??.doc*".
                strMask &= IIf(GetApplicationName = "Word", ".doc*", ".xl*")
                gobjLogger.Info("Checking: " & strMask)
                Dim aryOldBackups() As IO.FileInfo = dirinfo.GetFiles(strMask)
                For Each objOldBackup As IO.FileInfo In aryOldBackups
                    gobjLogger.Info("Deleting: " & objOldBackup.FullName)
                    IO.File.Delete(objOldBackup.FullName)
                Next
            End If

            Try
                ' Files from the web host tested here are not copied with FileCopy. Instead, a
                ' separate Word instance opens them read-only and saves them to the backup path,
                ' with IsMySaveAs keeping that save from starting another backup.
                If filename.ToLower.StartsWith("http") And filename.ToLower.Contains("docs.live.net") Then
                    IsMySaveAs = True
                    wdApp = New Microsoft.Office.Interop.Word.ApplicationClass
                    wdDoc = wdApp.Documents.Open(filename, , True)
                    If Not IsNothing(wdDoc) Then
                        wdDoc.SaveAs(strBackupDest, , , , False)
                        wdDoc.Close(False)
                    End If
                    wdApp.Quit()
                    Runtime.InteropServices.Marshal.ReleaseComObject(wdApp)
                    wdApp = Nothing
                    IsMySaveAs = False
                Else
                    FileCopy(filename, strBackupDest)
                End If

                gobjLogger.Info("Copied: " & filename & vbNewLine & "        " & strBackupDest)

                ' Plays in the background, so the method does not wait for the sound to finish.
                If DoSound Then My.Computer.Audio.Play(My.Resources.AutoBackup, AudioPlayMode.Background)
            Catch ex As Exception
                ' The message reports Err.Description, not ex.Message.
                gobjLogger.Error("! Error creating backup: " & Err.Description & vbNewLine & "  " & filename & vbNewLine & "  " & strBackupDest)
                strMessage = IIf(CurrLang = eLanguage.German, "Fehler beim Anlegen des Backups: " & Err.Description & vbNewLine & vbNewLine & filename & vbNewLine & strBackupDest, "Error creating backup: " & Err.Description & vbNewLine & vbNewLine & filename & vbNewLine & strBackupDest)
                MsgBoxEx(strMessage, Nothing, eIcons.vbStop, 0, 0, False, txtTitel, "", "", -1, -1, 0, Nothing, False, False, False)
            Finally
                ' After an error in the online branch too, the separate instance ends and the flag clears.
                IsMySaveAs = False
                ' wdApp is set to Nothing after a successful quit, so this only quits an instance
                ' still running after an error.
                If Not IsNothing(wdApp) Then
                    wdApp.Quit()
                    Runtime.InteropServices.Marshal.ReleaseComObject(wdApp)
                End If
            End Try

' Reached by the early exits for an excluded template, No and Deactivate; the outer Try still
' covers it.
CB_On_ERR_Exit:
            DoEvents()

        Catch ex As Exception
            gobjLogger.Error("! CreateBackup: " & ex.Message & ", " & filename)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the backup before a save. It returns while IsMySaveAs is set and may take over the
    ''' save itself, then repeats CreateBackup's naming, confirmation, deletion and copy steps.
    ''' Errors are resumed throughout, and Err.Number after the copy decides between the success and
    ''' error messages.
    ''' </summary>
    Private Sub adxWordEvents_DocumentBeforeSave(ByVal sender As Object, ByVal e As AddinExpress.MSO.ADXHostBeforeSaveEventArgs)
        Dim strMask As String
        Dim strBackupDest As String
        Dim strBackupName As String
        Dim lngResult As Long
        Dim dlgBackup As Microsoft.Office.Interop.Word.Dialog = Nothing
        Dim Response As Object = Nothing
        Dim wdApp As Microsoft.Office.Interop.Word.Application = Nothing
        Dim wdDoc As Microsoft.Office.Interop.Word.Document = Nothing
        Dim strFilename As String
        Dim strMessage As String
        On Error Resume Next

        ' The Save below and the separate Word instance further down both run with IsMySaveAs set,
        ' so any save event they raise returns here instead of starting a second backup.
        If IsMySaveAs Then Exit Sub

        ' While the backstage Save view is open, the handler goes on only for a document with no
        ' unsaved changes and a Save As request.
        If InBackStage And (Not e.HostObject.Saved Or Not e.SaveAsUI) Then Exit Sub

        gobjLogger.Error("! UserControl: " & gobjWord.UserControl.ToString)

        If Not IsActive Or Not gobjWord.UserControl Then Exit Sub

        ' Lange Laufzeit? Zuerst kontrolieren, ob die Laufzeit noch OK ist
        If CheckLicenses() Then Exit Sub

        strMessage = "SaveAsUI: " & CStr(e.SaveAsUI) & ", Saved: " & e.HostObject.Saved & ", File: " & e.HostObject.FullName
        gobjLogger.Info(strMessage)

        ' Word's own save is cancelled, and the handler shows the Save As dialog itself. Display
        ' returns -1 for OK, after which Execute saves under the chosen name; cancelling the
        ' dialog ends without a backup.
        If (e.SaveAsUI) Then ' -> zeigt Dialog (und entscheidet, ob gespeichert wird...)
            dlgBackup = gobjWord.Dialogs(Microsoft.Office.Interop.Word.WdWordDialog.wdDialogFileSaveAs)
            Response = dlgBackup.Display
            e.Cancel = True
            If Response <> -1 Then
                ' der Dialog wurde abgebrochen --> Speichern wird nicht durchgeführt
                ' -> Backup wurde deshalb auch nicht ausgelöst... :)
                Exit Sub
            Else
                dlgBackup.Execute()
            End If
        End If
        ' Unsaved changes are saved here with IsMySaveAs set, so the nested save event returns at
        ' once, and Word's save is cancelled because it has already happened. A document with no
        ' path has never been saved and gets no backup.
        If Not e.HostObject.Saved Then
            ' => Datei hat noch Änderungen ungesichert
            If e.HostObject.Path <> "" Then
                IsMySaveAs = True
                e.HostObject.Save()
                IsMySaveAs = False
                e.Cancel = True
            Else
                Exit Sub
            End If
        End If

        ' Read after any Save As above, so the backup uses the new name.
        strFilename = e.HostObject.FullName
        strBackupName = FilenameOnly(strFilename)

        If ExclNormalDot Then
            gobjLogger.Info("Checking: " & strBackupName)
            If strBackupName.ToLower.Contains("normal.dot") Then
                gobjLogger.Info("Excluding " & strBackupName & "...")
                GoTo CB_On_ERR_Exit
            End If
        End If

        ' Uses the same naming rules as CreateBackup; the names and the deletion masks below must
        ' change together.
        If DoDate Then
            If DateInFront Then
                strBackupName = Format(Now(), "yyyy-MM-dd  HH-mm-ss") & " - " & strBackupName
            Else
                strBackupName = AddSlash(PathOnly(strBackupName)) & NameOnly(strBackupName) & " - " & Format(Now(), "yyyy-MM-dd  HH-mm-ss") & "." & ExtOnly(strBackupName)
            End If
        Else
            ' aktuellen Dateinamen vorbereiten:
            If DoRunNum Then
                strBackupName = GetNextNumberName(strBackupName, gstrBackupFolder)
            End If
        End If

        strBackupDest = AddSlash(gstrBackupFolder) & strBackupName

        If DoConfirm Then
            strMessage = IIf(CurrLang = eLanguage.German, "Backup von " & vbNewLine & vbNewLine & strFilename & vbNewLine & vbNewLine & "anlegen unter" & vbNewLine & vbNewLine & strBackupDest,
                                            "Create backup of " & vbNewLine & vbNewLine & strFilename & vbNewLine & vbNewLine & "as" & vbNewLine & vbNewLine & strBackupDest)
            lngResult = MsgBoxEx(strMessage, IIf(CurrLang = eLanguage.German, {"Ja", "Nein", "Deaktivieren"}, {"Yes", "No", "Deactivate"}), eIcons.vbQuestion, 0, 0, True, txtTitel, "", "", -1, -1, 0, Nothing, False, False, False)
            ' Handles the result as CreateBackup does: above 256 turns confirmation off, 2 skips
            ' the backup, and 3 deactivates the add-in.
            If lngResult > 256 Then
                DoConfirm = False
                SaveSetting("SmartTools", "WdAutoBackup", "DoConfirm", "0")
                lngResult = lngResult - 256
            End If
            If lngResult = 2 Then GoTo CB_On_ERR_Exit    'Exit Sub
            If lngResult = 3 Then
                IsActive = False
                UpdateRibbonUI()
                GoTo CB_On_ERR_Exit
            End If
        End If
        ' Old backups are deleted only once the backup is confirmed, just before the copy.
        If DelPrevBackups Then
            gobjLogger.Info("DelPrevBackups: True...")
            ' alle Dateien mit Datum 00-00-00 löschen
            Dim dirinfo As New IO.DirectoryInfo(gstrBackupFolder)
            strMask = ""
            If DoDate Then
                If DateInFront Then
                    ' Must keep the same layout as the name built above, including the two spaces
                    ' between date and time.
                    strMask = "????-??-??  ??-??-?? - " & IO.Path.GetFileNameWithoutExtension(FilenameOnly(strFilename))
                Else
                    strMask = IO.Path.GetFileNameWithoutExtension(FilenameOnly(strFilename)) & " - ????-??-??  ??-??-??"
                End If
            Else
                If DoRunNum Then
                    strMask = IO.Path.GetFileNameWithoutExtension(FilenameOnly(strFilename)) & " -?????"
                End If
            End If
            strMask &= IIf(GetApplicationName = "Word", ".doc*", ".xl*")
            gobjLogger.Info("Checking: " & strMask)
            Dim aryOldBackups() As IO.FileInfo = dirinfo.GetFiles(strMask)
            For Each objOldBackup As IO.FileInfo In aryOldBackups
                gobjLogger.Info("Deleting: " & objOldBackup.FullName)
                IO.File.Delete(objOldBackup.FullName)
            Next
        End If
        ' Errors are resumed silently in this handler, so Err is cleared here. Err.Number after the
        ' copy then reflects only that step.
        Err.Clear()
        If strFilename.ToLower.StartsWith("http") And strFilename.ToLower.Contains("docs.live.net") Then
            IsMySaveAs = True
            wdApp = New Microsoft.Office.Interop.Word.ApplicationClass
            wdDoc = wdApp.Documents.Open(strFilename, , True)
            If Not IsNothing(wdDoc) Then
                wdDoc.SaveAs(strBackupDest, , , , False)
                wdDoc.Close(False)
            End If
            wdApp.Quit()
            Runtime.InteropServices.Marshal.ReleaseComObject(wdApp)
            wdApp = Nothing
            IsMySaveAs = False
        Else
            FileCopy(strFilename, strBackupDest)
        End If

        If Err.Number = 0 Then
            gobjLogger.Info("Copied: " & strFilename & vbNewLine & "        " & strBackupDest)
            If DoSound Then My.Computer.Audio.Play(My.Resources.AutoBackup, AudioPlayMode.Background)
        Else
            gobjLogger.Error("! Error creating backup: " & Err.Description & vbNewLine & "  " & strFilename & vbNewLine & "  " & strBackupDest)
            strMessage = IIf(CurrLang = eLanguage.German, "Fehler beim Anlegen des Backups: " & Err.Description & vbNewLine & vbNewLine & strFilename & vbNewLine & strBackupDest, "Error creating backup: " & Err.Description & vbNewLine & vbNewLine & strFilename & vbNewLine & strBackupDest)
            MsgBoxEx(strMessage, Nothing, eIcons.vbStop, 0, 0, False, txtTitel, "", "", -1, -1, 0, Nothing, False, False, False)
        End If

' Every exit after the checks at the top passes through here, which clears the dialog reference
' and Err.
CB_On_ERR_Exit:
        dlgBackup = Nothing
        DoEvents()
        Err.Clear()
        Exit Sub

    End Sub

    Private Sub adxWordEvents_DocumentBeforePrint(ByVal sender As Object, ByVal e As AddinExpress.MSO.ADXHostBeforeActionEventArgs) Handles adxWordEvents.DocumentBeforePrint
        ' Set before printing and cleared again when a window is activated; only this flag changes
        ' here.
        NoTimerCheck = True
    End Sub

    Private Sub adxWordEvents_WindowActivate(ByVal sender As Object, ByVal hostObj As Object, ByVal window As Object) Handles adxWordEvents.WindowActivate
        NoTimerCheck = False
    End Sub

    ''' <summary>
    ''' Each watcher event leads to one CreateBackup call. When isClosed is True, the name comes
    ''' from the watcher's FilenameOnClose instead of doc; otherwise a doc of Nothing gives no
    ''' backup.
    ''' </summary>
    Private Sub SaveActionsWatcher_AfterSaveEvent(doc As Microsoft.Office.Interop.Word.Document, isClosed As Boolean) Handles SaveActionsWatcher.AfterSaveEvent
        gobjLogger.Info("AIM/AfterSaveEvent" & IIf(isClosed, " with Close...", "..."))

        If isClosed Then
            gobjLogger.Info("AIM/AfterSaveEvent with Close: " & SaveActionsWatcher.FilenameOnClose & ", creating backup...")
            CreateBackup(SaveActionsWatcher.FilenameOnClose)
        Else
            If Not IsNothing(doc) Then
                gobjLogger.Info("AIM/AfterSaveEvent, creating backup...")
                CreateBackup(doc.FullName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Routes autosaves the same way as normal saves.
    ''' </summary>
    Private Sub SaveActionsWatcher_AfterAutoSaveEvent(doc As Microsoft.Office.Interop.Word.Document, isClosed As Boolean) Handles SaveActionsWatcher.AfterAutoSaveEvent
        gobjLogger.Info("AIM/AfterAutoSaveEvent" & IIf(isClosed, " with Close...", "..."))

        If isClosed Then
            gobjLogger.Info("AIM/AfterAutoSaveEvent with Close: " & SaveActionsWatcher.FilenameOnClose & ", creating backup...")
            CreateBackup(SaveActionsWatcher.FilenameOnClose)
        Else
            If Not IsNothing(doc) Then
                gobjLogger.Info("AIM/AfterAutoSaveEvent, creating backup...")
                CreateBackup(doc.FullName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Routes saves started from the user interface the same way.
    ''' </summary>
    Private Sub SaveActionsWatcher_AfterUISaveEvent(doc As Microsoft.Office.Interop.Word.Document, isClosed As Boolean) Handles SaveActionsWatcher.AfterUISaveEvent
        gobjLogger.Info("AIM/AfterUISaveEvent" & IIf(isClosed, " with Close...", "..."))

        If isClosed Then
            gobjLogger.Info("AIM/AfterUISaveEvent with Close: " & SaveActionsWatcher.FilenameOnClose)
            CreateBackup(SaveActionsWatcher.FilenameOnClose)
        Else
            If Not IsNothing(doc) Then
                gobjLogger.Info("AIM/AfterUISaveEvent, creating backup...")
                CreateBackup(doc.FullName)
            End If
        End If
    End Sub

    Private Sub adxWordEvents_Quit(sender As Object, e As System.EventArgs) Handles adxWordEvents.Quit
        gobjLogger.Info("Quit...")

        ' Only marks the watcher as quitting; any effect of that flag lies in the watcher.
        If Not IsNothing(SaveActionsWatcher) Then SaveActionsWatcher.isQuitting = True
    End Sub
End Class
