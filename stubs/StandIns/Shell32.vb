' Stand-in for the Windows Shell's COM library (Shell32), which can't be had here: just the path to a
' shortcut's target, which modALLAutoBackup.ResolveLink asks for. A shortcut here is a symbolic link; Windows
' separators in its folder are read as /.
Imports System.Runtime.InteropServices

Namespace Shell32

    Public Class Shell
        Public Function [NameSpace](vDir As Object) As Folder
            Return New Folder With {.strPath = vDir}
        End Function
    End Class

    Public Class Folder
        Friend strPath As String

        Public Function Items() As FolderItems
            Return New FolderItems With {.strPath = strPath}
        End Function
    End Class

    Public Class FolderItems
        Friend strPath As String

        Public Function Item(Optional index As Object = Nothing) As FolderItem
            Return New FolderItem With {.strFile = IO.Path.Combine(Replace(strPath, "\", "/"), index)}
        End Function
    End Class

    Public Class FolderItem
        Friend strFile As String

        <DllImport("libc", SetLastError:=True)>
        Private Shared Function readlink(path As String, buf As Byte(), size As IntPtr) As IntPtr
        End Function

        ''' <summary>Throws for anything that is not a shortcut.</summary>
        Public ReadOnly Property GetLink As ShellLinkObject
            Get
                Dim buf(4095) As Byte
                Dim intLen = readlink(strFile, buf, New IntPtr(buf.Length)).ToInt32
                If intLen < 0 Then Throw New COMException("Not a shortcut: " & strFile)
                Dim strTarget = Text.Encoding.UTF8.GetString(buf, 0, intLen)
                Return New ShellLinkObject With {.Path = IO.Path.Combine(IO.Path.GetDirectoryName(strFile), strTarget)}
            End Get
        End Property
    End Class

    Public Class ShellLinkObject
        Public Property Path As String
    End Class

End Namespace
