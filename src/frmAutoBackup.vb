' Provides the settings dialog for automatic backups. It lets the user choose where backup copies
' go: a documents subfolder, a detected Dropbox, OneDrive or Google Drive folder, or any folder
' they pick. It also sets how backup filenames are decorated and whether backups are active at
' all. Load probes each cloud service, stores each candidate path in its option button's Tag and
' tooltip, and checks the button whose path starts the current backup folder. The chosen folder
' lives as the tooltip text of lblFolder, which the Done, Choose and Open handlers read back. Most
' methods run under On Error Resume Next, so a failing step is skipped with earlier values kept.
Imports System.IO
Imports System.Threading
Imports System.Globalization
Imports OBVATOTrace.ErrorTrace
Imports System.Security.Permissions
Imports AddinExpress.MSO
Imports stdole
Imports System.Media
Imports System.Text

Imports System.Runtime.InteropServices


Public Class frmAutoBackup

    'True for TabControl and Combo
    Dim Startup As Boolean = True

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

    Private Sub frmAutoBackup_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' Any failing step below, such as a missing registry key or a short JSON token list, is
        ' skipped and leaves strPath with its previous value.
        On Error Resume Next


        'True for TabControl and Combo
        Startup = True

        ' Set form options and transparency
        SetFormOptics(Me, True, Nothing, False)


        ' Set Tooltips
        ' -------------

        ' Default-Ordner
        Dim strPath As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments.ToString()
        ' Each candidate folder gets the same per-application subfolder, built from the host
        ' application name and txtProgName.
        strPath = Path.Combine(strPath, "SmartTools\" & GetApplicationName() & " " & txtProgName)
        ttForm.SetToolTip(obLocalFolder, strPath)
        obLocalFolder.Tag = strPath
        ' The comparison is case-insensitive and prefix-based, so a backup folder nested deeper
        ' under this path still checks the button.
        If gstrBackupFolder.ToLower.StartsWith(strPath.ToLower) Then obLocalFolder.Checked = True

        ' Dropbox
        obDropBox.Enabled = False
        ' A folder saved earlier by the manual prompt further down takes precedence over every
        ' detection step, and strPath then keeps that folder for the subfolder append.
        strPath = GetSetting("SmartTools", "WdAutoBackup", "DropboxFolder", "")
        If strPath <> "" Then
            obDropBox.Enabled = True
        Else

            Dim json As String = ""

            ' The JSON file is looked for under APPDATA first and only under LOCALAPPDATA when the
            ' first is missing.
            strPath = Environ("APPDATA")
            strPath = AddSlash(Path.Combine(strPath, "Dropbox"))
            Dim strFile As String = strPath & "info.json"
            If File.Exists(strFile) Then
                json = LoadTextFile(strFile, Nothing, Encoding.Default)
            Else
                strPath = Environ("LOCALAPPDATA")
                strPath = AddSlash(Path.Combine(strPath, "Dropbox"))
                strFile = strPath & "info.json"
                If File.Exists(strFile) Then
                    json = LoadTextFile(strFile, Nothing, Encoding.Default)
                End If
            End If

            If json <> "" Then
                ' Splitting on double quotes makes every quoted value its own token, and index 5
                ' is the second quoted value after the first key. For text such as {"a": {"b":
                ' "C:\\X"}}, the tokens are {, a, ": {", b, ": " and C:\\X. The replace then turns
                ' C:\\X into C:\X.
                Dim jsonStrings = Split(json, """")
                strPath = jsonStrings(5)
                strPath = Replace(strPath, "\\", "\")
            Else
                strPath = ""
            End If

            If strPath = "" Then
                ' Four registry locations are tried in turn: user, user WOW6432Node, machine, then
                ' machine WOW6432Node. The search stops at the first non-empty InstallPath.
                strPath = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\DropBox", "InstallPath", "")
                If strPath = "" Then
                    strPath = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\WOW6432Node\DropBox", "InstallPath", "")
                End If
                If strPath = "" Then
                    strPath = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\DropBox", "InstallPath", "")
                End If
                If strPath = "" Then
                    strPath = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\WOW6432Node\DropBox", "InstallPath", "")
                End If

                If strPath <> "" Then
                    ' A found InstallPath only proves the service is installed; the folder itself
                    ' is assumed to be Dropbox under the user profile. When no registry entry
                    ' exists, the button stays disabled.
                    strPath = AddSlash(Environ("USERPROFILE")) & "Dropbox"
                    If Directory.Exists(strPath) Then
                        obDropBox.Enabled = True
                    Else
                        ' When the profile folder is absent, the Dropbox shortcut in the user's
                        ' Links folder is resolved instead.
                        Dim strLink As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "Links\Dropbox.lnk")
                        If File.Exists(strLink) Then
                            strPath = ResolveLink(strLink)
                        Else
                            strPath = ""
                        End If
                        If Directory.Exists(strPath) Then
                            obDropBox.Enabled = True
                        Else
                            ' As a last resort the user locates the folder by hand. A non-empty
                            ' answer is saved, so the next Load takes the early branch at the
                            ' saved setting.
                            strPath = OpenFolder(IIf(CurrLang = eLanguage.German, "Dropbox-Ordner nicht gefunden, bitte manuell lokalisieren:", "Dropbox folder not found, please locate manually:"), strPath, False)
                            If strPath <> "" Then
                                obDropBox.Enabled = True
                                SaveSetting("SmartTools", "WdAutoBackup", "DropboxFolder", strPath)
                            End If
                        End If
                    End If
                End If
            Else
                ' now reading DropboxFolder from json ...
                obDropBox.Enabled = True
            End If
        End If
        If obDropBox.Enabled Then
            ' By this point strPath holds the base Dropbox folder from whichever branch succeeded.
            strPath = Path.Combine(strPath, "SmartTools\" & GetApplicationName() & " " & txtProgName)
            ttForm.SetToolTip(obDropBox, strPath)
            obDropBox.Tag = strPath
            If gstrBackupFolder.ToLower.StartsWith(strPath.ToLower) Then obDropBox.Checked = True
        End If

        ' OneDrive / SkyDrive
        obOneDrive.Enabled = False
        ' The OneDrive registry value is tried before the older SkyDrive one; only when both are
        ' empty are the profile folders OneDrive and then SkyDrive tested on disk.
        strPath = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\OneDrive", "UserFolder", "")
        If strPath = "" Then
            strPath = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\SkyDrive", "UserFolder", "")
        End If

        If strPath <> "" Then
            obOneDrive.Enabled = True
        Else
            strPath = AddSlash(Environ("USERPROFILE")) & "OneDrive"
            If Not Directory.Exists(strPath) Then
                strPath = AddSlash(Environ("USERPROFILE")) & "SkyDrive"
            End If
            If Directory.Exists(strPath) Then obOneDrive.Enabled = True
        End If
        If obOneDrive.Enabled Then
            strPath = Path.Combine(strPath, "SmartTools\" & GetApplicationName() & " " & txtProgName)
            ttForm.SetToolTip(obOneDrive, strPath)
            obOneDrive.Tag = strPath
            If gstrBackupFolder.ToLower.StartsWith(strPath.ToLower) Then obOneDrive.Checked = True
        End If

        ' google drive
        strPath = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Google\Drive", "Installed", "")
        ' Google Drive is offered only when the Installed registry value reads "true" (any case).
        ' The folder must also exist under the profile or under GDrive\Google Drive.
        obGDrive.Enabled = (LCase(strPath) = "true")
        If obGDrive.Enabled Then
            strPath = AddSlash(Environ("USERPROFILE")) & "Google Drive"
            If Not Directory.Exists(strPath) Then
                strPath = AddSlash(Environ("USERPROFILE")) & "GDrive\Google Drive"
                If Not Directory.Exists(strPath) Then obGDrive.Enabled = False
            End If
            If obGDrive.Enabled Then
                strPath = Path.Combine(strPath, "SmartTools\" & GetApplicationName() & " " & txtProgName)
                ttForm.SetToolTip(obGDrive, strPath)
                obGDrive.Tag = strPath
                If gstrBackupFolder.ToLower.StartsWith(strPath.ToLower) Then obGDrive.Checked = True
            End If
        End If

        ' Called directly so the cloud buttons get positioned; because Startup is still True, the
        ' handler stops before touching lblFolder or saving the folder.
        obFolderType_CheckedChanged(obLocalFolder, Nothing)
        ' The label gets a display form of the path from AdjustedPath, while the full path goes
        ' into the tooltip, which later handlers read back as the stored folder.
        lblFolder.Text = AdjustedPath(gstrBackupFolder, lblFolder, False, 0, Nothing)
        ttForm.SetToolTip(lblFolder, gstrBackupFolder)

        ' ----

        cbSound.Checked = DoSound
        cbConfirm.Checked = DoConfirm
        cbExclNormalDot.Checked = ExclNormalDot
        ' The running-number option wins over the date options; the date goes in front only when
        ' both DoDate and DateInFront are set. With neither flag set, the plain filename option is
        ' chosen.
        If DoRunNum Then
            obRunNum.Checked = True
        Else
            If DoDate And DateInFront Then
                obDateInFront.Checked = True
            Else
                If DoDate Then
                    obDateBehind.Checked = True
                Else
                    obNoAdditions.Checked = True
                End If
            End If
        End If
        cbDelPrevBackups.Checked = DelPrevBackups

        ' Tooltip and caption texts are built from the current language and from whether the host
        ' is Word (document, NORMAL.DOT*) or otherwise a workbook (PERSONAL.XL*).
        ttForm.SetToolTip(obNoAdditions, IIf(CurrLang = eLanguage.German, _
                                             "Nur Dateiname " & IIf(GetApplicationName = "Word", "des Dokuments", "der Arbeitsmappe") & " verwenden", _
                                             "Just use filename of " & IIf(GetApplicationName = "Word", "document", "workbook")))

        cbExclNormalDot.Text = IIf(CurrLang = eLanguage.German, _
                                   IIf(GetApplicationName = "Word", "NORMAL.DOT*", "PERSONAL.XL*") & " ausschließen", _
                                   "Exclude " & IIf(GetApplicationName = "Word", "NORMAL.DOT*", "PERSONAL.XL*"))

        ttForm.SetToolTip(cbExclNormalDot, IIf(CurrLang = eLanguage.German, _
                                               "Wenn aktiviert, wird von " & IIf(GetApplicationName = "Word", "NORMAL.DOT*", "PERSONAL.XL*") & " keine Sicherungskopie erstellt", _
                                               "Exclude " & IIf(GetApplicationName = "Word", "NORMAL.DOT*", "PERSONAL.XL*") & " from backups?"))


        ' Only the stored value "1" counts as checked; the default "0" and any other value leave
        ' small icons off.
        strPath = GetSetting("SmartTools", "WdAutoBackup", "SmallIcons", "0")
        cbSmallIcons.Checked = (strPath = "1")

        UpdateSample()

        UpdateStatus()

        ' Cleared last, so later user clicks on the controls save their settings.
        Startup = False

    End Sub

    ''' <summary>
    ''' Detects the base folders of the three cloud services and stores each in the button's Tag and
    ''' tooltip without the per-application subfolder that Load appends. It logs what the registry
    ''' reported. A service whose folder cannot be found on disk leaves its button disabled or shows
    ''' an error message.
    ''' </summary>
    Public Sub InitCloudDrives()

        Dim strBaseFolder As String
        Dim strPath As String = ""

        On Error Resume Next

        ' Dropbox

        Dim json As String = ""

        strPath = Environ("APPDATA")
        strPath = AddSlash(Path.Combine(strPath, "Dropbox"))
        Dim strFile As String = strPath & "info.json"
        If File.Exists(strFile) Then
            json = LoadTextFile(strFile, Nothing, Encoding.Default)
        Else
            strPath = Environ("LOCALAPPDATA")
            strPath = AddSlash(Path.Combine(strPath, "Dropbox"))
            strFile = strPath & "info.json"
            If File.Exists(strFile) Then
                json = LoadTextFile(strFile, Nothing, Encoding.Default)
            End If
        End If

        If json <> "" Then
            Dim jsonStrings = Split(json, """")
            ' Same quote-split lookup as in Load: index 5 of the double-quote tokens is taken as
            ' the folder, with doubled backslashes reduced to single ones.
            strPath = jsonStrings(5)
            strPath = Replace(strPath, "\\", "\")
        Else
            strPath = ""
        End If

        If strPath = "" Then
            strPath = AddSlash(Environ("USERPROFILE")) & "Dropbox"
        End If
        ' An empty or non-existent result disables the Dropbox button on the next line.
        If Not Directory.Exists(strPath) Then strPath = ""

        obDropBox.Enabled = (strPath <> "")
        If obDropBox.Enabled Then
            strBaseFolder = strPath
            If Not Directory.Exists(strBaseFolder) Then
                MsgBoxError("Dropbox ist nicht mit den Standardeinstellungen installiert, Basisordner '" & strBaseFolder & "' nicht gefunden - bitte in den Optionen unter 'Basisordner/Dropbox' einstellen...", "", "", False)
            End If
            ttForm.SetToolTip(obDropBox, strBaseFolder)
            obDropBox.Tag = strBaseFolder
        End If

        ' ------

        ' SkyDrive/OneDrive
        strPath = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\SkyDrive", "UserFolder", "")
        ' Logs the SkyDrive value before the OneDrive fallback, then logs again after it. The
        ' second log line therefore shows whichever value ended up in strPath.
        gobjLogger.Info("SkyDrive/UserFolder: " & IIf(strPath = "", "Not installed!", strPath))
        If strPath = "" Then
            strPath = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\OneDrive\Accounts\Personal", "UserFolder", "")
        End If
        gobjLogger.Info("OneDrive/UserFolder: " & IIf(strPath = "", "Not installed!", strPath))

        obOneDrive.Enabled = (strPath <> "")
        If obOneDrive.Enabled Then
            strBaseFolder = strPath
            If strBaseFolder = "" Then strBaseFolder = AddSlash(Environ("USERPROFILE")) & "SkyDrive"
            ' When the registry folder does not exist on disk, the profile OneDrive folder is
            ' tried before reporting an error.
            If Not Directory.Exists(strBaseFolder) Then strBaseFolder = AddSlash(Environ("USERPROFILE")) & "OneDrive"
            If Not Directory.Exists(strBaseFolder) Then
                MsgBoxError("OneDrive ist nicht mit den Standardeinstellungen installiert, Basisordner '" & strBaseFolder & "' nicht gefunden - bitte in den Optionen unter 'Basisordner/OneDrive' einstellen...", "", "", False)
            End If

            ttForm.SetToolTip(obOneDrive, strBaseFolder)
            obOneDrive.Tag = strBaseFolder
        End If

        ' ------

        strPath = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Google\Drive", "Installed", "")
        gobjLogger.Info("GDrive/Installed: " & IIf(strPath = "", "Not installed!", strPath))

        obGDrive.Enabled = (LCase(strPath) = "true")
        If obGDrive.Enabled Then

            ' A base folder saved in the settings overrides the default Google Drive folder under
            ' the user profile.
            strBaseFolder = GetSetting("SmartTools", "WdAutoBackup", "GoogleDriveBase", "")
            If strBaseFolder = "" Then strBaseFolder = AddSlash(Environ("USERPROFILE")) & "Google Drive"

            If Not Directory.Exists(strBaseFolder) Then
                MsgBoxError("Google Drive ist nicht mit den Standardeinstellungen installiert, Basisordner '" & strBaseFolder & "' nicht gefunden - bitte in den Optionen unter 'Basisordner/Google Drive' einstellen...", "", "", False)
            End If

            ttForm.SetToolTip(obGDrive, strBaseFolder)
            obGDrive.Tag = strBaseFolder
        End If

    End Sub

    ''' <summary>
    ''' Builds a sample backup filename from the selected naming option, the language, the host
    ''' application and its version. It shows the result in lblFilenameSample, so the user sees the
    ''' effect of each option at once.
    ''' </summary>
    Public Sub UpdateSample()

        Dim strDocType As String = IIf(CurrLang = eLanguage.German, _
                                       IIf(GetApplicationName = "Word", "Dokument", "Arbeitsmappe"), _
                                       IIf(GetApplicationName = "Word", "Document", "Workbook"))

        Dim strFN As String

        Dim strTimeStr As String
        Dim strMSOVersionStr As String

        On Error Resume Next

        ' Uses the current time so the date options show a realistic stamp in the same layout
        ' backups would get.
        strTimeStr = Format(Now(), "yyyy-MM-dd  HH-mm-ss")
        ' The extension is .doc for Word and .xls otherwise, with an x added when the application
        ' version is above 11.
        strMSOVersionStr = IIf(GetApplicationName = "Word", ".doc", ".xls") & IIf(GetApplicationVersion > 11, "x ", "")

        ' The options are tested in the same precedence as Load. For example, English Excel above
        ' version 11 with the running number shows "Workbook -00043.xlsx".
        If obRunNum.Checked Then
            strFN = strDocType & " -00043" & strMSOVersionStr
        Else
            If obDateInFront.Checked Then
                strFN = strTimeStr & " - " & strDocType & strMSOVersionStr
            Else
                If obDateBehind.Checked Then
                    strFN = strDocType & " - " & strTimeStr & strMSOVersionStr
                Else
                    strFN = strDocType & strMSOVersionStr
                End If
            End If
        End If
        lblFilenameSample.Text = IIf(CurrLang = eLanguage.German, "Beispiel: ", "Sample: ") & strFN

    End Sub

    ''' <summary>
    ''' Reflects the global IsActive flag in the status label and its tooltip. The toggle button
    ''' always offers the opposite action, showing the OFF image and Deactivate while active.
    ''' </summary>
    Public Sub UpdateStatus()
        On Error Resume Next

        lblStatus.Image = Nothing

        If IsActive Then
            lblStatus.Text = IIf(CurrLang = eLanguage.German, "momentan aktiviert.", "currently activated.")
            ttForm.SetToolTip(lblStatus, IIf(CurrLang = eLanguage.German, "Es werden Backups erstellt...", "Backups will be created..."))
            btnSwitchStatus.Image = My.Resources.Toggle_OFF_32
            btnSwitchStatus.Text = IIf(CurrLang = eLanguage.German, "Deaktivieren", "Deactivate")
        Else
            lblStatus.Text = IIf(CurrLang = eLanguage.German, "momentan deaktiviert!", "currently deactivated!")
            ttForm.SetToolTip(lblStatus, IIf(CurrLang = eLanguage.German, "Es werden keine Backups erstellt...", "No backups will be created..."))
            btnSwitchStatus.Image = My.Resources.Toggle_ON_32
            btnSwitchStatus.Text = IIf(CurrLang = eLanguage.German, "Aktivieren", "Activate")
        End If
    End Sub

    '-----------------
    ' Private subs

    Private Sub picLogo_Click(sender As Object, e As System.EventArgs) Handles picLogo.Click
        runURL("http://www.office-addins.example/katalog#" & GetApplicationName.ToLower, ProcessWindowStyle.Maximized, False)
    End Sub

    Private Sub btnHelp_Click(sender As System.Object, e As System.EventArgs) Handles btnHelp.Click
        ShowHelp()
    End Sub

    Private Sub btnInfo_Click(sender As System.Object, e As System.EventArgs) Handles btnInfo.Click
        ShowInfo("", "")
    End Sub

    Private Sub btnLicense_Click(sender As System.Object, e As System.EventArgs) Handles btnLicense.Click
        ShowLICDialog(Me, False)
    End Sub


    ' ----

    Private Sub btnDone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDone.Click
        Dim strFolder As String
        On Error Resume Next
        ' Reads the chosen folder from the lblFolder tooltip, which holds the full path. It
        ' creates the path if needed and stores it in the global with a trailing slash.
        strFolder = ttForm.GetToolTip(lblFolder)
        CreatePathDirs(strFolder)
        gstrBackupFolder = AddSlash(strFolder)
    End Sub

    Private Sub btnSwitchStatus_Click(sender As System.Object, e As System.EventArgs) Handles btnSwitchStatus.Click
        On Error Resume Next
        ' Flips the global first so UpdateStatus draws the new state. The setting is stored as "1"
        ' or "0", and RibbonUpdate is raised so the ribbon can refresh.
        IsActive = Not IsActive
        UpdateStatus()
        If Not Startup Then SaveSetting("SmartTools", "WdAutoBackup", "IsActive", IIf(IsActive, "1", "0"))
        RibbonUpdate = True
    End Sub

    Private Sub obFolderType_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles obLocalFolder.CheckedChanged, obDropBox.CheckedChanged, obOneDrive.CheckedChanged, obGDrive.CheckedChanged
        ' Handles all four folder buttons. The three cloud buttons are laid out in a row to the
        ' right of obLocalFolder, each 10 pixels after the previous one's width.
        Dim rbList() As RadioButton = New RadioButton() {obDropBox, obOneDrive, obGDrive}
        Dim xPos As Integer
        Dim rbObj As RadioButton
        Dim strFolder As String

        ' Move buttons on form
        On Error Resume Next
        xPos = obLocalFolder.Bounds.Right + 10
        For Each rbObj In rbList
            rbObj.Left = xPos
            xPos += rbObj.Width + 10
        Next

        ' do not process when running intitially for checkboxes ...
        If Startup Then Exit Sub

        ' set basefolder tooltip
        strFolder = sender.Tag
        lblFolder.Text = AdjustedPath(strFolder, lblFolder, False, 0, Nothing)
        ttForm.SetToolTip(lblFolder, strFolder)

        ' Persists the folder immediately; btnDone additionally creates it and updates the global.
        SaveSetting("SmartTools", "WdAutoBackup", "BackupFolder", strFolder)

    End Sub

    Private Sub btnChooseFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChooseFolder.Click

        Dim strFolder As String
        On Error Resume Next

        ' The current folder in the tooltip becomes the start folder of the picker. An empty
        ' result means the dialog was cancelled and nothing changes.
        strFolder = ttForm.GetToolTip(lblFolder)
        strFolder = OpenFolder(IIf(CurrLang = eLanguage.German, "Ordner für Backups wählen:", "Choose folder for backups"), strFolder, True)
        If strFolder = "" Then Exit Sub

        lblFolder.Text = AdjustedPath(strFolder, lblFolder, False, 0, Nothing)
        ttForm.SetToolTip(lblFolder, strFolder)
        SaveSetting("SmartTools", "WdAutoBackup", "BackupFolder", strFolder)

    End Sub

    Private Sub btnOpenFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenFolder.Click

        Dim intResult As Integer
        Dim strFolder As String
        On Error Resume Next

        ' When CheckLicenses returns True, the folder is neither created nor opened.
        If CheckLicenses Then Exit Sub

        strFolder = ttForm.GetToolTip(lblFolder)
        If Not Directory.Exists(strFolder) Then

            If CurrLang = eLanguage.German Then
                intResult = MsgBoxEx("Der Ordner " & vbCrLf & vbCrLf & _
                                     strFolder & vbCrLf & vbCrLf & _
                                     "existiert noch nicht, Ordner anlegen?", _
                                     New Object() {"Jetzt anlegen", "Später anlegen"}, eIcons.vbExclamation, 2, 2, False, "", "", "", -1, -1, 0, Nothing, False, False, False)
            Else
                intResult = MsgBoxEx("Folder " & vbCrLf & vbCrLf & _
                                     strFolder & vbCrLf & vbCrLf & _
                                     "doesn't exists, create folder?", _
                                     New Object() {"Create now", "Create later"}, eIcons.vbExclamation, 2, 2, False, "", "", "", -1, -1, 0, Nothing, False, False, False)
            End If
            ' A result of 2 leaves without creating the folder or opening Explorer; any other
            ' result continues.
            If intResult = 2 Then Exit Sub

        End If

        CreatePathDirs(strFolder)

        ' The path is wrapped in quotes so Explorer receives folders containing spaces as one
        ' argument.
        Shell("explorer.exe """ & strFolder & """", vbNormalFocus, False, -1)

    End Sub

    Private Sub cbSound_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbSound.CheckedChanged
        On Error Resume Next
        ' The global follows the checkbox even during Load. Only later, user-made changes save the
        ' setting, and turning sound on plays the backup sound once as a preview.
        DoSound = cbSound.Checked
        If (Startup) Then Exit Sub
        If cbSound.Checked Then
            My.Computer.Audio.Play(My.Resources.AutoBackup, AudioPlayMode.Background)
        End If
        SaveSetting("SmartTools", "WdAutoBackup", "DoSound", IIf(cbSound.Checked, "1", "0"))
    End Sub

    Private Sub cbConfirm_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbConfirm.CheckedChanged
        On Error Resume Next
        DoConfirm = cbConfirm.Checked
        If (Startup) Then Exit Sub
        SaveSetting("SmartTools", "WdAutoBackup", "DoConfirm", IIf(cbConfirm.Checked, "1", "0"))
    End Sub

    Private Sub cbExclNormalDot_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbExclNormalDot.CheckedChanged
        ' Unlike the neighbouring handlers, this one has no On Error Resume Next, so an error in
        ' SaveSetting is not silently skipped.
        ExclNormalDot = cbExclNormalDot.Checked
        If (Startup) Then Exit Sub
        SaveSetting("SmartTools", "WdAutoBackup", "ExclNormalDot", IIf(cbExclNormalDot.Checked, "1", "0"))
    End Sub

    Private Sub cbDelPrevBackups_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbDelPrevBackups.CheckedChanged
        DelPrevBackups = cbDelPrevBackups.Checked
        If (Startup) Then Exit Sub
        SaveSetting("SmartTools", "WdAutoBackup", "DelPrevBackups", IIf(cbDelPrevBackups.Checked, "1", "0"))
    End Sub

    Private Sub cbSmallIcons_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbSmallIcons.CheckedChanged
        ' Not mirrored to a global; the stored setting plus RibbonUpdate carry the change.
        If (Startup) Then Exit Sub
        SaveSetting("SmartTools", "WdAutoBackup", "SmallIcons", IIf(cbSmallIcons.Checked, "1", "0"))
        RibbonUpdate = True
    End Sub

    Private Sub obFileAdditions_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles obDateInFront.CheckedChanged, obDateBehind.CheckedChanged, obNoAdditions.CheckedChanged, obRunNum.CheckedChanged
        ' Handles all four naming buttons. The date-in-front option also sets DoDate, so DoDate is
        ' True for either date option and False for the running-number and plain options.
        DoDate = obDateInFront.Checked Or obDateBehind.Checked
        DateInFront = obDateInFront.Checked
        DoRunNum = obRunNum.Checked
        ' The sample is refreshed even during Load, before the Startup check.
        UpdateSample()
        If (Startup) Then Exit Sub
        ' Saves the Tag text of the button that raised the event as the stored naming choice.
        SaveSetting("SmartTools", "WdAutoBackup", "FilenameAdditions", sender.Tag.ToString)
    End Sub

    ' Fenster Dialogsprache einstellen
    ' ---------------------------------
    Private Sub ucCommOptions_Load(sender As Object, e As System.EventArgs) Handles ucCommOptions.Load

    End Sub

    Private Sub ucCommOptions_ucCO_LanguageChanged(strLang As String) Handles ucCommOptions.ucCO_LanguageChanged

        On Error Resume Next

        ' Applies the new UI culture to this thread before closing, so forms created afterwards on
        ' it use the new language.
        Thread.CurrentThread.CurrentUICulture = New CultureInfo(strLang)

        ' Set variable to show that program should restart
        Me.Tag = "!"

        ' Closing right after setting Tag lets whoever opened the dialog inspect Tag for the
        ' restart marker.
        Me.Close()

    End Sub

    Private Sub lblStatus_MouseEnter(sender As Object, e As System.EventArgs)
        ' ttForm is shared by every control. Balloon style, icon and title are set only while the
        ' pointer is over the status label, with a warning icon when backups are inactive.
        With ttForm
            .IsBalloon = True
            .ToolTipIcon = IIf(IsActive, ToolTipIcon.Info, ToolTipIcon.Warning)
            .ToolTipTitle = "Status"
        End With
    End Sub

    Private Sub lblStatus_MouseLeave(sender As Object, e As System.EventArgs)
        With ttForm
            ' Restores the plain tooltip style so other controls' tooltips show no icon or title.
            .IsBalloon = False
            .ToolTipIcon = ToolTipIcon.None
            .ToolTipTitle = ""
        End With
    End Sub

End Class
