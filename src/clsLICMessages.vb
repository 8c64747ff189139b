Imports System
Imports Microsoft.VisualBasic

''' <summary>
''' Holds one parsed mailslot message. clsLICCheck also fills the fields directly for its own logon
''' entry.
''' </summary>
Public Class clsLICMessages
    Public strMsgID As String
    Public strUserName As String
    Public strCompName As String
    Public strSlotID As String
    Public strMessage As String
    Public strAction As String
    Public dtLoggedOn As System.DateTime

    Private Const vbUnicode As Integer = 64

    <System.Diagnostics.DebuggerStepThrough()>
    Public Sub ParseMessage(ByVal MsgBuffer() As Byte)
        Try
            Dim Message As String
            Dim Parts() As String

            Message = System.Text.Encoding.Default.GetString(MsgBuffer)
            Parts = Split(Message, Chr(0))
            strMsgID = Parts(0)
            strUserName = UCase(Parts(1))
            ' An empty user name becomes "???", so such senders still form a distinct user and
            ' computer pair.
            If strUserName = "" Then strUserName = "???"
            strCompName = LCase(Parts(2))
            strSlotID = Parts(3)
            strAction = Parts(4)
            ' For "action|text", a "msg" action keeps the text in strMessage, and any other action
            ' parses it as the logon date; an unparsable date throws into the Catch.
            If InStr(strAction, "|") Then
                Message = Mid(strAction, InStr(strAction, "|") + 1)
                strAction = Left(strAction, InStr(strAction, "|") - 1)
                If strAction = "msg" Then
                    strMessage = Message
                Else
                    dtLoggedOn = CDate(Message)
                End If
            Else
                dtLoggedOn = Now
            End If
        Catch ex As Exception
            gobjLogger.Error("CLM/PM: " & ex.Message)
        End Try
    End Sub

    Public Sub New()
        ' Set again here because instances are created inside the timer thread.
        Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
    End Sub
End Class
