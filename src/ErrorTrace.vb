Imports QuaveNia

Namespace Global.OBVATOTrace

    Public Module ErrorTrace

        ''' <summary>
        ''' Logs the error and, unless bLogOnly, shows it in a message box (title "" = txtTitel).
        ''' </summary>
        Public Sub MsgBoxError(strMessage As String, strTitle As String, strDetails As String, bLogOnly As Boolean)
            gobjLogger.Error("! " & strMessage & IIf(strDetails = "", "", " (" & strDetails & ")"))
            If Not bLogOnly Then MsgBoxEx(strMessage, Nothing, eIcons.vbStop, 1, 1, False, strTitle, "", strDetails, -1, -1, 0, Nothing, False, False, False)
        End Sub

    End Module

End Namespace
