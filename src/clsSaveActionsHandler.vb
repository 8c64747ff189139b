' Watches one Word application's save and close events and raises one of three after-save events
' once Word has actually finished a save. For an ordinary save, DocumentBeforeSave forces
' background saving on and starts a BackgroundWorker. The worker waits on its own thread until
' BackgroundSavingStatus reaches zero, then reads Doc.Saved, and its completion handler turns the
' outcome into an event. When DocumentBeforeClose has flagged the document as the last one open,
' the save is done synchronously inside DocumentBeforeSave instead, and Word's own save is
' cancelled. The user's BackgroundSave setting is kept in orgBackgroundSave and put back on every
' path.
Imports QuaveNia.modALLAutoBackup
Imports System.Threading
Imports Microsoft.Office.Interop


Public Class clsSaveActionsHandler
    ''' <summary>
    ''' Only the first three values map to events in RunWorkerCompleted; NotSaved, Undefined and
    ''' Canceled end a save silently.
    ''' </summary>
    Public Enum eBGWResult
        AfterUISave
        AfterAutoSave
        AfterSave
        NotSaved = 77
        Undefined = 88
        Canceled = 99
    End Enum

    Public Delegate Sub AfterSaveDelegate(doc As Word.Document, isClosed As Boolean)
    Public Event AfterUISaveEvent As AfterSaveDelegate
    Public Event AfterAutoSaveEvent As AfterSaveDelegate
    Public Event AfterSaveEvent As AfterSaveDelegate

    ''' <summary>
    ''' WithEvents is what lets the Handles clauses below bind to this application's events.
    ''' </summary>
    Private WithEvents myWordApp As Word.Application
    Private myBGW As System.ComponentModel.BackgroundWorker = Nothing

    Public isQuitting As Boolean = False
    ''' <summary>
    ''' Set by DocumentBeforeClose and read by DocumentBeforeSave to choose the synchronous path.
    ''' </summary>
    Public isLastDoc As Boolean = False
    ''' <summary>
    ''' Holds the user's BackgroundSave value while this class forces it on, so it can be restored
    ''' afterwards.
    ''' </summary>
    Private orgBackgroundSave As Boolean

    ''' <summary>
    ''' Updated on window deactivation and after a last-document save, so it holds whichever of
    ''' those happened most recently.
    ''' </summary>
    Private m_filenameOnClose As String = String.Empty
    Public ReadOnly Property FilenameOnClose As String
        Get
            Return m_filenameOnClose
        End Get
    End Property

    ''' <summary>
    ''' Passed to the worker as its argument and handed back as e.Result; as a structure it is boxed
    ''' and unboxed, so each handler works on its own copy.
    ''' </summary>
    Public Structure stBGWParas
        Public DocInProgress As Word.Document
        Public SaveAsUI As Boolean
        Public Result As eBGWResult
        Public SavedToPath As String
        Public IsClosed As Boolean
    End Structure

    Public Sub New(oApp As Word.Application)
        myWordApp = oApp
    End Sub

    ''' <summary>
    ''' Returns at once if no worker was ever started; otherwise it keeps requesting cancellation
    ''' every millisecond until the current worker stops.
    ''' </summary>
    Public Sub WaitForWorkDone()
        Try
            If myBGW Is Nothing Then Return
            Do While myBGW.IsBusy
                myBGW.CancelAsync()
                Thread.Sleep(1)
            Loop
        Catch ex As Exception
            gobjLogger.Error("! SAH/WaitForWorkDone: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' If DoWork set e.Cancel, reading e.Result throws, the catch logs it, and no event is raised.
    ''' </summary>
    Private Sub myBGW_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Dim Paras As New stBGWParas

        Try
            Paras = DirectCast(e.Result, stBGWParas)
            Select Case Paras.Result
                Case eBGWResult.AfterSave
                    gobjLogger.Info("SAH/AfterSaveEvent...")
                    RaiseEvent AfterSaveEvent(Paras.DocInProgress, Paras.IsClosed)
                Case eBGWResult.AfterUISave
                    gobjLogger.Info("SAH/AfterUISaveEvent...")
                    RaiseEvent AfterUISaveEvent(Paras.DocInProgress, Paras.IsClosed)
                Case eBGWResult.AfterAutoSave
                    gobjLogger.Info("SAH/AfterAutoSaveEvent...")
                    RaiseEvent AfterAutoSaveEvent(Paras.DocInProgress, Paras.IsClosed)
            End Select

        Catch ex As Exception
            gobjLogger.Error("! RunWorkerCompleted: ", ex)
        End Try

    End Sub

    Private Sub myBGW_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim Paras As New stBGWParas
        ' This call's own worker: myBGW may already hold the worker of a later save.
        Dim objBGW As System.ComponentModel.BackgroundWorker = sender

        Try
            Paras = DirectCast(e.Argument, stBGWParas)
            gobjLogger.Info("BGW/Start...")

            ' Only UI saves wait here: IsBusy stays True for as long as reaching ActiveDocument
            ' throws.
            If Paras.SaveAsUI = True Then
                Do While Not objBGW.CancellationPending And IsBusy()
                    If objBGW.CancellationPending Then
                        e.Cancel = True
                        Paras.Result = eBGWResult.Canceled
                        Return
                    End If
                    gobjLogger.Info("While IsBusy...")
                    Threading.Thread.Sleep(1)
                Loop
            End If

            ' Every save waits until Word reports no pending background saves, because Doc.Saved
            ' is not final before then.
            Do While Not objBGW.CancellationPending And myWordApp.BackgroundSavingStatus > 0
                If objBGW.CancellationPending Then
                    e.Cancel = True
                    Paras.Result = eBGWResult.Canceled
                    Return
                End If
                gobjLogger.Info("myWordApp.BackgroundSavingStatus: " & myWordApp.BackgroundSavingStatus.ToString)
                Threading.Thread.Sleep(1)
            Loop

        Catch ex As Exception
            ' After a failure while waiting, Result is still Undefined, so the completion handler
            ' raises nothing.
            gobjLogger.Error("! SAH/DoWork/1: ", ex)
            myWordApp.Options.BackgroundSave = orgBackgroundSave
            e.Result = Paras
            Return
        End Try

        Try
            ' A UI save whose document is not Saved keeps Result Undefined, while a plain save
            ' records NotSaved; either way no event follows.
            If Paras.SaveAsUI Then
                Try
                    If Paras.DocInProgress.Saved Then
                        Paras.IsClosed = False
                        Paras.Result = eBGWResult.AfterUISave
                    End If
                Catch
                    ' Reading Saved throwing is taken to mean the document is gone, so it is
                    ' reported as closed and its reference dropped.
                    Paras.IsClosed = True
                    Paras.DocInProgress = Nothing
                    Paras.Result = eBGWResult.NotSaved
                End Try
            Else
                Try
                    If Paras.DocInProgress.Saved Then
                        Paras.IsClosed = False
                        Paras.Result = eBGWResult.AfterSave
                    Else
                        Paras.IsClosed = False
                        Paras.Result = eBGWResult.NotSaved
                    End If
                Catch
                    Paras.IsClosed = True
                    Paras.DocInProgress = Nothing
                    Paras.Result = eBGWResult.NotSaved
                End Try
            End If

        Catch ex As Exception
            gobjLogger.Error("! SAH/DoWork/2: ", ex)
            Return
        Finally
            ' Finally also runs after the Return in the Catch above, so BackgroundSave is restored
            ' and e.Result set in both cases.
            myWordApp.Options.BackgroundSave = orgBackgroundSave
            e.Result = Paras
            gobjLogger.Info("BGW/Finally...")
        End Try

    End Sub


    ''' <summary>
    ''' Example: with two documents open, closing one leaves isLastDoc False and the worker path is
    ''' used.
    ''' </summary>
    Private Sub myWordApp_DocumentBeforeClose(ByVal Doc As Microsoft.Office.Interop.Word.Document, ByRef Cancel As Boolean) Handles myWordApp.DocumentBeforeClose
        Try
            gobjLogger.Info("SAH/DocumentBeforeClose...")
            isLastDoc = myWordApp.Documents.Count = 1
            If isLastDoc Then gobjLogger.Info("SAH/Last document...")
        Catch ex As Exception
            gobjLogger.Error("! SAH/DocumentBeforeClose: ", ex)
        End Try

    End Sub
    ''' <summary>
    ''' Forces BackgroundSave on for the worker path, which then polls BackgroundSavingStatus until
    ''' the save completes.
    ''' </summary>
    Private Sub myWordApp_DocumentBeforeSave(ByVal Doc As Microsoft.Office.Interop.Word.Document, ByRef SaveAsUI As Boolean, ByRef Cancel As Boolean) Handles myWordApp.DocumentBeforeSave
        Dim filename As String = ""
        Dim isPath As Boolean = False
        Dim Paras As New stBGWParas
        Dim objDialog As Word.Dialog = Nothing
        Dim objButton As Object = Nothing

        Try
            gobjLogger.Info("SAH/DocumentBeforeSave...")

            ' While an earlier worker runs, BackgroundSave is still forced on: the user's value
            ' kept then stays.
            If myBGW Is Nothing OrElse Not myBGW.IsBusy Then orgBackgroundSave = myWordApp.Options.BackgroundSave
            myWordApp.Options.BackgroundSave = True
            If isLastDoc Then
                Try
                    filename = Doc.FullName
                    ' For example, "C:\a.docx" matches ":\", and "\\srv\a.docx" matches the UNC
                    ' prefix; a name with none of these is not saved on the non-dialog path.
                    isPath = filename.StartsWith("\\") Or filename.Contains(":\") Or filename.ToLower.StartsWith("https://")
                    ' Word's own save is cancelled and the save is done here in the foreground, so
                    ' Doc.Saved is final before the close continues.
                    myWordApp.Options.BackgroundSave = False
                    Cancel = True

                    If SaveAsUI Then
                        objDialog = gobjWord.Dialogs.Item(Word.WdWordDialog.wdDialogFileSaveAs)
                        objButton = objDialog.Display
                        ' -1 is the dialog's OK result. Any other button returns with Word's save
                        ' cancelled, BackgroundSave put back and no event raised.
                        If objButton <> -1 Then
                            myWordApp.Options.BackgroundSave = orgBackgroundSave
                            Return
                        End If
                        objDialog.Execute()
                    Else
                        If isPath Then Doc.Save()
                    End If

                    ' Raises AfterSaveEvent directly with isClosed True and records the final
                    ' name, with no worker involved.
                    If Doc.Saved Then
                        m_filenameOnClose = Doc.FullName
                        RaiseEvent AfterSaveEvent(Doc, True)
                    End If
                    myWordApp.Options.BackgroundSave = orgBackgroundSave
                Catch ex As Exception
                    gobjLogger.Error("! AH/Last document: ", ex)
                End Try

            Else
                ' Result starts as Undefined so that any DoWork path which never sets it produces
                ' no event.
                Paras.DocInProgress = Doc
                Paras.SaveAsUI = SaveAsUI
                Paras.SavedToPath = ""
                Paras.IsClosed = False
                Paras.Result = eBGWResult.Undefined
                ' A new worker is created for each save, with its own handlers, so a previous
                ' worker still running reports its save too.
                myBGW = New System.ComponentModel.BackgroundWorker
                AddHandler myBGW.DoWork, AddressOf myBGW_DoWork
                AddHandler myBGW.RunWorkerCompleted, AddressOf myBGW_RunWorkerCompleted
                With myBGW
                    .WorkerSupportsCancellation = True
                    .RunWorkerAsync(Paras)
                End With
            End If
        Catch ex As Exception
            gobjLogger.Error("! SAH/DocumentBeforeSave: ", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Keeps the FullName of the document that last lost focus, which FilenameOnClose then exposes.
    ''' </summary>
    Private Sub myWordApp_WindowDeactivate(ByVal Doc As Microsoft.Office.Interop.Word.Document, ByVal Wn As Microsoft.Office.Interop.Word.Window) Handles myWordApp.WindowDeactivate
        m_filenameOnClose = Doc.FullName
    End Sub

    ''' <summary>
    ''' Word counts as busy whenever reaching ActiveDocument through the object model throws.
    ''' </summary>
    Private Function IsBusy() As Boolean
        Try
            Dim x = myWordApp.ActiveDocument.Application
            Return False
        Catch ex As Exception
            Return True
        End Try

    End Function

End Class
