''' <summary>
''' Holds the add-in's shared licence state (the licence record, the edition flags, the checker's
''' timer flags and the checker object) and decides from it whether the add-in may go on.
''' InitLICChecker makes the free edition the current licence for one user and creates the checker.
''' ResetLICChecker stops the checker and drops it. CheckLicenses consults that checker while it
''' exists and shows the licence dialog when it must stop. LICEditionText turns the edition flags
''' into a caption for logs and dialogs.
''' </summary>
Public Module modALLLicense

    Public Structure tLICInfos
        Public strSerNum As String
        Public strCreationTime As String
        Public strMaintenanceEnd As String
        Public intLicType As Integer        ' -1 = ungültig / invalid, sonst Anzahl Benutzer / else number of users
    End Structure
    ''' <summary>
    ''' The one shared licence record. Because it is a Structure field, the With block in
    ''' InitLICChecker changes this field in place.
    ''' </summary>
    Public LICInfos As tLICInfos

    ' Editionen / editions
    Public GratisVers As Boolean
    Public LightVers As Boolean
    Public DemoVers As Boolean
    Public EnterpriseVers As Boolean
    Public DevVers As Boolean
    Public IndivVers As Boolean

    ' Timer des Lizenzprüfers / licence checker's timer
    Public NoTimerCheck As Boolean
    Public NoTimerSend As Boolean

    Public gobjLICChecker As clsLICCheck

    ''' <summary>
    ''' No licence record exists: the add-in runs as the free edition for one user.
    ''' </summary>
    Public Sub InitLICChecker()
        ' No other edition flag is cleared here. This still yields the free edition because
        ' LICEditionText tests GratisVers first.
        GratisVers = True
        With LICInfos
            .strSerNum = txtProdCodeSingle
            .intLicType = 1
        End With
        gobjLICChecker = New clsLICCheck
        gobjLICChecker.LICCheckerStopped = False
        gobjLogger.Info("InitLICChecker: " & LICEditionText())
    End Sub

    Public Sub ResetLICChecker()
        If gobjLICChecker Is Nothing Then Exit Sub
        ' The checker gets its stop flag before the module lets go of it. A second call finds
        ' Nothing and returns at once.
        gobjLICChecker.LICCheckerStopped = True
        gobjLICChecker = Nothing
    End Sub

    ''' <summary>
    ''' True = stop: invalid licence or more users than licensed; the licence dialog tells why.
    ''' </summary>
    Public Function CheckLicenses() As Boolean
        Dim bTooFew As Boolean = False
        ' With no checker (before InitLICChecker or after ResetLICChecker), bTooFew stays False
        ' and only intLicType decides.
        If Not gobjLICChecker Is Nothing Then bTooFew = gobjLICChecker.TooFewLICs
        ' For example, intLicType 1 with enough licences returns False. intLicType -1, or a
        ' checker reporting too few, falls through to the dialog and returns True.
        If LICInfos.intLicType <> -1 And Not bTooFew Then Return False
        gobjLogger.Info("CheckLicenses: " & IIf(bTooFew, "too few licences", "invalid licence"))
        ' A Nothing owner casts to a Nothing IWin32Window, and ShowDialog then uses the active
        ' window as owner.
        ShowLICDialog(Nothing, True)
        Return True
    End Function

    Public Sub ShowLICDialog(objOwner As Object, bWarning As Boolean)
        frmLICCheck.bWarning = bWarning
        frmLICCheck.UpdateDialog()
        frmLICCheck.ShowDialog(CType(objOwner, IWin32Window))
        ' Setting the default form instance to Nothing disposes it. The next call therefore builds
        ' a new dialog and applies bWarning and UpdateDialog to it afresh.
        frmLICCheck = Nothing
    End Sub

    Public Function LICEditionText() As String
        ' Every language other than German gets the English captions.
        Dim bDE As Boolean = (CurrLang = eLanguage.German)
        If GratisVers Then Return IIf(bDE, "Gratis-Version", "Free edition")
        If LightVers Then Return IIf(bDE, "Light-Version", "Light edition")
        If DemoVers Then Return IIf(bDE, "Demo-Version", "Demo edition")
        If EnterpriseVers Then Return IIf(bDE, "Enterprise-Version", "Enterprise edition")
        If DevVers Then Return IIf(bDE, "Entwickler-Version", "Developer edition")
        If IndivVers Then Return IIf(bDE, "Individual-Version", "Individual edition")
        ' The flags are tested in a fixed order, so the first true one wins. For example,
        ' GratisVers and DevVers both True give "Free edition", and no flag set gives the full
        ' edition.
        Return IIf(bDE, "Vollversion", "Full edition")
    End Function

End Module
