' Host example: plays Word's part for the QuaveNia add-in, with the Word and Add-in Express stand-ins.
' It connects the add-in as Word would (argument: Word's major version, 16 by default), runs a Windows Forms
' message loop and takes typed commands from standard input: open PATH, new, type TEXT, save, saveas PATH,
' close, print, activate, ribbon, click ID, quit. While a dialog is open, "type TEXT" fills its text box and
' "click TEXT" presses its button (by caption or name) or picks a list entry.
Imports AddinExpress.MSO
Imports Microsoft.Office.Interop

Module Host

    Private objWord As Word.Application
    Private objAddin As QuaveNia.AddinModule
    Private ReadOnly objUI As New Control

    Sub Main(args() As String)
        Dim intVersion = If(args.Length > 0, CInt(args(0)), 16)
        Dim hUI = objUI.Handle
        objWord = New Word.Application(intVersion & ".0")
        objAddin = New QuaveNia.AddinModule
        objAddin.ConnectTo(objWord, intVersion)
        Console.WriteLine("Word " & intVersion & " runs with the add-in " & objAddin.GetProgID())
        Dim thrInput As New Threading.Thread(Sub()
                                                 Dim strLine As String
                                                 ' Each command runs in Word's context, not this thread's (culture).
                                                 Threading.ExecutionContext.SuppressFlow()
                                                 Do
                                                     strLine = Console.ReadLine()
                                                     objUI.BeginInvoke(New Action(Of String)(AddressOf RunCommand), If(strLine, "quit"))
                                                 Loop Until strLine Is Nothing OrElse strLine = "quit"
                                             End Sub) With {.IsBackground = True}
        thrInput.Start()
        Application.Run()
    End Sub

    Private Sub RunCommand(strLine As String)
        Dim strCmd = Split(strLine & " ", " ")(0), strArg = Trim(Mid(strLine, Len(strCmd) + 2))
        Dim frmDialog = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal)
        Try
            Select Case strCmd
                Case "open" : objWord.Documents.Open(strArg)
                Case "new" : objWord.Documents.Add()
                Case "type"
                    If frmDialog IsNot Nothing Then
                        AllControls(frmDialog).OfType(Of TextBox).First.Text = strArg
                    Else
                        objWord.ActiveDocument.Content.InsertAfter(strArg)
                    End If
                Case "save" : objWord.ActiveDocument.Save()
                Case "saveas"
                    ' The user's Save As: the name is typed into the dialog, then Save is pressed.
                    objUI.BeginInvoke(New Action(Of String)(AddressOf RunCommand), "type " & strArg)
                    objUI.BeginInvoke(New Action(Of String)(AddressOf RunCommand), "click Save")
                    objWord.Dialogs(Word.WdWordDialog.wdDialogFileSaveAs).Show()
                Case "close" : objWord.ActiveDocument.Close()
                Case "print" : objWord.ActiveDocument.PrintOut()
                Case "activate" : objWord.ActiveDocument.Activate()
                Case "ribbon"
                    Console.WriteLine(objAddin.RibbonXml)
                    For Each objCtrl In objAddin.GetContainer().Components.OfType(Of ADXRibbonControl)()
                        Console.WriteLine(objCtrl.Id & " | " & Replace(objCtrl.Caption, vbNewLine, " / ") & " | " & objCtrl.Size.ToString & " | glyph " & If(objCtrl.Glyph Is Nothing, "none", "set"))
                    Next
                    For Each objBar In objAddin.GetContainer().Components.OfType(Of ADXCommandBarControl)()
                        Console.WriteLine("command bar " & objBar.GetType.Name & " " & objBar.ControlTag & " | visible " & objBar.Visible)
                    Next
                Case "click"
                    If frmDialog IsNot Nothing Then
                        ClickIn(frmDialog, strArg)
                    ElseIf Not objAddin.ClickControl(strArg) Then
                        Console.WriteLine("No control " & strArg)
                    End If
                Case "quit"
                    objWord.Quit()
                    objAddin.Disconnect()
                    Console.WriteLine("Word has quit.")
                    Application.Exit()
                    Return
                Case "" : Return
                Case Else : Console.WriteLine("Unknown command: " & strCmd)
            End Select
            Console.WriteLine("ok: " & strLine & DocumentState())
        Catch ex As Exception
            Console.WriteLine("failed: " & strLine & ": " & ex.Message)
        End Try
    End Sub

    ''' <summary>The active document and whether it is saved; nothing while none is open or Word is busy.</summary>
    Private Function DocumentState() As String
        Try
            Return " [" & objWord.ActiveDocument.FullName & If(objWord.ActiveDocument.Saved, ", saved]", ", changed]")
        Catch
            Return ""
        End Try
    End Function

    Private Sub ClickIn(frmDialog As Form, strText As String)
        For Each objCtrl In AllControls(frmDialog)
            If TypeOf objCtrl Is ComboBox Then
                Dim cbo As ComboBox = objCtrl
                For Each objItem In cbo.Items
                    If objItem.ToString = strText Then cbo.SelectedItem = objItem : Return
                Next
            ElseIf Replace(objCtrl.Text, "&", "") = strText Or objCtrl.Name = strText Then
                If TypeOf objCtrl Is CheckBox Then
                    CType(objCtrl, CheckBox).Checked = Not CType(objCtrl, CheckBox).Checked
                    Return
                ElseIf TypeOf objCtrl Is ButtonBase Then
                    CObj(objCtrl).PerformClick()
                    Return
                ElseIf TypeOf objCtrl Is TabPage Then
                    CType(objCtrl.Parent, TabControl).SelectedTab = objCtrl
                    Return
                End If
            End If
        Next
        Console.WriteLine("No button " & strText & " in " & frmDialog.Text)
    End Sub

    Private Function AllControls(objParent As Control) As IEnumerable(Of Control)
        Return objParent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

End Module
