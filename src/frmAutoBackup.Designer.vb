<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAutoBackup
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAutoBackup))
        Me.obRunNum = New System.Windows.Forms.RadioButton()
        Me.obDateBehind = New System.Windows.Forms.RadioButton()
        Me.lblFilenameSample = New System.Windows.Forms.Label()
        Me.obDateInFront = New System.Windows.Forms.RadioButton()
        Me.obNoAdditions = New System.Windows.Forms.RadioButton()
        Me.cbDelPrevBackups = New System.Windows.Forms.CheckBox()
        Me.cbExclNormalDot = New System.Windows.Forms.CheckBox()
        Me.cbConfirm = New System.Windows.Forms.CheckBox()
        Me.cbSound = New System.Windows.Forms.CheckBox()
        Me.btnOpenFolder = New System.Windows.Forms.Button()
        Me.btnChooseFolder = New System.Windows.Forms.Button()
        Me.btnInfo = New System.Windows.Forms.Button()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.btnLicense = New System.Windows.Forms.Button()
        Me.btnDone = New System.Windows.Forms.Button()
        Me.picLogo = New System.Windows.Forms.PictureBox()
        Me.grpMisc = New System.Windows.Forms.GroupBox()
        Me.cbSmallIcons = New System.Windows.Forms.CheckBox()
        Me.grpStatus = New System.Windows.Forms.GroupBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblStatusTXT = New System.Windows.Forms.Label()
        Me.btnSwitchStatus = New System.Windows.Forms.Button()
        Me.ttForm = New System.Windows.Forms.ToolTip(Me.components)
        Me.grpFolder = New System.Windows.Forms.GroupBox()
        Me.obDropBox = New System.Windows.Forms.RadioButton()
        Me.lblFolder = New QuaveNia.BorderedLabel()
        Me.obLocalFolder = New System.Windows.Forms.RadioButton()
        Me.obGDrive = New System.Windows.Forms.RadioButton()
        Me.obOneDrive = New System.Windows.Forms.RadioButton()
        Me.regMain = New System.Windows.Forms.TabControl()
        Me.pgMain = New System.Windows.Forms.TabPage()
        Me.grpFilenameOptions = New System.Windows.Forms.GroupBox()
        Me.grpBackupOptions = New System.Windows.Forms.GroupBox()
        Me.pgOptions = New System.Windows.Forms.TabPage()
        Me.ucCommOptions = New QuaveNia.ucCommonOptions()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpMisc.SuspendLayout()
        Me.grpStatus.SuspendLayout()
        Me.grpFolder.SuspendLayout()
        Me.regMain.SuspendLayout()
        Me.pgMain.SuspendLayout()
        Me.grpFilenameOptions.SuspendLayout()
        Me.grpBackupOptions.SuspendLayout()
        Me.pgOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'obRunNum
        '
        resources.ApplyResources(Me.obRunNum, "obRunNum")
        Me.obRunNum.Name = "obRunNum"
        Me.obRunNum.Tag = "4"
        Me.ttForm.SetToolTip(Me.obRunNum, resources.GetString("obRunNum.ToolTip"))
        '
        'obDateBehind
        '
        resources.ApplyResources(Me.obDateBehind, "obDateBehind")
        Me.obDateBehind.Name = "obDateBehind"
        Me.obDateBehind.Tag = "3"
        Me.ttForm.SetToolTip(Me.obDateBehind, resources.GetString("obDateBehind.ToolTip"))
        '
        'lblFilenameSample
        '
        resources.ApplyResources(Me.lblFilenameSample, "lblFilenameSample")
        Me.lblFilenameSample.ForeColor = System.Drawing.Color.Gray
        Me.lblFilenameSample.Name = "lblFilenameSample"
        Me.ttForm.SetToolTip(Me.lblFilenameSample, resources.GetString("lblFilenameSample.ToolTip"))
        '
        'obDateInFront
        '
        resources.ApplyResources(Me.obDateInFront, "obDateInFront")
        Me.obDateInFront.Name = "obDateInFront"
        Me.obDateInFront.Tag = "2"
        Me.ttForm.SetToolTip(Me.obDateInFront, resources.GetString("obDateInFront.ToolTip"))
        '
        'obNoAdditions
        '
        resources.ApplyResources(Me.obNoAdditions, "obNoAdditions")
        Me.obNoAdditions.Name = "obNoAdditions"
        Me.obNoAdditions.Tag = "1"
        Me.ttForm.SetToolTip(Me.obNoAdditions, resources.GetString("obNoAdditions.ToolTip"))
        '
        'cbDelPrevBackups
        '
        resources.ApplyResources(Me.cbDelPrevBackups, "cbDelPrevBackups")
        Me.cbDelPrevBackups.Name = "cbDelPrevBackups"
        Me.ttForm.SetToolTip(Me.cbDelPrevBackups, resources.GetString("cbDelPrevBackups.ToolTip"))
        '
        'cbExclNormalDot
        '
        resources.ApplyResources(Me.cbExclNormalDot, "cbExclNormalDot")
        Me.cbExclNormalDot.Name = "cbExclNormalDot"
        Me.ttForm.SetToolTip(Me.cbExclNormalDot, resources.GetString("cbExclNormalDot.ToolTip"))
        '
        'cbConfirm
        '
        resources.ApplyResources(Me.cbConfirm, "cbConfirm")
        Me.cbConfirm.Name = "cbConfirm"
        Me.ttForm.SetToolTip(Me.cbConfirm, resources.GetString("cbConfirm.ToolTip"))
        '
        'cbSound
        '
        resources.ApplyResources(Me.cbSound, "cbSound")
        Me.cbSound.Name = "cbSound"
        Me.ttForm.SetToolTip(Me.cbSound, resources.GetString("cbSound.ToolTip"))
        '
        'btnOpenFolder
        '
        resources.ApplyResources(Me.btnOpenFolder, "btnOpenFolder")
        Me.btnOpenFolder.Image = My.Resources.Resources.OpenBackupFolder_16
        Me.btnOpenFolder.Name = "btnOpenFolder"
        Me.btnOpenFolder.Tag = ""
        Me.ttForm.SetToolTip(Me.btnOpenFolder, resources.GetString("btnOpenFolder.ToolTip"))
        '
        'btnChooseFolder
        '
        resources.ApplyResources(Me.btnChooseFolder, "btnChooseFolder")
        Me.btnChooseFolder.Image = My.Resources.Resources.ChooseFolder_16
        Me.btnChooseFolder.Name = "btnChooseFolder"
        Me.btnChooseFolder.Tag = ""
        Me.ttForm.SetToolTip(Me.btnChooseFolder, resources.GetString("btnChooseFolder.ToolTip"))
        '
        'btnInfo
        '
        resources.ApplyResources(Me.btnInfo, "btnInfo")
        Me.btnInfo.Image = My.Resources.Resources.Info_16
        Me.btnInfo.Name = "btnInfo"
        Me.ttForm.SetToolTip(Me.btnInfo, resources.GetString("btnInfo.ToolTip"))
        '
        'btnHelp
        '
        resources.ApplyResources(Me.btnHelp, "btnHelp")
        Me.btnHelp.Image = My.Resources.Resources.Help_16
        Me.btnHelp.Name = "btnHelp"
        Me.ttForm.SetToolTip(Me.btnHelp, resources.GetString("btnHelp.ToolTip"))
        '
        'btnLicense
        '
        resources.ApplyResources(Me.btnLicense, "btnLicense")
        Me.btnLicense.Image = My.Resources.Resources.License_16
        Me.btnLicense.Name = "btnLicense"
        Me.ttForm.SetToolTip(Me.btnLicense, resources.GetString("btnLicense.ToolTip"))
        '
        'btnDone
        '
        resources.ApplyResources(Me.btnDone, "btnDone")
        Me.btnDone.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnDone.Name = "btnDone"
        Me.ttForm.SetToolTip(Me.btnDone, resources.GetString("btnDone.ToolTip"))
        '
        'picLogo
        '
        resources.ApplyResources(Me.picLogo, "picLogo")
        Me.picLogo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picLogo.Image = My.Resources.Resources.OBVATOLogo
        Me.picLogo.Name = "picLogo"
        Me.picLogo.TabStop = False
        Me.picLogo.Tag = ""
        Me.ttForm.SetToolTip(Me.picLogo, resources.GetString("picLogo.ToolTip"))
        '
        'grpMisc
        '
        resources.ApplyResources(Me.grpMisc, "grpMisc")
        Me.grpMisc.Controls.Add(Me.cbSmallIcons)
        Me.grpMisc.Name = "grpMisc"
        Me.grpMisc.TabStop = False
        Me.ttForm.SetToolTip(Me.grpMisc, resources.GetString("grpMisc.ToolTip"))
        '
        'cbSmallIcons
        '
        resources.ApplyResources(Me.cbSmallIcons, "cbSmallIcons")
        Me.cbSmallIcons.Name = "cbSmallIcons"
        Me.ttForm.SetToolTip(Me.cbSmallIcons, resources.GetString("cbSmallIcons.ToolTip"))
        '
        'grpStatus
        '
        resources.ApplyResources(Me.grpStatus, "grpStatus")
        Me.grpStatus.Controls.Add(Me.lblStatus)
        Me.grpStatus.Controls.Add(Me.lblStatusTXT)
        Me.grpStatus.Controls.Add(Me.btnSwitchStatus)
        Me.grpStatus.Name = "grpStatus"
        Me.grpStatus.TabStop = False
        Me.ttForm.SetToolTip(Me.grpStatus, resources.GetString("grpStatus.ToolTip"))
        '
        'lblStatus
        '
        resources.ApplyResources(Me.lblStatus, "lblStatus")
        Me.lblStatus.Name = "lblStatus"
        Me.ttForm.SetToolTip(Me.lblStatus, resources.GetString("lblStatus.ToolTip"))
        '
        'lblStatusTXT
        '
        resources.ApplyResources(Me.lblStatusTXT, "lblStatusTXT")
        Me.lblStatusTXT.Name = "lblStatusTXT"
        Me.ttForm.SetToolTip(Me.lblStatusTXT, resources.GetString("lblStatusTXT.ToolTip"))
        '
        'btnSwitchStatus
        '
        resources.ApplyResources(Me.btnSwitchStatus, "btnSwitchStatus")
        Me.btnSwitchStatus.Image = My.Resources.Resources.Toggle_ON_32
        Me.btnSwitchStatus.Name = "btnSwitchStatus"
        Me.ttForm.SetToolTip(Me.btnSwitchStatus, resources.GetString("btnSwitchStatus.ToolTip"))
        '
        'grpFolder
        '
        resources.ApplyResources(Me.grpFolder, "grpFolder")
        Me.grpFolder.Controls.Add(Me.obDropBox)
        Me.grpFolder.Controls.Add(Me.lblFolder)
        Me.grpFolder.Controls.Add(Me.obLocalFolder)
        Me.grpFolder.Controls.Add(Me.obGDrive)
        Me.grpFolder.Controls.Add(Me.obOneDrive)
        Me.grpFolder.Controls.Add(Me.btnOpenFolder)
        Me.grpFolder.Controls.Add(Me.btnChooseFolder)
        Me.grpFolder.Name = "grpFolder"
        Me.grpFolder.TabStop = False
        Me.ttForm.SetToolTip(Me.grpFolder, resources.GetString("grpFolder.ToolTip"))
        '
        'obDropBox
        '
        resources.ApplyResources(Me.obDropBox, "obDropBox")
        Me.obDropBox.Name = "obDropBox"
        Me.ttForm.SetToolTip(Me.obDropBox, resources.GetString("obDropBox.ToolTip"))
        Me.obDropBox.UseVisualStyleBackColor = True
        '
        'lblFolder
        '
        resources.ApplyResources(Me.lblFolder, "lblFolder")
        Me.lblFolder.BackColor = System.Drawing.Color.Transparent
        Me.lblFolder.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblFolder.ForeColor = System.Drawing.Color.Blue
        Me.lblFolder.Name = "lblFolder"
        Me.ttForm.SetToolTip(Me.lblFolder, resources.GetString("lblFolder.ToolTip"))
        Me.lblFolder.UseForegroundColor = True
        '
        'obLocalFolder
        '
        resources.ApplyResources(Me.obLocalFolder, "obLocalFolder")
        Me.obLocalFolder.Checked = True
        Me.obLocalFolder.Image = My.Resources.Resources.LocalFolder
        Me.obLocalFolder.Name = "obLocalFolder"
        Me.obLocalFolder.TabStop = True
        Me.ttForm.SetToolTip(Me.obLocalFolder, resources.GetString("obLocalFolder.ToolTip"))
        Me.obLocalFolder.UseVisualStyleBackColor = True
        '
        'obGDrive
        '
        resources.ApplyResources(Me.obGDrive, "obGDrive")
        Me.obGDrive.Name = "obGDrive"
        Me.ttForm.SetToolTip(Me.obGDrive, resources.GetString("obGDrive.ToolTip"))
        Me.obGDrive.UseVisualStyleBackColor = True
        '
        'obOneDrive
        '
        resources.ApplyResources(Me.obOneDrive, "obOneDrive")
        Me.obOneDrive.Name = "obOneDrive"
        Me.ttForm.SetToolTip(Me.obOneDrive, resources.GetString("obOneDrive.ToolTip"))
        Me.obOneDrive.UseVisualStyleBackColor = True
        '
        'regMain
        '
        resources.ApplyResources(Me.regMain, "regMain")
        Me.regMain.Controls.Add(Me.pgMain)
        Me.regMain.Controls.Add(Me.pgOptions)
        Me.regMain.Name = "regMain"
        Me.regMain.SelectedIndex = 0
        Me.ttForm.SetToolTip(Me.regMain, resources.GetString("regMain.ToolTip"))
        '
        'pgMain
        '
        resources.ApplyResources(Me.pgMain, "pgMain")
        Me.pgMain.Controls.Add(Me.grpFilenameOptions)
        Me.pgMain.Controls.Add(Me.grpBackupOptions)
        Me.pgMain.Controls.Add(Me.grpFolder)
        Me.pgMain.Name = "pgMain"
        Me.ttForm.SetToolTip(Me.pgMain, resources.GetString("pgMain.ToolTip"))
        Me.pgMain.UseVisualStyleBackColor = True
        '
        'grpFilenameOptions
        '
        resources.ApplyResources(Me.grpFilenameOptions, "grpFilenameOptions")
        Me.grpFilenameOptions.Controls.Add(Me.obRunNum)
        Me.grpFilenameOptions.Controls.Add(Me.obNoAdditions)
        Me.grpFilenameOptions.Controls.Add(Me.obDateBehind)
        Me.grpFilenameOptions.Controls.Add(Me.obDateInFront)
        Me.grpFilenameOptions.Controls.Add(Me.lblFilenameSample)
        Me.grpFilenameOptions.Name = "grpFilenameOptions"
        Me.grpFilenameOptions.TabStop = False
        Me.ttForm.SetToolTip(Me.grpFilenameOptions, resources.GetString("grpFilenameOptions.ToolTip"))
        '
        'grpBackupOptions
        '
        resources.ApplyResources(Me.grpBackupOptions, "grpBackupOptions")
        Me.grpBackupOptions.Controls.Add(Me.cbSound)
        Me.grpBackupOptions.Controls.Add(Me.cbConfirm)
        Me.grpBackupOptions.Controls.Add(Me.cbExclNormalDot)
        Me.grpBackupOptions.Controls.Add(Me.cbDelPrevBackups)
        Me.grpBackupOptions.Name = "grpBackupOptions"
        Me.grpBackupOptions.TabStop = False
        Me.ttForm.SetToolTip(Me.grpBackupOptions, resources.GetString("grpBackupOptions.ToolTip"))
        '
        'pgOptions
        '
        resources.ApplyResources(Me.pgOptions, "pgOptions")
        Me.pgOptions.Controls.Add(Me.grpMisc)
        Me.pgOptions.Controls.Add(Me.grpStatus)
        Me.pgOptions.Controls.Add(Me.ucCommOptions)
        Me.pgOptions.Name = "pgOptions"
        Me.ttForm.SetToolTip(Me.pgOptions, resources.GetString("pgOptions.ToolTip"))
        Me.pgOptions.UseVisualStyleBackColor = True
        '
        'ucCommOptions
        '
        resources.ApplyResources(Me.ucCommOptions, "ucCommOptions")
        Me.ucCommOptions.ArrangeVertically = False
        Me.ucCommOptions.BackColor = System.Drawing.Color.Transparent
        Me.ucCommOptions.HideLanguageSettings = False
        Me.ucCommOptions.Name = "ucCommOptions"
        Me.ttForm.SetToolTip(Me.ucCommOptions, resources.GetString("ucCommOptions.ToolTip"))
        '
        'frmAutoBackup
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnDone
        Me.Controls.Add(Me.btnInfo)
        Me.Controls.Add(Me.regMain)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnLicense)
        Me.Controls.Add(Me.picLogo)
        Me.Controls.Add(Me.btnDone)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAutoBackup"
        Me.ShowIcon = False
        Me.ttForm.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpMisc.ResumeLayout(False)
        Me.grpMisc.PerformLayout()
        Me.grpStatus.ResumeLayout(False)
        Me.grpFolder.ResumeLayout(False)
        Me.grpFolder.PerformLayout()
        Me.regMain.ResumeLayout(False)
        Me.pgMain.ResumeLayout(False)
        Me.pgMain.PerformLayout()
        Me.grpFilenameOptions.ResumeLayout(False)
        Me.grpFilenameOptions.PerformLayout()
        Me.grpBackupOptions.ResumeLayout(False)
        Me.grpBackupOptions.PerformLayout()
        Me.pgOptions.ResumeLayout(False)
        Me.pgOptions.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ttForm As System.Windows.Forms.ToolTip
    Friend WithEvents ucCommOptions As QuaveNia.ucCommonOptions
    Friend WithEvents btnInfo As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents btnLicense As System.Windows.Forms.Button
    Friend WithEvents btnDone As System.Windows.Forms.Button
    Friend WithEvents picLogo As System.Windows.Forms.PictureBox
    Friend WithEvents btnChooseFolder As System.Windows.Forms.Button
    Friend WithEvents btnOpenFolder As System.Windows.Forms.Button
    Friend WithEvents cbConfirm As System.Windows.Forms.CheckBox
    Friend WithEvents cbSound As System.Windows.Forms.CheckBox
    Friend WithEvents grpStatus As System.Windows.Forms.GroupBox
    Friend WithEvents btnSwitchStatus As System.Windows.Forms.Button
    Friend WithEvents lblStatusTXT As System.Windows.Forms.Label
    Friend WithEvents lblFilenameSample As System.Windows.Forms.Label
    Friend WithEvents cbExclNormalDot As System.Windows.Forms.CheckBox
    Friend WithEvents grpMisc As System.Windows.Forms.GroupBox
    Friend WithEvents cbSmallIcons As System.Windows.Forms.CheckBox
    Friend WithEvents cbDelPrevBackups As System.Windows.Forms.CheckBox
    Friend WithEvents obRunNum As System.Windows.Forms.RadioButton
    Friend WithEvents obDateBehind As System.Windows.Forms.RadioButton
    Friend WithEvents obDateInFront As System.Windows.Forms.RadioButton
    Friend WithEvents obNoAdditions As System.Windows.Forms.RadioButton
    Friend WithEvents regMain As System.Windows.Forms.TabControl
    Friend WithEvents pgMain As System.Windows.Forms.TabPage
    Friend WithEvents pgOptions As System.Windows.Forms.TabPage
    Friend WithEvents obDropBox As System.Windows.Forms.RadioButton
    Friend WithEvents obGDrive As System.Windows.Forms.RadioButton
    Friend WithEvents obOneDrive As System.Windows.Forms.RadioButton
    Friend WithEvents obLocalFolder As System.Windows.Forms.RadioButton
    Friend WithEvents lblFolder As QuaveNia.BorderedLabel
    Friend WithEvents grpFilenameOptions As System.Windows.Forms.GroupBox
    Friend WithEvents grpBackupOptions As System.Windows.Forms.GroupBox
    Friend WithEvents grpFolder As System.Windows.Forms.GroupBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
End Class
