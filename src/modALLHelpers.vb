Imports System.IO
Imports System.Text

''' <summary>
''' Shared helpers of the SmartTools add-ins: globals, paths, host, dialogs, links and ribbon texts.
''' </summary>
Public Module modALLHelpers

    Public Enum eLanguage
        German = 0
        English = 1
    End Enum

    ' Werte wie bei MsgBoxStyle / values as in MsgBoxStyle
    Public Enum eIcons
        vbStop = 16
        vbQuestion = 32
        vbExclamation = 48
        vbInformation = 64
    End Enum

    Public CurrLang As Integer = eLanguage.German
    Public LangCode As String = "de-DE"
    Public gstrProgID As String
    Public gstrOffBitness As String
    Public gobjApplication As Object
    Public gobjAssy As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()

    ' Nur deklariert (clsExecProg) / declared only, for clsExecProg
    Public Structure SHELLEXECUTEINFO
        Dim cbSize As Integer
        Dim fMask As Integer
        Dim hwnd As IntPtr
        Dim lpVerb As String
        Dim lpFile As String
        Dim lpParameters As String
        Dim lpDirectory As String
        Dim nShow As Integer
        Dim hInstApp As IntPtr
        Dim lpIDList As IntPtr
        Dim lpClass As String
        Dim hkeyClass As IntPtr
        Dim dwHotKey As Integer
        Dim hIcon As IntPtr
        Dim hProcess As IntPtr
    End Structure

    '--- Pfade und Dateien / paths and files ---

    ' "\" and "/" both count as separators
    Private Function LastSlash(strPath As String) As Integer
        Return Math.Max(InStrRev(strPath, "\"), InStrRev(strPath, "/"))
    End Function

    ''' <summary>Ends a folder with one separator; "" stays "".</summary>
    Public Function AddSlash(strPath As String) As String
        If strPath = "" OrElse strPath.EndsWith("\") OrElse strPath.EndsWith("/") Then Return strPath
        Return strPath & "\"
    End Function

    ''' <summary>Removes one trailing separator.</summary>
    Public Function SubSlash(strPath As String) As String
        If strPath.EndsWith("\") OrElse strPath.EndsWith("/") Then Return Left(strPath, Len(strPath) - 1)
        Return strPath
    End Function

    ''' <summary>Folder part including its trailing separator, "" for a bare name.</summary>
    Public Function PathOnly(strFName As String) As String
        Return Left(strFName, LastSlash(strFName))
    End Function

    Public Function FilenameOnly(strFName As String) As String
        Return Mid(strFName, LastSlash(strFName) + 1)
    End Function

    ''' <summary>File name without folder and extension.</summary>
    Public Function NameOnly(strFName As String) As String
        Dim strName As String = FilenameOnly(strFName)
        Dim lngPos As Integer = InStrRev(strName, ".")
        Return If(lngPos > 0, Left(strName, lngPos - 1), strName)
    End Function

    ''' <summary>Extension without the dot, "" when there is none.</summary>
    Public Function ExtOnly(strFName As String) As String
        Dim strName As String = FilenameOnly(strFName)
        Dim lngPos As Integer = InStrRev(strName, ".")
        Return If(lngPos > 0, Mid(strName, lngPos + 1), "")
    End Function

    Public Sub CreatePathDirs(strPath As String)
        Directory.CreateDirectory(strPath)
    End Sub

    ''' <summary>Reads a text file; on failure returns "" and puts the reason into strError.</summary>
    Public Function LoadTextFile(strFile As String, ByRef strError As String, objEncoding As Encoding) As String
        Try
            Return File.ReadAllText(strFile, objEncoding)
        Catch ex As Exception
            strError = ex.Message
            Return ""
        End Try
    End Function

    ''' <summary>The add-in's own folder under the user's application data, created when missing.</summary>
    Public Function AppDataPath() As String
        Dim strPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "SmartTools", "WdAutoBackup")
        Directory.CreateDirectory(strPath)
        Return strPath
    End Function

    '--- Host und Benutzer / host and user ---

    Public Function GetApplicationName() As String
        Return gstrAppName
    End Function

    ''' <summary>Word's major version, e.g. 16 for "16.0".</summary>
    Public Function GetApplicationVersion() As Integer
        Return CInt(Val(gobjWord.Version))
    End Function

    ''' <summary>Sets the texts of the current language and the help document.</summary>
    Public Sub GetTitleText()
        Dim bGerman As Boolean = (CurrLang = eLanguage.German)
        txtTitel = IIf(bGerman, txtTitel_0, txtTitel_1)
        txtProgName = IIf(bGerman, txtProgName_0, txtProgName_1)
        txtCmdBar = IIf(bGerman, txtCmdBar_0, txtCmdBar_1)
        DOCFile = Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "Help", IIf(bGerman, "AutoBackup_de.html", "AutoBackup_en.html"))
    End Sub

    Public Function NetworkUserName() As String
        Return Environment.UserName
    End Function

    Public Function NetworkComputerName() As String
        Return Environment.MachineName
    End Function

    Public Sub DoEvents()
        Application.DoEvents()
    End Sub

    '--- Dialoge / dialogs ---

    ''' <summary>
    ''' Message box with the given button captions (OK when Nothing). Returns the 1-based number of
    ''' the pressed button (intCancelButton when closed otherwise), plus 256 when "don't ask again"
    ''' was ticked. intLeft/intTop -1 centres it, intTimeOut (seconds) closes it unanswered;
    ''' bReserved is not used.
    ''' </summary>
    Public Function MsgBoxEx(strPrompt As String, aButtons As Object, Icon As eIcons, intDefaultButton As Integer, intCancelButton As Integer, bCheckBox As Boolean, strTitle As String, strCheckBoxText As String, strDetails As String, intLeft As Integer, intTop As Integer, intTimeOut As Integer, objOwner As Object, bTopMost As Boolean, bRightToLeft As Boolean, bReserved As Boolean) As Integer
        Dim objFrm As New frmMsgBoxEx
        Dim objBtn As Button
        Dim intX, intY, intW As Integer
        If aButtons Is Nothing Then aButtons = New Object() {"OK"}
        If strDetails <> "" Then strPrompt &= vbNewLine & vbNewLine & strDetails
        With objFrm
            .Text = IIf(strTitle = "", txtTitel, strTitle)
            .TopMost = bTopMost
            If bRightToLeft Then .RightToLeft = RightToLeft.Yes
            .picIcon.Image = Choose(Icon \ 16, SystemIcons.Error, SystemIcons.Question, SystemIcons.Exclamation, SystemIcons.Information).ToBitmap()
            .lblText.Text = strPrompt
            .lblText.Size = TextRenderer.MeasureText(strPrompt, .lblText.Font, New Size(460, 0), TextFormatFlags.WordBreak)
            intY = Math.Max(.lblText.Bottom, .picIcon.Bottom) + 12
            .chkDontAsk.Visible = bCheckBox
            If bCheckBox Then
                .chkDontAsk.Text = IIf(strCheckBoxText = "", IIf(CurrLang = eLanguage.German, "Nicht mehr fragen", "Don't ask again"), strCheckBoxText)
                .chkDontAsk.Location = New Point(.lblText.Left, intY)
                intY = .chkDontAsk.Bottom + 8
            End If
            intX = 12
            For i As Integer = 0 To UBound(aButtons)
                objBtn = New Button With {.Text = aButtons(i), .Tag = i + 1, .Location = New Point(intX, intY)}
                objBtn.Size = New Size(Math.Max(80, TextRenderer.MeasureText(objBtn.Text, objBtn.Font).Width + 20), 26)
                AddHandler objBtn.Click, AddressOf objFrm.Button_Click
                .Controls.Add(objBtn)
                If i + 1 = intDefaultButton Then .AcceptButton = objBtn : .ActiveControl = objBtn
                If i + 1 = intCancelButton Then .CancelButton = objBtn
                intX = objBtn.Right + 8
            Next
            intW = Math.Max(intX + 4, .lblText.Right + 12)
            ' Schaltflächen rechtsbündig / buttons right-aligned
            For Each objCtl As Control In .Controls
                If TypeOf objCtl Is Button Then objCtl.Left += intW - intX - 4
            Next
            .ClientSize = New Size(intW, intY + 38)
            ' Closed without a button: cancel button's number, or 1 for a lone OK
            .intResult = IIf(intCancelButton = 0 And UBound(aButtons) = 0, 1, intCancelButton)
            If intLeft = -1 And intTop = -1 Then
                .StartPosition = IIf(TypeOf objOwner Is IWin32Window, FormStartPosition.CenterParent, FormStartPosition.CenterScreen)
            Else
                .StartPosition = FormStartPosition.Manual
                .Location = New Point(intLeft, intTop)
            End If
            If intTimeOut > 0 Then
                .tmrTimeOut.Interval = intTimeOut * 1000
                .tmrTimeOut.Start()
            End If
            If TypeOf objOwner Is IWin32Window Then .ShowDialog(objOwner) Else .ShowDialog()
            MsgBoxEx = .intResult + IIf(bCheckBox And .chkDontAsk.Checked, 256, 0)
        End With
        objFrm.Dispose()
    End Function

    ''' <summary>Folder dialog; "" when cancelled.</summary>
    Public Function OpenFolder(strPrompt As String, strPath As String, bNewFolderButton As Boolean) As String
        Using dlgFolder As New FolderBrowserDialog
            dlgFolder.Description = strPrompt
            dlgFolder.SelectedPath = strPath
            dlgFolder.ShowNewFolderButton = bNewFolderButton
            If dlgFolder.ShowDialog() = DialogResult.OK Then Return dlgFolder.SelectedPath
        End Using
        Return ""
    End Function

    ''' <summary>
    ''' The path shortened with "..." in the middle (at the end when bEllipsisAtEnd) so that it fits
    ''' into intWidth (0: the control's width) in objFont (Nothing: the control's font).
    ''' </summary>
    Public Function AdjustedPath(strPath As String, objCtrl As Control, bEllipsisAtEnd As Boolean, intWidth As Integer, objFont As Font) As String
        Dim strTest As String = strPath
        Dim intKeep As Integer = Len(strPath)
        If intWidth = 0 Then intWidth = objCtrl.ClientSize.Width - objCtrl.Padding.Horizontal
        If objFont Is Nothing Then objFont = objCtrl.Font
        Do While intKeep > 0 And TextRenderer.MeasureText(strTest, objFont).Width > intWidth
            intKeep -= 1
            strTest = IIf(bEllipsisAtEnd, Left(strPath, intKeep) & "...", Left(strPath, intKeep \ 2) & "..." & Right(strPath, intKeep - intKeep \ 2))
        Loop
        Return strTest
    End Function

    ''' <summary>Caption from txtTitel and version, optional centring on the screen, icon, top-most.</summary>
    Public Sub SetFormOptics(objForm As Form, bCenter As Boolean, objIcon As Icon, bTopMost As Boolean)
        objForm.Text = txtTitel & " " & txtVers
        If objIcon IsNot Nothing Then objForm.Icon = objIcon
        objForm.TopMost = bTopMost
        If bCenter Then
            Dim rctWork As Rectangle = Screen.FromPoint(Cursor.Position).WorkingArea
            objForm.StartPosition = FormStartPosition.Manual
            objForm.Location = New Point(rctWork.Left + (rctWork.Width - objForm.Width) \ 2, rctWork.Top + (rctWork.Height - objForm.Height) \ 2)
        End If
    End Sub

    ''' <summary>Scales objImage to fit into intWidth x intHeight, keeping its proportions.</summary>
    Public Sub ScaleImage(ByRef objImage As Image, intWidth As Integer, intHeight As Integer)
        If objImage Is Nothing Then Exit Sub
        Dim dblFactor As Double = Math.Min(intWidth / objImage.Width, intHeight / objImage.Height)
        objImage = New Bitmap(objImage, Math.Max(1, CInt(objImage.Width * dblFactor)), Math.Max(1, CInt(objImage.Height * dblFactor)))
    End Sub

    '--- Links und Dokumente / links and documents ---

    ''' <summary>Opens a URL or file with explorer.exe (Mono cannot shell-execute a URL).</summary>
    Public Sub runURL(strURL As String, WinStyle As ProcessWindowStyle, bWait As Boolean)
        Dim objExec As New clsExecProg
        With objExec
            .ProgName = "explorer.exe"
            .ProgParas = """" & strURL & """"
            .WinMode = WinStyle
            .ExecProg(bWait)
        End With
    End Sub

    Public Sub ShowHelp()
        GetTitleText()
        runURL(DOCFile, ProcessWindowStyle.Normal, False)
    End Sub

    ''' <summary>Info box: title, version, build date, Word version and bitness, licence, two extra lines.</summary>
    Public Sub ShowInfo(strExtra1 As String, strExtra2 As String)
        On Error Resume Next
        Dim bGerman As Boolean = (CurrLang = eLanguage.German)
        Dim strMsg As String = txtTitel & " " & txtVers & vbNewLine
        strMsg &= IIf(bGerman, "Erstellt am: ", "Build date: ") & BuildDate.ToString("yyyy-MM-dd") & vbNewLine
        strMsg &= GetApplicationName() & " " & gobjWord.Version & gstrOffBitness & vbNewLine
        strMsg &= IIf(bGerman, "Lizenz: ", "Licence: ") & LICEditionText() & vbNewLine
        If strExtra1 <> "" Then strMsg &= vbNewLine & strExtra1
        If strExtra2 <> "" Then strMsg &= vbNewLine & strExtra2
        MsgBoxEx(strMsg, Nothing, eIcons.vbInformation, 1, 1, False, txtTitel, "", "", -1, -1, 0, Nothing, False, False, False)
    End Sub

    '--- Ribbon ---

    ''' <summary>Applies the resources to every control of the group (recursively) by its Id.</summary>
    Public Sub SwitchRibbonLanguage(objGroup As Object, resources As System.ComponentModel.ComponentResourceManager)
        For Each objCtrl As Object In objGroup.Controls
            resources.ApplyResources(objCtrl, objCtrl.Id)
            ' Split buttons and menus hold further controls
            If objCtrl.GetType().GetProperty("Controls") IsNot Nothing Then SwitchRibbonLanguage(objCtrl, resources)
        Next
    End Sub

End Module
