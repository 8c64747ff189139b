' Stand-in for the Windows Shell's COM library (Shell32), which can't be had here: just the path to a
' shortcut's target, which modALLAutoBackup.ResolveLink asks for. A shortcut here is a .lnk file whose text
' is its target's path; Windows separators in its folder are read as /.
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

        ''' <summary>Throws for anything that is not a shortcut.</summary>
        Public ReadOnly Property GetLink As ShellLinkObject
            Get
                If Not strFile.EndsWith(".lnk", StringComparison.OrdinalIgnoreCase) OrElse Not IO.File.Exists(strFile) Then Throw New COMException("Not a shortcut: " & strFile)
                Return New ShellLinkObject With {.Path = IO.Path.Combine(IO.Path.GetDirectoryName(strFile), IO.File.ReadAllText(strFile).Trim)}
            End Get
        End Property
    End Class

    Public Class ShellLinkObject
        Public Property Path As String
    End Class

End Namespace
