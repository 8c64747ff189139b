Imports SmartTools.AutoUpdate.Controller
Imports SmartTools.Logging

''' <summary>The update check against a folder given as a file URL.</summary>
Public Class UpdateTests
    Private ReadOnly strSource As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N"))).FullName
    Private ReadOnly strUpdates As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N"))

    ''' <summary>Runs the automatic check once, as the add-in starts it, and returns its log.</summary>
    Private Function Check(dtMaintEnd As Date) As String
        ' The installed version is 2.3.1. The source announces 2.4.0, dated 2026-12-01, so a
        ' maintenance end on or after that date lets the download go ahead, and an earlier end
        ' stops it.
        Dim objClient As New ServerClient(ServerClient.OfficeApplicationNames.ohaWd, "SmartTools AutoBackup", "QuaveNia.dll", "wd-autobackup", New Version(2, 3, 1),
                                          "HKEY_CURRENT_USER\Software\VB and VBA Program Settings\SmartTools\WdAutoBackup", dtMaintEnd, strUpdates, False, Logger.LoggingLevel.Info)
        Dim strLog = Path.Combine(strUpdates, "AutoUpdate.log")
        objClient.StartAutomatic()
        ' The timeout result is ignored; the wait ends on any of the three outcomes the tests look
        ' for.
        AddinTest.WaitFor(Function() File.Exists(strLog) AndAlso Text.RegularExpressions.Regex.IsMatch(File.ReadAllText(strLog), "ready|ended|No update source"))
        objClient.StopAutomatic()
        Return File.ReadAllText(strLog)
    End Function

    <Theory>
    <InlineData("2026-12-31", True)>
    <InlineData("2026-11-30", False)>
    Public Sub ANewerVersionIsDownloadedOnlyWithinTheMaintenance(strMaintEnd As String, bDownloaded As Boolean)
        ' The announcement file is named after the product key wd-autobackup passed to
        ' ServerClient.
        File.WriteAllText(Path.Combine(strSource, "wd-autobackup.txt"), "Version=2.4.0" & vbLf & "Date=2026-12-01" & vbLf & "File=wd-autobackup-2.4.0.zip")
        File.WriteAllText(Path.Combine(strSource, "wd-autobackup-2.4.0.zip"), "zip")
        ' The source is given as a file URL, which Uri.AbsoluteUri builds from the local folder.
        SaveSetting("SmartTools", "WdAutoBackup", "UpdateServer", New Uri(strSource).AbsoluteUri)
        Dim strLog = Check(Date.Parse(strMaintEnd, Globalization.CultureInfo.InvariantCulture))
        Assert.Contains(If(bDownloaded, "Update ready", "Maintenance ended"), strLog)
        ' The zip is copied into the updates folder only when the download happens.
        Assert.Equal(bDownloaded, File.Exists(Path.Combine(strUpdates, "wd-autobackup-2.4.0.zip")))
    End Sub

    <Fact>
    Public Sub WithoutASourceNothingIsChecked()
        SaveSetting("SmartTools", "WdAutoBackup", "UpdateServer", "")
        Assert.Contains("No update source set", Check(Date.MaxValue))
        ' With no source set, the check stops before it logs any Checking line.
        Assert.DoesNotContain("Checking", File.ReadAllText(Path.Combine(strUpdates, "AutoUpdate.log")))
    End Sub

End Class
