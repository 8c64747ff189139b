Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Windows.Forms
Imports AddinExpress.MSO
Imports System.Runtime.InteropServices
Imports AddinExpress

<ProgId("OBVATO_AutoBackup.AddinModule")> _
<Guid("8263AA5B-21D5-4782-A047-3E4C1B269C89")> _
Public Partial Class AddinModule
	Inherits ADXAddinModule

	Friend WithEvents adxOBVATOMenu As AddinExpress.MSO.ADXMainMenu
	Friend WithEvents adxPopupOBVATO As AddinExpress.MSO.ADXCommandBarPopup
	Friend WithEvents adxPopupAutoBackup As AddinExpress.MSO.ADXCommandBarPopup
	Friend WithEvents mbtnRunAddIn As AddinExpress.MSO.ADXCommandBarButton
	Friend WithEvents mbtnOpenFolder As AddinExpress.MSO.ADXCommandBarButton
	Friend WithEvents adxOBVATORibbonTab As AddinExpress.MSO.ADXRibbonTab
	Friend WithEvents adxOBVATORibbonGroup As AddinExpress.MSO.ADXRibbonGroup
	Friend WithEvents rbtnOpenFolder As AddinExpress.MSO.ADXRibbonButton
	Friend WithEvents adxWordEvents As AddinExpress.MSO.ADXWordAppEvents
	Friend WithEvents bgwInitLICChecker As System.ComponentModel.BackgroundWorker
	Friend WithEvents rbtnOnOff As AddinExpress.MSO.ADXRibbonButton
	Friend WithEvents sbtnOptions As AddinExpress.MSO.ADXRibbonSplitButton
	Friend WithEvents rmnuOptions As AddinExpress.MSO.ADXRibbonMenu
	Friend WithEvents rbtnInfo As AddinExpress.MSO.ADXRibbonButton
	Friend WithEvents rbtnHelp As AddinExpress.MSO.ADXRibbonButton
	Friend WithEvents rbtnOptions As AddinExpress.MSO.ADXRibbonButton
	Friend WithEvents rSep1 As AddinExpress.MSO.ADXRibbonMenuSeparator
    Private WithEvents rcQuit As AddinExpress.MSO.ADXRibbonCommand
    Private WithEvents adxBackstageViewSave As AddinExpress.MSO.ADXBackstageView
    Friend WithEvents adxBackStageTabSave As AddinExpress.MSO.ADXBackstageTab

    'NOTE: The following procedure is required by the Component Designer
	'It can be modified using the Component Designer.  
	'Do not modify it using the code editor.
	Private components As IContainer

	Private Sub InitializeComponent()
		components = New System.ComponentModel.Container()

        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddinModule))
        Me.adxOBVATORibbonTab = New AddinExpress.MSO.ADXRibbonTab(Me.components)
        Me.adxOBVATOMenu = New AddinExpress.MSO.ADXMainMenu(Me.components)
        Me.adxWordEvents = New AddinExpress.MSO.ADXWordAppEvents(Me.components)
        Me.bgwInitLICChecker = New System.ComponentModel.BackgroundWorker()
        Me.rcQuit = New AddinExpress.MSO.ADXRibbonCommand(Me.components)
        Me.adxBackstageViewSave = New AddinExpress.MSO.ADXBackstageView(Me.components)
        Me.adxOBVATORibbonGroup = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
        Me.rbtnOpenFolder = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnOnOff = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.sbtnOptions = New AddinExpress.MSO.ADXRibbonSplitButton(Me.components)
        Me.rmnuOptions = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.rbtnInfo = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnHelp = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rSep1 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.rbtnOptions = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.adxPopupOBVATO = New AddinExpress.MSO.ADXCommandBarPopup(Me.components)
        Me.adxPopupAutoBackup = New AddinExpress.MSO.ADXCommandBarPopup(Me.components)
        Me.mbtnOpenFolder = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.mbtnRunAddIn = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.adxBackStageTabSave = New AddinExpress.MSO.ADXBackstageTab(Me.components)
        '
        'adxOBVATORibbonTab
        '
        resources.ApplyResources(Me.adxOBVATORibbonTab, "adxOBVATORibbonTab")
        Me.adxOBVATORibbonTab.Controls.Add(Me.adxOBVATORibbonGroup)
        Me.adxOBVATORibbonTab.Id = "SmartTools"
        Me.adxOBVATORibbonTab.Ribbons = AddinExpress.MSO.ADXRibbons.msrWordDocument
        Me.adxOBVATORibbonTab.Shared = True
        '
        'adxOBVATOMenu
        '
        resources.ApplyResources(Me.adxOBVATOMenu, "adxOBVATOMenu")
        Me.adxOBVATOMenu.CommandBarTag = "91968e80-cddb-4315-bc5a-90a50c5dafda"
        Me.adxOBVATOMenu.Controls.Add(Me.adxPopupOBVATO)
        Me.adxOBVATOMenu.SupportedApp = AddinExpress.MSO.ADXOfficeHostApp.ohaWord
        Me.adxOBVATOMenu.SupportedApps = AddinExpress.MSO.ADXOfficeHostApp.ohaWord
        Me.adxOBVATOMenu.Temporary = True
        Me.adxOBVATOMenu.UpdateCounter = 31
        '
        'rcQuit
        '
        Me.rcQuit.Id = "rcQuit"
        Me.rcQuit.IdMso = "FileExit"
        Me.rcQuit.Ribbons = AddinExpress.MSO.ADXRibbons.msrWordDocument
        '
        'adxBackstageViewSave
        '
        Me.adxBackstageViewSave.Controls.Add(Me.adxBackStageTabSave)
        Me.adxBackstageViewSave.Id = "bvWord"
        Me.adxBackstageViewSave.Ribbons = AddinExpress.MSO.ADXRibbons.msrWordDocument
        '
        'adxOBVATORibbonGroup
        '
        resources.ApplyResources(Me.adxOBVATORibbonGroup, "adxOBVATORibbonGroup")
        Me.adxOBVATORibbonGroup.Controls.Add(Me.rbtnOpenFolder)
        Me.adxOBVATORibbonGroup.Controls.Add(Me.rbtnOnOff)
        Me.adxOBVATORibbonGroup.Controls.Add(Me.sbtnOptions)
        Me.adxOBVATORibbonGroup.Id = "adxRibbonGroupAutoBackup"
        Me.adxOBVATORibbonGroup.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.adxOBVATORibbonGroup.Ribbons = AddinExpress.MSO.ADXRibbons.msrWordDocument
        Me.adxOBVATORibbonGroup.Shared = True
        '
        'rbtnOpenFolder
        '
        resources.ApplyResources(Me.rbtnOpenFolder, "rbtnOpenFolder")
        Me.rbtnOpenFolder.Glyph = Global.QuaveNia.My.Resources.Resources.OpenBackupFolder
        Me.rbtnOpenFolder.Id = "rbtnOpenFolder"
        Me.rbtnOpenFolder.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnOpenFolder.Ribbons = AddinExpress.MSO.ADXRibbons.msrWordDocument
        Me.rbtnOpenFolder.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        '
        'rbtnOnOff
        '
        resources.ApplyResources(Me.rbtnOnOff, "rbtnOnOff")
        Me.rbtnOnOff.Glyph = Global.QuaveNia.My.Resources.Resources.Toggle_ON
        Me.rbtnOnOff.Id = "rbtnOnOff"
        Me.rbtnOnOff.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnOnOff.Ribbons = AddinExpress.MSO.ADXRibbons.msrWordDocument
        Me.rbtnOnOff.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        '
        'sbtnOptions
        '
        resources.ApplyResources(Me.sbtnOptions, "sbtnOptions")
        Me.sbtnOptions.Controls.Add(Me.rmnuOptions)
        Me.sbtnOptions.Glyph = Global.QuaveNia.My.Resources.Resources.Options
        Me.sbtnOptions.Id = "sbtnOptions"
        Me.sbtnOptions.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.sbtnOptions.Ribbons = AddinExpress.MSO.ADXRibbons.msrWordDocument
        Me.sbtnOptions.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        '
        'rmnuOptions
        '
        resources.ApplyResources(Me.rmnuOptions, "rmnuOptions")
        Me.rmnuOptions.Controls.Add(Me.rbtnInfo)
        Me.rmnuOptions.Controls.Add(Me.rbtnHelp)
        Me.rmnuOptions.Controls.Add(Me.rSep1)
        Me.rmnuOptions.Controls.Add(Me.rbtnOptions)
        Me.rmnuOptions.Id = "rmnuOptions"
        Me.rmnuOptions.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rmnuOptions.Ribbons = AddinExpress.MSO.ADXRibbons.msrWordDocument
        Me.rmnuOptions.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        '
        'rbtnInfo
        '
        resources.ApplyResources(Me.rbtnInfo, "rbtnInfo")
        Me.rbtnInfo.Glyph = Global.QuaveNia.My.Resources.Resources.Info
        Me.rbtnInfo.Id = "rbtnInfo"
        Me.rbtnInfo.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnInfo.Ribbons = AddinExpress.MSO.ADXRibbons.msrWordDocument
        '
        'rbtnHelp
        '
        resources.ApplyResources(Me.rbtnHelp, "rbtnHelp")
        Me.rbtnHelp.Glyph = Global.QuaveNia.My.Resources.Resources.Help
        Me.rbtnHelp.Id = "rbtnHelp"
        Me.rbtnHelp.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnHelp.Ribbons = AddinExpress.MSO.ADXRibbons.msrWordDocument
        '
        'rSep1
        '
        Me.rSep1.Id = "rSep1"
        Me.rSep1.Ribbons = AddinExpress.MSO.ADXRibbons.msrWordDocument
        '
        'rbtnOptions
        '
        resources.ApplyResources(Me.rbtnOptions, "rbtnOptions")
        Me.rbtnOptions.Glyph = Global.QuaveNia.My.Resources.Resources.Options
        Me.rbtnOptions.Id = "rbtnOptions"
        Me.rbtnOptions.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnOptions.Ribbons = AddinExpress.MSO.ADXRibbons.msrWordDocument
        '
        'adxPopupOBVATO
        '
        Me.adxPopupOBVATO.BeforeID = 30010
        Me.adxPopupOBVATO.Controls.Add(Me.adxPopupAutoBackup)
        Me.adxPopupOBVATO.ControlTag = "aaaaaaaa-bbbb-cccc-dddd-eeeeeeeeeeee"
        Me.adxPopupOBVATO.Temporary = True
        Me.adxPopupOBVATO.UpdateCounter = 19
        '
        'adxPopupAutoBackup
        '
        Me.adxPopupAutoBackup.Controls.Add(Me.mbtnOpenFolder)
        Me.adxPopupAutoBackup.Controls.Add(Me.mbtnRunAddIn)
        Me.adxPopupAutoBackup.ControlTag = "06dd346b-5dca-4572-bd26-728d015fb0d6"
        Me.adxPopupAutoBackup.Temporary = True
        Me.adxPopupAutoBackup.UpdateCounter = 14
        '
        'mbtnOpenFolder
        '
        Me.mbtnOpenFolder.ControlTag = "431bc281-747e-4ca8-95de-f3ad9a206425"
        Me.mbtnOpenFolder.FaceID = 2937
        Me.mbtnOpenFolder.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.mbtnOpenFolder.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
        Me.mbtnOpenFolder.Temporary = True
        Me.mbtnOpenFolder.UpdateCounter = 34
        '
        'mbtnRunAddIn
        '
        Me.mbtnRunAddIn.ControlTag = "f670622d-bc6b-49fa-9bdf-2a5acee2b11a"
        Me.mbtnRunAddIn.FaceID = 222
        Me.mbtnRunAddIn.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.mbtnRunAddIn.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
        Me.mbtnRunAddIn.Temporary = True
        Me.mbtnRunAddIn.UpdateCounter = 51
        '
        'adxBackStageTabSave
        '
        Me.adxBackStageTabSave.Id = "adxBackStageTabSave"
        Me.adxBackStageTabSave.IdMso = "TabSave"
        Me.adxBackStageTabSave.Ribbons = AddinExpress.MSO.ADXRibbons.msrWordDocument
        '
        'AddinModule
        '
        resources.ApplyResources(Me, "$this")
        Me.Namespace = "SmartToolsAddIns"
        Me.SupportedApps = AddinExpress.MSO.ADXOfficeHostApp.ohaWord

    End Sub

	Public Overrides Function GetContainer() As IContainer
		If components Is Nothing Then 
			components = New Container()
		End If
		
		Return components
	End Function

	<ComRegisterFunction()> Public Shared Sub AddinRegister(ByVal t As Type)
		ADXAddinModule.ADXRegister(t)
	End Sub
	
	<ComUnregisterFunction()> Public Shared Sub AddinUnregister(ByVal t As Type)
		ADXAddinModule.ADXUnregister(t)
	End Sub

	Public Overrides Sub UninstallControls()
		MyBase.UninstallControls()	
    End Sub

End Class
