Imports System.IO
Imports QuaveNia
Imports SmartTools.Logging

Namespace Global.SmartTools.AutoUpdate.Controller

    ''' <summary>
    ''' Update check in the background. The source is the setting UpdateServer under the given
    ''' registry key (http(s) or file URL). There, "&lt;product code&gt;.txt" holds three lines:
    '''   Version=2.4.0
    '''   Date=2026-12-01              (release date, yyyy-MM-dd)
    '''   File=wd-autobackup-2.4.0.zip (lies next to the txt)
    ''' A newer version released on or before the maintenance end is downloaded to the update folder.
    ''' </summary>
    Public Class ServerClient

        Public Enum OfficeApplicationNames
            ohaWd
        End Enum

        ''' <summary>
        ''' The constructor fills these fields once. CheckForUpdate and ShowMsg then only read them,
        ''' on the timer's thread-pool thread.
        ''' </summary>
        Private m_strTitle, m_strProdCode, m_strRegKey, m_strFolder As String
        Private m_objVersion As Version
        Private m_dtMaintEnd As Date
        Private m_bShowMsg As Boolean
        Private m_objLog As Logger
        Private m_tmrCheck As Threading.Timer

        Public Sub New(Host As OfficeApplicationNames, strTitle As String, strAddinFile As String, strProdCode As String, objVersion As Version, strRegKey As String, dtMaintEnd As Date, strUpdateFolder As String, bShowMsg As Boolean, Level As Logger.LoggingLevel)
            m_strTitle = strTitle
            m_strProdCode = strProdCode
            m_objVersion = objVersion
            m_strRegKey = strRegKey
            m_dtMaintEnd = dtMaintEnd
            m_strFolder = strUpdateFolder
            m_bShowMsg = bShowMsg
            ' CreateDirectory does nothing when the folder already exists. It gives AutoUpdate.log
            ' and the downloaded file a folder to go into.
            Directory.CreateDirectory(strUpdateFolder)
            m_objLog = New Logger(Path.Combine(strUpdateFolder, "AutoUpdate.log"), Level)
        End Sub

        ' Prüft jetzt und dann täglich / checks now, then once a day
        Public Sub StartAutomatic()
            ' A due time of zero runs the first check at once on a thread-pool thread, then every
            ' 24 hours. The timer is kept in a field so it stays referenced until StopAutomatic.
            m_tmrCheck = New Threading.Timer(AddressOf CheckForUpdate, Nothing, TimeSpan.Zero, TimeSpan.FromDays(1))
        End Sub

        Public Sub StopAutomatic()
            ' Disposing stops further ticks, though a check already running still finishes. The
            ' null check makes a call before StartAutomatic harmless.
            m_tmrCheck?.Dispose()
            m_tmrCheck = Nothing
        End Sub

        Private Sub CheckForUpdate(objState As Object)
            Dim bDE As Boolean = (CurrLang = eLanguage.German)
            Try
                ' GetValue returns Nothing when the key is missing and the passed "" when the
                ' value is missing, so IsNullOrEmpty ends the check in both cases.
                Dim strSource As String = Microsoft.Win32.Registry.GetValue(m_strRegKey, "UpdateServer", "")
                If String.IsNullOrEmpty(strSource) Then
                    m_objLog.Info("No update source set")
                    Exit Sub
                End If
                If Not strSource.EndsWith("/") Then strSource &= "/"
                m_objLog.Info("Checking for update: " & strSource & m_strProdCode & ".txt")

                Using objWeb As New Net.WebClient
                    Dim dicInfo As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    For Each strLine As String In objWeb.DownloadString(strSource & m_strProdCode & ".txt").Split(vbLf)
                        ' The key is the text before the first "=" and the value is everything
                        ' after it, both trimmed and with a trailing CR cut off, so CRLF files
                        ' work: "File=a=b.zip" gives File = "a=b.zip". Keys ignore case, and a
                        ' repeated key keeps its last value.
                        If InStr(strLine, "=") > 0 Then dicInfo(Trim(Split(strLine, "=")(0))) = Trim(Mid(strLine, InStr(strLine, "=") + 1)).TrimEnd(vbCr)
                    Next
                    ' A missing Version or Date key, or a value that cannot be parsed, throws and
                    ' ends in the Catch below.
                    Dim objNew As New Version(dicInfo("Version"))
                    Dim dtRelease As Date = Date.ParseExact(dicInfo("Date"), "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)

                    ' Example: installed 2.3.1 and server 2.4.0 counts as newer, so the date check
                    ' follows. A server version of 2.3.1 or lower only writes a log line.
                    If objNew <= m_objVersion Then
                        m_objLog.Info("No update: " & m_objVersion.ToString & " is current (server: " & objNew.ToString & ")")
                    ElseIf dtRelease > m_dtMaintEnd Then
                        m_objLog.Info("Maintenance ended " & m_dtMaintEnd.ToString("yyyy-MM-dd") & ": version " & objNew.ToString & " of " & dicInfo("Date") & " not downloaded")
                        ShowMsg(IIf(bDE, "Version " & objNew.ToString & " ist verfügbar, aber Ihre Wartung endete am " & m_dtMaintEnd.ToShortDateString & ".",
                                         "Version " & objNew.ToString & " is available, but your maintenance ended on " & m_dtMaintEnd.ToShortDateString & "."))
                    Else
                        Dim strFile As String = Path.Combine(m_strFolder, dicInfo("File"))
                        ' The same WebClient fetches the zip from next to the txt. An existing
                        ' file of that name in the update folder is overwritten.
                        objWeb.DownloadFile(strSource & dicInfo("File"), strFile)
                        m_objLog.Info("Update ready: " & objNew.ToString & " in " & strFile)
                        ShowMsg(IIf(bDE, "Version " & objNew.ToString & " wurde heruntergeladen:", "Version " & objNew.ToString & " has been downloaded:") & vbNewLine & strFile)
                    End If
                End Using
            Catch ex As Exception
                ' Network, registry, missing-key and format errors are only logged, and the next
                ' daily tick tries again.
                m_objLog.Error("Update check failed: ", ex)
            End Try
        End Sub

        Private Sub ShowMsg(strMsg As String)
            ' With bShowMsg False the outcome appears only in the log.
            If m_bShowMsg Then MsgBoxEx(strMsg, Nothing, eIcons.vbInformation, 0, 0, False, m_strTitle, "", "", -1, -1, 0, Nothing, False, False, False)
        End Sub

    End Class

End Namespace
