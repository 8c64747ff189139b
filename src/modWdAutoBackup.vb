' Holds the Word-specific names and constants of the add-in: the registry application and section
' names, product codes, window and toolbar captions and a version string, next to the Word
' application reference. txtTitel, for instance, is the caption of the numbering warning shown by
' the shared backup module.
Imports AddinExpress.MSO
Module modWdAutoBackup

    Public gstrAppName As String = "Word"

    Public gobjWord As Microsoft.Office.Interop.Word.Application

    Public Const txtApp = "SmartTools"
    Public Const txtSect = "WdAutoBackup"

    Public Const txtCommSect = "WdAutoBackup"

    Public Const txtTitel_0 = "SmartTools AutoBackup"
    Public Const txtTitel_1 = "SmartTools AutoBackup"
    Public txtTitel As String

    Public Const txtProgName_0 = "AutoBackup"
    Public Const txtProgName_1 = "AutoBackup"
    Public txtProgName As String

    Public Const txtCmdBar_0 As String = "SmartTools AutoBackup"
    Public Const txtCmdBar_1 As String = "SmartTools AutoBackup"
    Public txtCmdBar As String

    Public Const txtProdCodeSingle As String = "wd-autobackup"
    Public Const txtProdCodeNet As String = "wd-autobackup-net"
    Public Const txtProdCodePro As String = "wd-autobackup-pro"

    Public Const txtProdCodeUpd As String = "wd-autobackup-upd"

    Public txtVers As String = "v" & System.Reflection.Assembly.GetExecutingAssembly().GetName.Version.Major.ToString & "." & System.Reflection.Assembly.GetExecutingAssembly().GetName.Version.Minor.ToString & "." & System.Reflection.Assembly.GetExecutingAssembly().GetName.Version.Build.ToString

    Public Const txtMailSlotID = "WdAutoBackup_61"

    Public Const LOGFile = "ErrorLOG.txt"
    Public Const DATFile = ""
    Public DOCFile As String
    Public Const DOCVarName = "PTSUPBTUA"
    Public Const HasProVers = False
    Public Const IsMultiLanguage = True
    Public Const AppNameInTitle = True

End Module
