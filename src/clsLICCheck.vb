Imports System.Text
Imports System.Runtime.InteropServices

Public Class clsLICCheck
    ''' <summary>
    ''' Field layout follows the Win32 SECURITY_ATTRIBUTES structure, because CreateMailslot
    ''' receives it ByRef and reads it as that structure.
    ''' </summary>
    Structure SECURITY_ATTRIBUTES
        Public nLength As Integer
        Public lpSecurityDescriptor As IntPtr
        Public bInheritHandle As Boolean
    End Structure                                       ' Define Mailslot-Security-Attribute

    ''' <summary>
    ''' Filled in New just before CreateMailslot: nLength is set to the marshalled size, a zero
    ''' descriptor requests default security, and the handle is made inheritable.
    ''' </summary>
    Dim SA As SECURITY_ATTRIBUTES
    ''' <summary>
    ''' CreateMailslot and CreateFile return -1 on failure, while -2 marks a handle that New has not
    ''' tried to open yet, so each slot is opened at most once.
    ''' </summary>
    Public Const INVALID_HANDLE_VALUE As Short = -1
    Const UNUSED_HANDLE_VALUE As Short = -2
    Const GENERIC_WRITE As Integer = &H40000000
    Const GENERIC_READ As Integer = &H80000000
    Const FILE_SHARE_READ As Integer = &H1
    Const OPEN_EXISTING As Short = 3
    Const FILE_ATTRIBUTE_NORMAL As Integer = &H80

    Private Declare Function CreateMailslot Lib "kernel32" Alias "CreateMailslotA" (ByVal lpName As String, ByVal nMaxMessageSize As Integer, ByVal lReadTimeout As Integer, ByRef lpSecurityAttributes As SECURITY_ATTRIBUTES) As Integer
    Private Declare Function GetMailslotInfo Lib "kernel32" (ByVal hMailslot As Integer, ByRef lpMaxMessageSize As Integer, ByRef lpNextSize As Integer, ByRef lpMessageCount As Integer, ByRef lpReadTimeout As Integer) As Integer
    Private Declare Function CreateFile Lib "kernel32" Alias "CreateFileA" (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As Integer, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As Integer) As Integer
    Private Declare Function WriteFile Lib "kernel32" (ByVal hFile As Integer, ByVal lpBuffer() As Byte, ByVal nNumberOfBytesToWrite As Integer, ByRef lpNumberOfBytesWritten As Integer, ByVal lpOverlapped As Integer) As Integer
    Private Declare Function ReadFile Lib "kernel32" (ByVal hFile As Integer, ByVal lpBuffer() As Byte, ByVal nNumberOfBytesToRead As Integer, ByRef lpNumberOfBytesRead As Integer, ByVal lpOverlapped As Integer) As Integer
    Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Integer

    ''' <summary>
    ''' Holds one clsLICMessages per active user and computer pair, and its Count is the number of
    ''' licences in use. The first entry is this instance's own logon, added in New without a key;
    ''' entries taken from the mailslot are keyed by their strMsgID, the sender's timestamp.
    ''' </summary>
    Public Messages As New Collection

    ''' <summary>
    ''' The five LED flags are only set here and in the timer code; callers read them through the
    ''' read-only properties below.
    ''' </summary>
    Private m_LEDGreen As Boolean = True                ' LED is green
    Private m_LEDYellow As Boolean = False              ' LED is yellow
    Private m_LEDBlue As Boolean = False                ' LED is blue
    Private m_LEDRed As Boolean = False                 ' LED is red
    Private m_LEDLila As Boolean = False                ' LED is lila
    ''' <summary>
    ''' hSlotCheck is the local mailslot this instance reads from, and hSlotSend is the broadcast
    ''' handle every logon and logoff message is written to.
    ''' </summary>
    Public hSlotCheck As Integer = UNUSED_HANDLE_VALUE  ' Handle for mailslot Check
    Public hSlotSend As Integer = UNUSED_HANDLE_VALUE   ' Handle for mailslot Send

    ''' <summary>
    ''' Set when the read slot is opened and then appended after "|" to every logon broadcast, so
    ''' receivers can store it in dtLoggedOn.
    ''' </summary>
    Private LogOnDateTime As Date
    Private strUserName As String
    Private strCompName As String

    ''' <summary>
    ''' Recomputed from Messages on every timer tick unless NoTimerCheck and NoTimerSend are both
    ''' set, so a value written through TooFewLICs lasts only until then.
    ''' </summary>
    Private m_TooFewLICs As Boolean = False             ' True if not enough LICs are available
    Private m_UsedLICs As Integer
    Private m_LICCheckerStopped As Boolean = False
    ''' <summary>
    ''' Created in New with AutoReset off, so Elapsed fires once per Start; the Finally block of
    ''' tmrCheck_Elapsed restarts it, which keeps ticks at least 5 seconds apart and stops them from
    ''' overlapping.
    ''' </summary>
    Public WithEvents tmrCheck As System.Timers.Timer
    Private currentApplicationName As String = GetApplicationName()

    Public ReadOnly Property LEDGreen() As Boolean
        Get
            Return m_LEDGreen
        End Get
    End Property
    Public ReadOnly Property LEDYellow() As Boolean
        Get
            Return m_LEDYellow
        End Get
    End Property
    Public ReadOnly Property LEDBlue() As Boolean
        Get
            Return m_LEDBlue
        End Get
    End Property
    Public ReadOnly Property LEDRed() As Boolean
        Get
            Return m_LEDRed
        End Get
    End Property
    Public ReadOnly Property LEDLila() As Boolean
        Get
            Return m_LEDLila
        End Get
    End Property
    Public Property TooFewLICs() As Boolean
        Get
            Return m_TooFewLICs
        End Get
        Set(ByVal Value As Boolean)
            m_TooFewLICs = Value
        End Set
    End Property

    Public ReadOnly Property UsedLICs() As Integer
        Get
            Return m_UsedLICs
        End Get
    End Property

    ''' <summary>
    ''' Setting True stops the timer and shows blue plus yellow. Setting False enables and starts
    ''' it, which is the only start of tmrCheck shown outside the tick itself. Both paths log the
    ''' new state.
    ''' </summary>
    Public Property LICCheckerStopped() As Boolean
        Get
            Return m_LICCheckerStopped
        End Get
        Set(ByVal value As Boolean)
            m_LICCheckerStopped = value
            If m_LICCheckerStopped = True Then
                With tmrCheck
                    .Stop()
                    .Enabled = False
                End With
                m_LEDBlue = True
                m_LEDYellow = True
            Else
                tmrCheck.Enabled = True
                tmrCheck.Start()
                m_LEDBlue = False
                m_LEDYellow = False
            End If
            gobjLogger.Info("LCS: " & m_LICCheckerStopped.ToString)
        End Set
    End Property

    Public Sub New()
        Try
            ' Elapsed of a System.Timers.Timer runs on a pool thread and ends by calling
            ' frmLICCheck.UpdateDialog, so the cross-thread control check is switched off for that
            ' call.
            Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
            ' Terminal Services sessions are flagged with the lila LED and skip both mailslots
            ' further down.
            If System.Windows.Forms.SystemInformation.TerminalServerSession Then
                gobjLogger.Info("TerminalServerSession...")
                m_LEDLila = True
            End If

            ' The timer is built disabled with a 5000 ms interval; ticking begins only when
            ' LICCheckerStopped is set to False.
            tmrCheck = New System.Timers.Timer
            Dim LogOnMsg As clsLICMessages
            With tmrCheck
                .AutoReset = False
                .Interval = 5000
                .Enabled = False
            End With

            ' User names are upper-cased and computer names lower-cased, the same way ParseMessage
            ' normalises incoming messages, so the name comparisons in the tick match regardless
            ' of case.
            strUserName = UCase(NetworkUserName())
            strCompName = LCase(NetworkComputerName())

            ' Save own Logon in Collection
            LogOnMsg = New clsLICMessages
            With LogOnMsg
                ' Fixed placeholder IDs mark this entry as the local logon. Because it carries no
                ' collection key, it can never clash with the keyed entries added from the
                ' mailslot.
                .strMsgID = "99999"
                .dtLoggedOn = Now
                .strSlotID = "999999"
                .strUserName = strUserName
                .strCompName = strCompName
                .strAction = "logon"
            End With
            Messages.Add(LogOnMsg)                                                              ' Add Message to Collection

            If System.Windows.Forms.SystemInformation.TerminalServerSession = False Then        ' no Mailslots in Terminal Services Mode
                If hSlotCheck = UNUSED_HANDLE_VALUE Then                                        ' open Mailslot
                    LogOnDateTime = Now
                    ' The local mailslot is opened with a maximum message size of 0 (any size) and
                    ' a read timeout of 0, so ReadFile returns at once instead of waiting.
                    SA.nLength = Marshal.SizeOf(SA)
                    SA.lpSecurityDescriptor = CType(0, System.IntPtr)
                    SA.bInheritHandle = True
                    hSlotCheck = CreateMailslot("\\.\mailslot\WdAutoBackup_61", 0, 0, SA)
                End If
                ' A failed read slot turns the LED from green to yellow; the tick's
                ' GetMailslotInfo call on this handle then fails and sets blue.
                If hSlotCheck = INVALID_HANDLE_VALUE Then
                    m_LEDGreen = False
                    m_LEDYellow = True                          ' LED is yellow
                End If

                If hSlotSend = UNUSED_HANDLE_VALUE Then
                    ' In Win32 a "\\*\mailslot\" name addresses every mailslot of that name in the
                    ' primary domain, so each write reaches all running instances, this one
                    ' included. The own message is absorbed because it matches the unkeyed logon
                    ' entry.
                    hSlotSend = CreateFile("\\*\mailslot\WdAutoBackup_61", GENERIC_WRITE, FILE_SHARE_READ, 0, OPEN_EXISTING, FILE_ATTRIBUTE_NORMAL, 0)
                    If hSlotSend = INVALID_HANDLE_VALUE Then
                        m_LEDGreen = False
                        m_LEDBlue = True                        ' LED is blue
                    End If
                End If
            End If
            gobjLogger.Info("CLC/New: Done...")
        Catch ex As Exception
            gobjLogger.Error("CLC/New: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' On collection, the code raises the NoTimer flags so a running tick leaves its loops,
    ''' disposes the timer, broadcasts a logoff so other instances drop this user, and then closes
    ''' both mailslot handles. Any exception is swallowed.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Try
            NoTimerCheck = True
            NoTimerSend = True
            If Not tmrCheck Is Nothing Then                 ' clean up on termination
                With tmrCheck
                    .Stop()
                    .Enabled = False
                    .Dispose()
                End With
                tmrCheck = Nothing
            End If

            ' broadcast a Message, that User leaves
            Dim Msg As String
            Dim MsgBuffer() As Byte
            Dim lngBytesWritten As Integer          ' No. of bytes written
            Dim lngret As Integer

            ' The logoff message uses the same Chr(0)-separated layout as the logon broadcast:
            ' timestamp, user, computer, serial, action. It has no "|" part, so receivers set
            ' dtLoggedOn to the receive time.
            Msg = Format(Now(), "yyyyMMddHHmmss") & Chr(0) & strUserName & Chr(0) & strCompName & Chr(0) & LICInfos.strSerNum & Chr(0) & "logoff" & Chr(0)
            ReDim MsgBuffer(Len(Msg) - 1)
            MsgBuffer = System.Text.Encoding.Default.GetBytes(Msg)
            lngret = WriteFile(hSlotSend, MsgBuffer, UBound(MsgBuffer), lngBytesWritten, 0)
            CloseHandle(hSlotSend)                  ' close broadcasting Mailslot
            hSlotSend = INVALID_HANDLE_VALUE
            CloseHandle(hSlotCheck)                 ' close waiting Mailslot
            hSlotCheck = INVALID_HANDLE_VALUE
            DoEvents()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each tick drains the local mailslot into Messages, recomputes the licence state and LEDs
    ''' from Messages.Count, and broadcasts this user's logon again, so other instances keep seeing
    ''' it.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub tmrCheck_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrCheck.Elapsed
        ' Debuggen is only a switch for the thread-tagged trace lines; set it True here to log
        ' each step of the tick.
        Dim Debuggen As Boolean = False

        Try
            If Debuggen Then gobjLogger.Info("[" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] tmrCheck starts...")

            Dim lngSize As Integer              ' Size of the messages
            Dim lngReaden As Integer            ' Bytes read from the buffer
            Dim lngWritten As Integer           ' Bytes written to the buffer
            Dim lngret As Integer

            Dim NotFound As Integer
            Dim i As Integer
            Dim strMsg As String
            Dim MsgBuffer() As Byte
            Dim bFound As Boolean
            Dim bNewOnes As Boolean = False

            ' With both flags set, nothing is read or sent and the licence state is not
            ' recomputed; the LEDs just show yellow and blue.
            If NoTimerCheck And NoTimerSend Then        ' Both goes off -> demo version
                m_LEDGreen = False
                m_LEDYellow = True                      ' LED is yellow
                m_LEDBlue = True                        ' LED is blue
            Else
                If Not NoTimerCheck Then
                    If System.Windows.Forms.SystemInformation.TerminalServerSession = False Then        ' no Timer in Terminal Services
                        Dim FilledMailSlots As Integer  ' Number of filled mailslots
                        Dim MessageCollection As clsLICMessages
                        Dim ActMessage As clsLICMessages

                        FilledMailSlots = 0
                        If Debuggen Then gobjLogger.Info("[" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] Calling GetMailslotInfo...")
                        ' GetMailslotInfo returns 0 on failure, for example on an invalid handle.
                        ' On success, lngSize receives the size of the next message and
                        ' FilledMailSlots the number waiting. Return still runs the Finally block,
                        ' so the timer restarts.
                        If GetMailslotInfo(CInt(hSlotCheck), 0, lngSize, FilledMailSlots, 0) = 0 Then     ' Check if there are messages in the mailslot
                            m_LEDBlue = True
                            Return ' Nothing to do...
                        Else    ' waiting messages...
                            m_LEDBlue = False
                            If Debuggen Then gobjLogger.Info("[" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] GetMailslotInfo done...")
                            If Debuggen Then gobjLogger.Info("[" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] Waitings: " & FilledMailSlots.ToString)
                            ' The count is taken once before the loop, so messages that arrive
                            ' during the drain wait for the next tick.
                            Do While FilledMailSlots > 0
                                If NoTimerCheck Then Exit Do
                                FilledMailSlots -= 1
                                ' The buffer is sized from the size reported for the next waiting
                                ' message.
                                MsgBuffer = New Byte(lngSize - 1) {}
                                If Debuggen Then gobjLogger.Info("[" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] Calling ReadFile...")
                                lngret = ReadFile(hSlotCheck, MsgBuffer, lngSize, lngReaden, 0)
                                If Debuggen Then gobjLogger.Info("[" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] ReadFile done...")
                                ' A message whose first byte is zero is skipped without touching
                                ' Messages.
                                If MsgBuffer(0) = 0 Then    ' Message was read by other client
                                Else
                                    MessageCollection = New clsLICMessages
                                    MessageCollection.ParseMessage(MsgBuffer)
                                    If Debuggen Then gobjLogger.Info("[" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] ParseMessage done...")
                                    If Debuggen Then gobjLogger.Info("[" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] Message: [" & MessageCollection.strMsgID & "] " & MessageCollection.strMessage)

                                    If Debuggen Then gobjLogger.Info("[" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] ParseMessage done...")
                                    ' Only messages carrying this installation's serial number in
                                    ' field 3 are counted; all others are ignored.
                                    If MessageCollection.strSlotID <> LICInfos.strSerNum Then
                                        If Debuggen Then gobjLogger.Info("[" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] SkipMsg...")
                                    Else
                                        bFound = False
                                        ' NotFound tracks the 1-based Collection position of
                                        ' ActMessage, because Collection.Remove takes a 1-based
                                        ' index. For example, a match on the third entry gives
                                        ' NotFound 3 and Remove(3).
                                        NotFound = 1
                                        If Debuggen Then gobjLogger.Info("[" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] For Each msg...")
                                        For Each ActMessage In Messages
                                            If Debuggen Then gobjLogger.Info("[" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] Process msg...")
                                            If Debuggen Then gobjLogger.Info("[" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] Message: [" & ActMessage.strMsgID & "] " & ActMessage.strMessage)
                                            If NoTimerCheck Then Exit For
                                            ' A user is identified by the user name and computer
                                            ' name pair, so the same user on two computers counts
                                            ' twice.
                                            If ActMessage.strUserName = MessageCollection.strUserName And ActMessage.strCompName = MessageCollection.strCompName Then
                                                bFound = True
                                                ' A logon from a known pair, including this
                                                ' instance's own broadcast, changes nothing; any
                                                ' other action from a known pair removes it.
                                                If MessageCollection.strAction = "logon" Then   ' user logs on
                                                    Exit For
                                                Else        ' user logs out
                                                    Messages.Remove(NotFound)
                                                    bNewOnes = True
                                                    Exit For
                                                End If
                                            End If
                                            NotFound = NotFound + 1
                                        Next
                                        If Debuggen Then gobjLogger.Info("[" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] Message processed...")
                                        If Not bFound Then                              ' don't know him, so colect
                                            If Debuggen Then gobjLogger.Info("[" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] Not found...")
                                            If MessageCollection.strAction = "logon" Then       ' user is active and logs on
                                                If Debuggen Then gobjLogger.Info("[" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] Messages add...")
                                                ' The key is the sender's timestamp ID. If that key
                                                ' already exists, Add throws, and the Catch ends
                                                ' this tick; the Finally block still restarts the
                                                ' timer.
                                                Messages.Add(MessageCollection, MessageCollection.strMsgID, Nothing, Nothing)
                                                bNewOnes = True
                                            End If
                                        End If
                                    End If      ' make sure the msg is from our slotID
                                End If          ' someon changes the message ???
                                MessageCollection = Nothing
                            Loop        ' messages read...
                        End If          ' mailslot is open...
                    Else
                        m_LEDYellow = True          ' Timer deactivated
                    End If              ' Terminal Server
                End If

                ' Messages.Count includes this instance, and a licence is short once the count
                ' exceeds the allowance. Light and Gratis allow 1, Demo allows 3, Enterprise, Dev
                ' and Indiv are unlimited, -1 is always short, and any other intLicType is the
                ' allowed number. For example, intLicType 5 with 6 entries sets TooFewLICs and
                ' shows red.
                If LICInfos.intLicType = -1 Then
                    m_TooFewLICs = True
                ElseIf LightVers Or GratisVers Then
                    m_TooFewLICs = (Messages.Count > 1)
                ElseIf DemoVers Then
                    m_TooFewLICs = (Messages.Count > 3)
                ElseIf EnterpriseVers Or DevVers Or IndivVers Then
                    m_TooFewLICs = False
                Else
                    m_TooFewLICs = (Messages.Count > LICInfos.intLicType)
                End If
                m_LEDGreen = Not m_TooFewLICs                   ' LED is green
                m_LEDRed = m_TooFewLICs

                ' UsedLICs is the entry count including this user's own entry, so it is at least 1
                ' while the unkeyed own entry stays in Messages.
                m_UsedLICs = Messages.Count

                If Not NoTimerSend Then             ' Send Timer... 
                    If Debuggen Then gobjLogger.Info("[" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] No Timer Send = False...")
                    ' broadcast a Message, that User is active
                    strMsg = Format(Now(), "yyyyMMddHHmmss") & Chr(0) & strUserName & Chr(0) & strCompName & Chr(0) & LICInfos.strSerNum & Chr(0) & "logon" & "|" & Format(LogOnDateTime, "General Date") & Chr(0)
                    If Debuggen Then gobjLogger.Info("[" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] Message: " & strMsg)
                    If System.Windows.Forms.SystemInformation.TerminalServerSession Then
                        If Debuggen Then gobjLogger.Info("[" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] TerminalServerSession = True...")
                        Err.Clear()
                        Dim isWTSError As Boolean = False
                        If isWTSError Then
                            gobjLogger.Info("WTSError...")
                            LICInfos.intLicType = -1
                            NoTimerCheck = True
                            NoTimerSend = True
                            tmrCheck.Enabled = False
                            m_LEDGreen = False
                            m_LEDYellow = True              ' LED is yellow
                            m_LEDBlue = True                ' LED is blue
                        End If
                    Else    ' no Service
                        Err.Clear()
                        If Debuggen Then gobjLogger.Info("[" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] ReDim Buffer...")
                        ReDim MsgBuffer(Len(strMsg) - 1)
                        MsgBuffer = System.Text.Encoding.Default.GetBytes(strMsg)

                        If Debuggen Then gobjLogger.Info("[" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] Calling WriteFile...")
                        ' Write errors are reported only through Err, which was cleared before the
                        ' call; the WriteFile return value is not checked.
                        lngret = WriteFile(hSlotSend, MsgBuffer, UBound(MsgBuffer), lngWritten, 0)
                        If Debuggen Then gobjLogger.Info("[" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] WriteFile done...")
                        If Err.Number <> 0 Then
                            gobjLogger.Error("! tmrCheck: " & Err.Description)
                        End If
                    End If
                Else
                    m_LEDBlue = True            ' Timer deactivated
                End If
            End If
            If Debuggen Then gobjLogger.Info("[" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString & "] tmrCheck ends...")

            ' The dialog is refreshed only when a user was added or removed during this tick.
            If bNewOnes Then
                If Not frmLICCheck Is Nothing Then frmLICCheck.UpdateDialog()
            End If
        Catch ex As Exception
            gobjLogger.Error("! tmrCheck: ", ex)
        Finally
            ' Because AutoReset is off, this restart is what schedules the next tick on every
            ' path, including the early Return and any exception.
            tmrCheck.Start()
        End Try
    End Sub
End Class
