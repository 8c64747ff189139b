Imports System.Threading
Imports Microsoft.Office.Interop

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Connects a fresh Word stand-in and the add-in for each test as the host example does, on a thread that
''' pumps Windows messages, after resetting the add-in's settings and backup folder.
''' </summary>
Public MustInherit Class AddinTest
    Implements IDisposable

    Protected ReadOnly objWord As Word.Application
    Protected ReadOnly objAddin As New AddinModule
    Protected ReadOnly strDocs As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N"))
    Protected Shared ReadOnly strExplorerLog As String = Path.Combine(Path.GetTempPath, "explorer.log")

    Protected Sub New(Optional intVersion As Integer = 16)
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
        Environment.SetEnvironmentVariable("EXPLORER_LOG", strExplorerLog)
        File.Delete(strExplorerLog)
        Try
            DeleteSetting("SmartTools", "WdAutoBackup")
        Catch
        End Try
        Dim strBackups = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "SmartTools")
        If Directory.Exists(strBackups) Then Directory.Delete(strBackups, True)
        Directory.CreateDirectory(strDocs)
        objWord = New Word.Application(intVersion & ".0")
        Connect(intVersion)
    End Sub

    ''' <summary>Connects the add-in (again), so that it reads the settings as at Word's start.</summary>
    Protected Sub Connect(Optional intVersion As Integer = 16)
        If gobjLICChecker IsNot Nothing Then objAddin.Disconnect()
        gobjAutoUpdate = Nothing
        objAddin.ConnectTo(objWord, intVersion)
        Assert.True(WaitFor(Function() gobjAutoUpdate IsNot Nothing AndAlso gobjLICChecker IsNot Nothing))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        objAddin.Disconnect()
    End Sub

    ''' <summary>Pumps messages until bDone holds; False after 10 seconds.</summary>
    Friend Shared Function WaitFor(bDone As Func(Of Boolean)) As Boolean
        Dim dtEnd = Now.AddSeconds(10)
        Do Until bDone()
            If Now > dtEnd Then Return False
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Return True
    End Function

    ''' <summary>Answers the next form of that class (other than frmNot) once it shows, as a user would.</summary>
    Protected Shared Sub WhenOpen(strForm As String, objAnswer As Action(Of Form), Optional frmNot As Form = Nothing)
        Dim tmr As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler tmr.Tick, Sub()
                                 Dim frm = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType.Name = strForm AndAlso f.Visible AndAlso f IsNot frmNot)
                                 If frm Is Nothing Then Return
                                 tmr.Dispose()
                                 objAnswer(frm)
                             End Sub
        tmr.Start()
    End Sub

    Protected Shared Function Find(Of T As Control)(objParent As Control, Optional strText As String = Nothing) As T
        For Each objCtrl As Control In objParent.Controls
            If TypeOf objCtrl Is T AndAlso (strText Is Nothing OrElse objCtrl.Name = strText OrElse Replace(objCtrl.Text, "&", "") = strText) Then Return objCtrl
            Dim objFound = Find(Of T)(objCtrl, strText)
            If objFound IsNot Nothing Then Return objFound
        Next
        Return Nothing
    End Function

    Protected Shared Sub Press(objParent As Control, strText As String)
        Dim objButton As Object = Find(Of ButtonBase)(objParent, strText)
        objButton.PerformClick()
    End Sub

    ''' <summary>A text document with a Windows name (\\tmp\...), which MONO_IOMAP maps to the real file.</summary>
    Protected Function NewFile(strName As String) As String
        File.WriteAllText(Path.Combine(strDocs, strName), "text")
        Return "\" & Replace(Path.Combine(strDocs, strName), "/", "\")
    End Function

    Protected Shared Function Backups() As String()
        If Not Directory.Exists(gstrBackupFolder) Then Return {}
        Return Directory.GetFiles(gstrBackupFolder).Select(Function(f) Mid(f, InStrRev(Replace(f, "\", "/"), "/") + 1)).OrderBy(Function(f) f).ToArray
    End Function

    Protected Shared Function LogText() As String
        Return File.ReadAllText(Path.Combine(AppDataPath(), "ErrorLOG.txt"))
    End Function

    Protected Function RibbonControl(strId As String) As AddinExpress.MSO.ADXRibbonControl
        Return objAddin.GetContainer().Components.OfType(Of AddinExpress.MSO.ADXRibbonControl).First(Function(c) c.Id = strId)
    End Function

End Class
