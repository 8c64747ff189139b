Imports System.IO

Namespace Global.SmartTools.Logging

    ''' <summary>
    ''' Appends time-stamped lines to a log file. Debug writes only at level Debug, Info at Debug or
    ''' Info, Error always. Thread-safe; a failing write is dropped so logging never breaks the caller.
    ''' </summary>
    Public Class Logger

        Public Enum LoggingLevel
            Debug = 0
            Info = 1
            eExceptions = 2
        End Enum

        Private ReadOnly m_strFile As String
        Private ReadOnly m_Level As LoggingLevel
        Private Shared ReadOnly objLock As New Object

        Public Sub New(strFile As String, Level As LoggingLevel)
            m_strFile = strFile
            m_Level = Level
        End Sub

        Public Sub Debug(strMsg As String)
            If m_Level = LoggingLevel.Debug Then WriteLine("DEBUG", strMsg)
        End Sub

        Public Sub Info(strMsg As String)
            If m_Level <= LoggingLevel.Info Then WriteLine("INFO ", strMsg)
        End Sub

        Public Sub [Error](strMsg As String)
            WriteLine("ERROR", strMsg)
        End Sub

        Public Sub [Error](strMsg As String, ex As Exception)
            WriteLine("ERROR", strMsg & ex.ToString)
        End Sub

        Private Sub WriteLine(strKind As String, strMsg As String)
            Try
                SyncLock objLock
                    File.AppendAllText(m_strFile, Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & " [" & Threading.Thread.CurrentThread.ManagedThreadId & "] " & strKind & " " & strMsg & Environment.NewLine)
                End SyncLock
            Catch
            End Try
        End Sub

    End Class

End Namespace
