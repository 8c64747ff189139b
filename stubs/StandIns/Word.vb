' Stand-in for Word's interop assembly (Microsoft.Office.Interop.Word), which can't be had here: a small
' Word whose documents are real text files, with only the members QuaveNia and the host example call.
' Its dialogs (Save As, "save changes?") are plain forms of the class WordDialog.
Imports System.Threading

Namespace Microsoft.Office.Interop.Word

    Public Enum WdWordDialog
        wdDialogFileSaveAs = 84
    End Enum

    Public Interface _Application
    End Interface

    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Application
        Implements _Application

        Public Event DocumentBeforeSave(Doc As Document, ByRef SaveAsUI As Boolean, ByRef Cancel As Boolean)
        Public Event DocumentBeforeClose(Doc As Document, ByRef Cancel As Boolean)
        Public Event DocumentBeforePrint(Doc As Document, ByRef Cancel As Boolean)
        Public Event WindowActivate(Doc As Document, Wn As Window)
        Public Event WindowDeactivate(Doc As Document, Wn As Window)
        ''' <summary>Word's Quit event, named apart from the Quit method.</summary>
        Public Event ApplicationQuit()

        Public ReadOnly Property Documents As New Documents(Me)
        Public ReadOnly Property Options As New Options
        Public ReadOnly Property NormalTemplate As New Template
        Public ReadOnly Property Dialogs As New Dialogs(Me)
        Public ReadOnly Property Version As String
        Public Property UserControl As Boolean = True

        Friend objActive As Document
        Private intPendingSaves As Integer
        Private bBusy As Boolean

        ''' <summary>
        ''' Version comes from this argument (16.0 when left out), while Word's own Application
        ''' takes no argument and reports the installed version.
        ''' </summary>
        Public Sub New(Optional strVersion As String = "16.0")
            Version = strVersion
        End Sub

        ''' <summary>Saves started and not yet written.</summary>
        Public ReadOnly Property BackgroundSavingStatus As Integer
            Get
                Return intPendingSaves
            End Get
        End Property

        Public ReadOnly Property ActiveDocument As Document
            Get
                If bBusy Then Throw New System.Runtime.InteropServices.COMException("Word is busy.")
                If objActive Is Nothing Then Throw New System.Runtime.InteropServices.COMException("No document is open.")
                Return objActive
            End Get
        End Property

        Public Sub Quit()
            RaiseEvent ApplicationQuit()
            For Each objDoc In Documents.lstDocs.ToArray
                objDoc.Close()
            Next
        End Sub

        Friend Sub Activate(objDoc As Document)
            objActive = objDoc
            RaiseEvent WindowActivate(objDoc, New Window)
        End Sub

        ''' <summary>Word's own save: the event, then the Save As dialog when asked for, then the file.</summary>
        Friend Sub SaveFromUI(objDoc As Document, bSaveAsUI As Boolean)
            Dim bCancel As Boolean
            Interlocked.Increment(intPendingSaves)
            Try
                objDoc.bInBeforeSave = True
                RaiseEvent DocumentBeforeSave(objDoc, bSaveAsUI, bCancel)
                objDoc.bInBeforeSave = False
                If bCancel Then Return
                Dim strName = objDoc.FullName
                If bSaveAsUI Then strName = AskFileName(objDoc)
                If strName <> "" Then objDoc.WriteTo(strName)
            Finally
                objDoc.bInBeforeSave = False
                Interlocked.Decrement(intPendingSaves)
            End Try
        End Sub

        ''' <summary>The Save As dialog; "" when cancelled. Word counts as busy while it is open.</summary>
        Friend Function AskFileName(objDoc As Document) As String
            Dim strName As String = If(objDoc.Path = "", IO.Path.Combine(Environment.CurrentDirectory, objDoc.Name & ".docx"), objDoc.FullName)
            bBusy = True
            Try
                If WordDialog.Ask("Save As: file name", strName, "Save", "Cancel") <> 0 Then strName = ""
                Return strName
            Finally
                bBusy = False
            End Try
        End Function

        Friend Function BeforeClose(objDoc As Document) As Boolean
            Dim bCancel As Boolean
            RaiseEvent DocumentBeforeClose(objDoc, bCancel)
            Return bCancel
        End Function

        Friend Sub Closed(objDoc As Document)
            RaiseEvent WindowDeactivate(objDoc, New Window)
            Documents.lstDocs.Remove(objDoc)
            If objActive Is objDoc Then objActive = Documents.lstDocs.LastOrDefault
        End Sub

        Friend Function BeforePrint(objDoc As Document) As Boolean
            Dim bCancel As Boolean
            RaiseEvent DocumentBeforePrint(objDoc, bCancel)
            Return bCancel
        End Function
    End Class

    Public Class Documents
        Private ReadOnly objApp As Application
        Friend ReadOnly lstDocs As New List(Of Document)

        Friend Sub New(app As Application)
            objApp = app
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return lstDocs.Count
            End Get
        End Property

        Public Function Open(FileName As Object, Optional ConfirmConversions As Object = Nothing, Optional [ReadOnly] As Object = Nothing) As Document
            ' The file is read as plain text, and ConfirmConversions and ReadOnly are ignored,
            ' unlike Word, which converts the file's format and honours ReadOnly.
            Return AddDoc(New Document(objApp, FileName, IO.File.ReadAllText(FileName)))
        End Function

        Public Function Add() As Document
            Static intNew As Integer
            intNew += 1
            Return AddDoc(New Document(objApp, "", "") With {.strNewName = "Document" & intNew})
        End Function

        Private Function AddDoc(objDoc As Document) As Document
            lstDocs.Add(objDoc)
            objApp.Activate(objDoc)
            Return objDoc
        End Function
    End Class

    Public Class Document
        Private ReadOnly objApp As Application
        Private strFullName As String
        Private strText As String
        Private bSaved As Boolean = True
        Private bClosed As Boolean
        Friend strNewName As String
        Friend bInBeforeSave As Boolean

        Friend Sub New(app As Application, strFile As String, strContent As String)
            objApp = app
            strFullName = strFile
            strText = strContent
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return objApp
            End Get
        End Property

        Public ReadOnly Property FullName As String
            Get
                Return IIf(strFullName = "", strNewName, strFullName)
            End Get
        End Property

        Public ReadOnly Property Path As String
            Get
                Return Left(strFullName, Math.Max(0, strFullName.LastIndexOfAny({"\"c, "/"c})))
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return Mid(FullName, FullName.LastIndexOfAny({"\"c, "/"c}) + 2)
            End Get
        End Property

        ''' <summary>Throws once the document is closed, as a released Word object does.</summary>
        Public Property Saved As Boolean
            Get
                If bClosed Then Throw New System.Runtime.InteropServices.COMException("The object has been deleted.")
                Return bSaved
            End Get
            Set(value As Boolean)
                bSaved = value
            End Set
        End Property

        Public ReadOnly Property Content As New Range(Me)

        Friend Property Text As String
            Get
                Return strText
            End Get
            Set(value As String)
                strText = value
                bSaved = False
            End Set
        End Property

        ''' <summary>A Save from inside this document's DocumentBeforeSave writes without raising it again.</summary>
        Public Sub Save()
            If bInBeforeSave Then
                WriteTo(FullName)
            Else
                objApp.SaveFromUI(Me, strFullName = "")
            End If
        End Sub

        Public Sub SaveAs(Optional FileName As Object = Nothing, Optional FileFormat As Object = Nothing, Optional LockComments As Object = Nothing,
                          Optional Password As Object = Nothing, Optional AddToRecentFiles As Object = Nothing)
            ' Only FileName is used, and the text is written as it stands; FileFormat,
            ' LockComments, Password and AddToRecentFiles are ignored here, unlike Word, which
            ' applies them.
            WriteTo(FileName)
        End Sub

        Friend Sub WriteTo(strFile As String)
            IO.File.WriteAllText(strFile, strText)
            strFullName = strFile
            bSaved = True
        End Sub

        ''' <summary>Unsaved changes are asked for (wdPromptToSaveChanges) unless SaveChanges says what to do.</summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing)
            If objApp.BeforeClose(Me) Then Return
            If Not bSaved Then
                ' Any SaveChanges value goes through CBool, so wdPromptToSaveChanges (-2) saves
                ' without asking here, while Word prompts; only Nothing brings up the prompt.
                Dim intAnswer As Integer = If(SaveChanges Is Nothing, WordDialog.Ask("Save the changes to " & Name & "?", Nothing, "Yes", "No", "Cancel"), If(CBool(SaveChanges), 0, 1))
                If intAnswer = 0 Then Save()
                If intAnswer <> 1 And Not bSaved Then Return
            End If
            objApp.Closed(Me)
            bClosed = True
        End Sub

        Public Sub Activate()
            objApp.Activate(Me)
        End Sub

        Public Sub PrintOut()
            ' Printing writes the name and text to the console, while Word sends the document to a
            ' printer.
            If Not objApp.BeforePrint(Me) Then Console.WriteLine("Printed " & Name & ": " & strText)
        End Sub
    End Class

    Public Class Range
        Private ReadOnly objDoc As Document

        Friend Sub New(doc As Document)
            objDoc = doc
        End Sub

        Public Sub InsertAfter(strText As String)
            objDoc.Text &= strText
        End Sub
    End Class

    Public Class Window
    End Class

    Public Class Options
        ''' <summary>
        ''' This value is only stored: saves here are written at once whatever it holds, while Word
        ''' saves in the background when it is True.
        ''' </summary>
        Public Property BackgroundSave As Boolean = True
    End Class

    Public Class Template
        Public Property Saved As Boolean
    End Class

    Public Class Dialogs
        Private ReadOnly objApp As Application

        Friend Sub New(app As Application)
            objApp = app
        End Sub

        Default Public ReadOnly Property Item(index As WdWordDialog) As Dialog
            Get
                ' The index is ignored and every value gives the Save As dialog, unlike Word,
                ' which returns the dialog that was asked for.
                Return New Dialog(objApp)
            End Get
        End Property
    End Class

    ''' <summary>The Save As dialog (the only one the add-in asks for) of the active document.</summary>
    Public Class Dialog
        Private ReadOnly objApp As Application
        Private strName As String

        Friend Sub New(app As Application)
            objApp = app
        End Sub

        ''' <summary>Shows it and keeps the name: -1 for Save, 0 for Cancel.</summary>
        Public Function Display() As Integer
            strName = objApp.AskFileName(objApp.objActive)
            Return IIf(strName = "", 0, -1)
        End Function

        Public Sub Execute()
            objApp.objActive.WriteTo(strName)
        End Sub

        ''' <summary>What the user's Save As does: the save event, the dialog, the file.</summary>
        Public Sub Show()
            objApp.SaveFromUI(objApp.objActive, True)
        End Sub
    End Class

    ''' <summary>Word's plain dialogs: a prompt, a file name box when a name is given, and buttons.</summary>
    Public Class WordDialog
        Inherits Form

        Public ReadOnly txtName As New TextBox With {.Dock = DockStyle.Top}
        Private intPressed As Integer = -1

        ''' <summary>Returns the 0-based number of the button pressed (-1 when closed) and the name typed.</summary>
        Public Shared Function Ask(strPrompt As String, ByRef strName As String, ParamArray aButtons() As String) As Integer
            Using frm As New WordDialog
                frm.Text = "Word"
                frm.Size = New Size(420, 140)
                frm.StartPosition = FormStartPosition.CenterScreen
                Dim pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34}
                For i = 0 To aButtons.Length - 1
                    Dim intButton = i
                    Dim btn As New Button With {.Text = aButtons(i)}
                    AddHandler btn.Click, Sub()
                                              frm.intPressed = intButton
                                              frm.Close()
                                          End Sub
                    pnlButtons.Controls.Add(btn)
                Next
                frm.Controls.Add(pnlButtons)
                If strName IsNot Nothing Then
                    frm.txtName.Text = strName
                    frm.Controls.Add(frm.txtName)
                End If
                frm.Controls.Add(New Label With {.Text = strPrompt, .Dock = DockStyle.Top})
                frm.ShowDialog()
                strName = frm.txtName.Text
                Return frm.intPressed
            End Using
        End Function
    End Class

End Namespace
