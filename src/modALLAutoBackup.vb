' Shared state and path helpers for the backup add-in. Public fields hold the backup options, the
' ribbon handle, the updater and the logger that other code reads. The functions map a OneDrive
' URL to a local folder, resolve a shell shortcut to its target, and pick the next free numbered
' backup name. URLToLocalOneDrivePath builds on GetLocalOneDriveFolder, and the first three
' functions report failures through gobjLogger.
Imports SmartTools.AutoUpdate.Controller
Imports SmartTools.Logging
Imports System.IO

Public Module modALLAutoBackup

        Public gstrBackupFolder As String
        Public DoSound As Boolean
        Public DoConfirm As Boolean
        Public DoDate As Boolean
        Public DateInFront As Boolean
        Public DoRunNum As Boolean
        Public ExclNormalDot As Boolean
        Public DelPrevBackups As Boolean
        Public IsActive As Boolean

        'Global Ribbon Object
        Public MyRibbon As AddinExpress.MSO.IRibbonUI
        Public RibbonUpdate As Boolean = False

        Public gobjAutoUpdate As ServerClient = Nothing
        ''' <summary>
        ''' Writes to ErrorLOG.txt under AppDataPath(); the level is Debug only when the registry
        ''' setting DoProto under SmartTools/WdAutoBackup equals 1, otherwise Info.
        ''' </summary>
        Public gobjLogger As New Logger(Path.Combine(AppDataPath(), "ErrorLOG.txt"), IIf(GetSetting("SmartTools", "WdAutoBackup", "DoProto", "0") = 1, Logger.LoggingLevel.Debug, Logger.LoggingLevel.Info))
        ''' <summary>
        ''' Parsed once at module initialization from the assembly's informational version using the
        ''' invariant culture, so that attribute must hold a parseable date or the module fails to
        ''' initialize.
        ''' </summary>
        Public BuildDate As DateTime = DateTime.Parse(CType(Attribute.GetCustomAttribute(System.Reflection.Assembly.GetExecutingAssembly(), GetType(System.Reflection.AssemblyInformationalVersionAttribute)), System.Reflection.AssemblyInformationalVersionAttribute).InformationalVersion, Globalization.CultureInfo.InvariantCulture)

    Public Function GetLocalOneDriveFolder() As String
        Dim localOneDrivePath = ""

        Try
            ' Tries the OneDrive key first, then the SkyDrive key, and finally falls back to
            ' USERPROFILE\OneDrive.
            localOneDrivePath = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\OneDrive", "UserFolder", "")
            If localOneDrivePath = "" Then
                localOneDrivePath = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\SkyDrive", "UserFolder", "")
            End If
            If localOneDrivePath = "" Then
                localOneDrivePath = Environ("USERPROFILE") & "\OneDrive"
            End If
            ' A trailing separator is added only when the folder exists, so a missing folder comes
            ' back without one; only an empty string signals failure to callers.
            If Directory.Exists(localOneDrivePath) Then
                localOneDrivePath = AddSlash(localOneDrivePath)
            End If

            GetLocalOneDriveFolder = localOneDrivePath
        Catch objException As Exception
            gobjLogger.Error("! GetLocalOneDriveFolder: ", objException)
            GetLocalOneDriveFolder = ""
        End Try
    End Function

    Public Function URLToLocalOneDrivePath(ByVal strSource As String) As String
        Dim strLocalFolder As String = GetLocalOneDriveFolder()
        If strLocalFolder = "" Then
            URLToLocalOneDrivePath = ""
            Exit Function
        End If


        Try
            Dim StrArray

            ' The first four parts (the scheme, the empty part after the double slash, the host
            ' and the next segment) are skipped, e.g. parts "https:", "", host, X, "Docs", "Work"
            ' give the local folder plus "Docs\Work\".
            StrArray = Split(strSource, "/")
            Dim i As Integer
            For i = 4 To UBound(StrArray)
                strLocalFolder = strLocalFolder & StrArray(i) & "\"
            Next i
            URLToLocalOneDrivePath = AddSlash(strLocalFolder)
        Catch objException As Exception
            gobjLogger.Error("! URLToLocalOneDrivePath: ", objException)
        End Try

    End Function

    Function ResolveLink(ByVal strFName As String) As String
        Dim objShell As Shell32.Shell
        Dim objFolder As Shell32.Folder
        Dim objLink As Shell32.ShellLinkObject

        Try
            gobjLogger.Info("About to resolve link: " & strFName)
            objShell = New Shell32.Shell
            objFolder = objShell.NameSpace(SubSlash(PathOnly(strFName)))
            ' Finds the shortcut as an item in its folder's shell namespace and reads the link
            ' target from it.
            objLink = objFolder.Items.Item(FilenameOnly(strFName)).GetLink
            gobjLogger.Info("Links to: " & objLink.Path)
            ' A missing target is only logged; the path is still returned.
            If Not File.Exists(objLink.Path) Then
                gobjLogger.Info("Not found: " & objLink.Path)
            End If
            ResolveLink = objLink.Path
        Catch ex As Exception
            gobjLogger.Error("! Error resolving link: ", ex)
            ResolveLink = ""
        Finally
            objLink = Nothing
            objFolder = Nothing
            objShell = Nothing
        End Try
    End Function

    Function GetNextNumberName(ByVal strFName As String, ByVal strPath As String) As String
        ' Errors in the steps below are skipped rather than raised, so execution continues to the
        ' next statement.
        On Error Resume Next

        GetNextNumberName = ""

        Dim tempName, tempExt, tempFile, strOld, tempNum2 As String
        Dim tempNum As Long

        tempNum = 0

        tempName = NameOnly(strFName)
        tempExt = LCase(ExtOnly(strFName))

        ' Matches every file in the folder whose name starts with the base name, whatever its
        ' extension, so numbers used by files with other extensions count too.
        tempFile = Dir(AddSlash(strPath) & tempName & "*.*", vbNormal)
        If tempFile = "" Then
            tempNum = 1
            GetNextNumberName = tempName & " -" & Format(tempNum, "00000") & "." & tempExt
            Exit Function
        End If

        Do While tempFile <> ""
            strOld = NameOnly(tempFile)
            ' A numbered name ends in " -" plus five characters, e.g. "Report -00003" yields
            ' "00003" and raises tempNum to 3 if that is the highest so far.
            tempNum2 = Right(strOld, 7)

            If Left(tempNum2, 2) = " -" Then
                tempNum2 = Mid(tempNum2, 3)
                If Len(tempNum2) = 5 Then
                    If Val(tempNum2) > tempNum Then
                        tempNum = Val(tempNum2)
                    End If
                End If
            End If

            DoEvents()
            tempFile = Dir()
        Loop

        ' At 99999 no five-digit number is left, so the user is warned in German or English and an
        ' empty name is returned.
        If tempNum >= 99999 Then
            Beep()
            MsgBox(IIf(CurrLang = eLanguage.German, "Automatische Nummerierung konnte keine freie Nummer finden...", "Automatic numbering wasn't able to find an unused number..."), vbExclamation, txtTitel)
            Exit Function
        End If

        'Datei ohne Nummer vorhanden?
        If tempNum = 0 Then
            ' Files matched but none carried a number, so the unnumbered original is renamed to
            ' -00001 and the new backup becomes -00002.
            tempNum = 1

            strOld = AddSlash(strPath) & tempName & " -" & Format(tempNum, "00000") & "." & tempExt
            Dim ofInfo As FileInfo
            ofInfo = New FileInfo(AddSlash(strPath) & strFName)
            ofInfo.MoveTo(strOld)
        End If

        ' E.g. a highest existing -00003 gives "Report -00004.docx"; the extension is always
        ' lower-cased.
        tempNum = tempNum + 1
        strOld = tempName & " -" & Format(tempNum, "00000") & "." & tempExt

        GetNextNumberName = strOld
    End Function

End Module
