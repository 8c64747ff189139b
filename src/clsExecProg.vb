Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
''' <summary>
''' Starts an external program using ProgName, ProgParas, WorkDir and WinMode. ExecProg can wait
''' until that program ends.
''' </summary>
Public Class clsExecProg

    '==========================================================================
    '   MODUL INITIERUNG

    '   Constants and types for class
    '==========================================================================

    Private Const NORMAL_PRIORITY_CLASS As Integer = &H20S
    Private Const INFINITE As Short = -1
    Private Const SEE_MASK_NOCLOSEPROCESS As Integer = &H40
    Private Const SEE_MASK_FLAG_NO_UI As Integer = &H400
    Private Const STARTF_FORCEOFFFEEDBACK As Integer = &H80
    Private Const STARTF_FORCEONFEEDBACK As Integer = &H40
    Private Const STARTF_RUNFULLSCREEN As Integer = &H20
    Private Const STARTF_USECOUNTCHARS As Integer = &H8
    Private Const STARTF_USEFILLATTRIBUTE As Integer = &H10
    Private Const STARTF_USEPOSITION As Integer = &H4
    Private Const STARTF_USESHOWWINDOW As Integer = &H1
    Private Const STARTF_USESIZE As Integer = &H2
    Private Const STARTF_USESTDHANDLES As Integer = &H100

    Private Declare Function WaitForSingleObject Lib "kernel32" (ByVal hHandle As Integer, ByVal dwMilliseconds As Integer) As Integer

    Private Structure PROCESS_INFORMATION
        Dim hProcess As Integer
        Dim hThread As Integer
        Dim dwProcessID As Integer
        Dim dwThreadID As Integer
    End Structure

    Private ep_ProcInfo As PROCESS_INFORMATION

    Private Structure STARTUPINFO
        Dim cb As Integer
        Dim lpReserved As String
        Dim lpDesktop As String
        Dim lpTitle As String
        Dim dwX As Integer
        Dim dwY As Integer
        Dim dwXSize As Integer
        Dim dwYSize As Integer
        Dim dwXCountChars As Integer
        Dim dwYCountChars As Integer
        Dim dwFillAttribute As Integer
        Dim dwFlags As Integer
        Dim wShowWindow As Short
        Dim cbReserved2 As Short
        Dim lpReserved2 As Integer
        Dim hStdInput As Integer
        Dim hStdOutput As Integer
        Dim hStdError As Integer
    End Structure

    Private ep_StartupInfo As STARTUPINFO
    Private ep_ShellExecInfo As SHELLEXECUTEINFO
    Private ep_ErrorNum As Integer

    '   Declarations and variables for class
    '==========================================================================
    Dim prc As System.Diagnostics.Process
    Private ep_ProgName As String       'Variable holds Name of program
    Private ep_ProgParas As String      'Varible holds program parameters
    Private ep_WorkDir As String        'Variable holds the workingdirectory
    Private ep_Error As Boolean         'Variable sets boolean for Error
    Private ep_WinMode As System.Diagnostics.ProcessWindowStyle 'Variable sets the windows mode


    '--------------------------------------------------------------------------
    '   Events and Subroutines of Class
    '--------------------------------------------------------------------------
    'Properties
    Public ReadOnly Property EPErrorNum() As Integer
        Get
            ' Set only when a start fails: the exit code of a process object, else the error
            ' number. Read it only when EPError is True.
            EPErrorNum = ep_ErrorNum
        End Get
    End Property
    Public ReadOnly Property EPError() As Boolean
        Get
            EPError = ep_Error
        End Get
    End Property

    Public ReadOnly Property IsRunning() As Boolean
        Get

            Dim blnRC As Boolean

            blnRC = False

            ' False before the first start and whenever no process object was returned.
            If prc Is Nothing Then
                'Do nothing
            Else

                blnRC = Not prc.HasExited

            End If

            IsRunning = blnRC
        End Get
    End Property

    Public Property ProgName() As String
        Get
            ProgName = ep_ProgName
        End Get
        Set(ByVal Value As String)
            ep_ProgName = Value
        End Set
    End Property

    Public Property ProgParas() As String
        Get
            ProgParas = ep_ProgParas
        End Get
        Set(ByVal Value As String)
            ep_ProgParas = Value
        End Set
    End Property

    Public Property WinMode() As System.Diagnostics.ProcessWindowStyle
        Get
            WinMode = ep_WinMode
        End Get
        Set(ByVal Value As System.Diagnostics.ProcessWindowStyle)
            ep_WinMode = Value
        End Set
    End Property

    Public WriteOnly Property WorkDir() As String
        Set(ByVal Value As String)
            ep_WorkDir = Value
        End Set
    End Property

    '===========================================================================
    '   Events and subroutines of Class
    '===========================================================================

    Public Sub ExecProg(ByVal WaitForExit As Boolean)
        ' Exceptions from Process.Start are not passed to the caller. They set Err, and the check
        ' below turns that into EPError and a log line.
        On Error Resume Next

        ' Cleared on each call, so EPError describes the last run only.
        ep_Error = False

        Dim p As New System.Diagnostics.ProcessStartInfo()

        With p

            ' A Nothing ProgName compares equal to "" in Visual Basic. In that case ProgParas is
            ' taken as the file to start and no arguments are passed.
            If ep_ProgName <> "" Then
                .FileName = ep_ProgName
                .Arguments = ep_ProgParas
            Else
                .FileName = ep_ProgParas
            End If

            .WorkingDirectory = ep_WorkDir
            .WindowStyle = ep_WinMode
            ' Shows the Windows error dialog when the file cannot be started.
            .ErrorDialog = True

        End With

        ' Cleared first, so a failed start leaves no earlier process behind.
        prc = Nothing
        prc = System.Diagnostics.Process.Start(p)
        Dim prcStarted As System.Diagnostics.Process = prc

        If Err.Number <> 0 Then
            ep_Error = True
            If prc IsNot Nothing Then
                ep_ErrorNum = prc.ExitCode
            Else
                ep_ErrorNum = Err.Number
            End If
            gobjLogger.Info("EP: Process not started: " & Err.Description)
        Else
            gobjLogger.Info("EP: Process started successfully...")
            ' With no process object (the file went to a program already running) there is
            ' nothing to wait for.
            If WaitForExit And prcStarted IsNot Nothing Then
                gobjLogger.Info("EP: WaitForExit...")
                ' Polls instead of blocking, so the message loop keeps running and the UI stays
                ' responsive. Event handlers can run during the wait, including one that calls
                ' ExecProg again and replaces prc; the loop polls this call's own process. The 5 ms
                ' sleep stops the loop from keeping a core busy.
                Do Until prcStarted.HasExited
                    DoEvents()
                    System.Threading.Thread.Sleep(5)
                Loop
            End If
            DoEvents()
            p = Nothing

        End If

    End Sub

End Class
