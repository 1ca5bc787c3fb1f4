<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.tmrStepper = New System.Windows.Forms.Timer(Me.components)
        Me.txtURL = New System.Windows.Forms.TextBox()
        Me.lblURLDesc = New System.Windows.Forms.Label()
        Me.gbxSettings = New System.Windows.Forms.GroupBox()
        Me.gbox_Options = New System.Windows.Forms.GroupBox()
        Me.chkOnlyGamesFromToday = New System.Windows.Forms.CheckBox()
        Me.lblTimeAdjust = New System.Windows.Forms.Label()
        Me.txtTimeAdj = New System.Windows.Forms.TextBox()
        Me.cbox_NameSRC = New System.Windows.Forms.ComboBox()
        Me.lblTeamNameSrc = New System.Windows.Forms.Label()
        Me.lblDelayDesc = New System.Windows.Forms.Label()
        Me.txtDelay = New System.Windows.Forms.TextBox()
        Me.chkShowPreGame = New System.Windows.Forms.CheckBox()
        Me.lblNumberGames = New System.Windows.Forms.Label()
        Me.txtGamesPerPage = New System.Windows.Forms.TextBox()
        Me.chkShowFinalGames = New System.Windows.Forms.CheckBox()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.btnStartStop = New System.Windows.Forms.Button()
        Me.btnClearURL = New System.Windows.Forms.Button()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.lblUsername = New System.Windows.Forms.Label()
        Me.txtUserName = New System.Windows.Forms.TextBox()
        Me.tmrGetXML = New System.Windows.Forms.Timer(Me.components)
        Me.lstStatus = New System.Windows.Forms.ListBox()
        Me._NotifyIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.tmrStart = New System.Windows.Forms.Timer(Me.components)
        Me.tbMain = New System.Windows.Forms.TabControl()
        Me.tbPgStatus = New System.Windows.Forms.TabPage()
        Me.tbPgExclude = New System.Windows.Forms.TabPage()
        Me.lblCurrExclusions = New System.Windows.Forms.Label()
        Me.lblCurrNames = New System.Windows.Forms.Label()
        Me.btnSaveExclusions = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnAdd2Exclude = New System.Windows.Forms.Button()
        Me.lstCurrentExclusions = New System.Windows.Forms.ListBox()
        Me.lstCurrentTeamNames = New System.Windows.Forms.ListBox()
        Me.tbPgReplace = New System.Windows.Forms.TabPage()
        Me.txtReplaceWith = New System.Windows.Forms.TextBox()
        Me.lblRep_ReplaceWith = New System.Windows.Forms.Label()
        Me.lblRep_CurrTeamName = New System.Windows.Forms.Label()
        Me.btnUpdateReplace = New System.Windows.Forms.Button()
        Me.btnRemoveReplace = New System.Windows.Forms.Button()
        Me.lstReplaceCurrNames = New System.Windows.Forms.ListBox()
        Me.btnClearLog = New System.Windows.Forms.Button()
        Me.gbxSettings.SuspendLayout()
        Me.gbox_Options.SuspendLayout()
        Me.tbMain.SuspendLayout()
        Me.tbPgStatus.SuspendLayout()
        Me.tbPgExclude.SuspendLayout()
        Me.tbPgReplace.SuspendLayout()
        Me.SuspendLayout()
        '
        'tmrStepper
        '
        '
        'txtURL
        '
        Me.txtURL.Location = New System.Drawing.Point(13, 33)
        Me.txtURL.Name = "txtURL"
        Me.txtURL.Size = New System.Drawing.Size(448, 20)
        Me.txtURL.TabIndex = 0
        Me.txtURL.Text = "http://stats.obravia.example/uic/CBK_SCORES.XML"
        '
        'lblURLDesc
        '
        Me.lblURLDesc.AutoSize = True
        Me.lblURLDesc.Location = New System.Drawing.Point(10, 16)
        Me.lblURLDesc.Name = "lblURLDesc"
        Me.lblURLDesc.Size = New System.Drawing.Size(65, 14)
        Me.lblURLDesc.TabIndex = 1
        Me.lblURLDesc.Text = "Source URL"
        '
        'gbxSettings
        '
        Me.gbxSettings.Controls.Add(Me.gbox_Options)
        Me.gbxSettings.Controls.Add(Me.lblPassword)
        Me.gbxSettings.Controls.Add(Me.btnClearURL)
        Me.gbxSettings.Controls.Add(Me.txtPassword)
        Me.gbxSettings.Controls.Add(Me.btnSave)
        Me.gbxSettings.Controls.Add(Me.lblUsername)
        Me.gbxSettings.Controls.Add(Me.txtUserName)
        Me.gbxSettings.Controls.Add(Me.txtURL)
        Me.gbxSettings.Controls.Add(Me.lblURLDesc)
        Me.gbxSettings.Location = New System.Drawing.Point(3, 1)
        Me.gbxSettings.Name = "gbxSettings"
        Me.gbxSettings.Size = New System.Drawing.Size(660, 247)
        Me.gbxSettings.TabIndex = 2
        Me.gbxSettings.TabStop = False
        Me.gbxSettings.Text = "Settings"
        '
        'gbox_Options
        '
        Me.gbox_Options.Controls.Add(Me.chkOnlyGamesFromToday)
        Me.gbox_Options.Controls.Add(Me.lblTimeAdjust)
        Me.gbox_Options.Controls.Add(Me.txtTimeAdj)
        Me.gbox_Options.Controls.Add(Me.cbox_NameSRC)
        Me.gbox_Options.Controls.Add(Me.lblTeamNameSrc)
        Me.gbox_Options.Controls.Add(Me.lblDelayDesc)
        Me.gbox_Options.Controls.Add(Me.txtDelay)
        Me.gbox_Options.Controls.Add(Me.chkShowPreGame)
        Me.gbox_Options.Controls.Add(Me.lblNumberGames)
        Me.gbox_Options.Controls.Add(Me.txtGamesPerPage)
        Me.gbox_Options.Controls.Add(Me.chkShowFinalGames)
        Me.gbox_Options.Location = New System.Drawing.Point(13, 97)
        Me.gbox_Options.Name = "gbox_Options"
        Me.gbox_Options.Size = New System.Drawing.Size(637, 107)
        Me.gbox_Options.TabIndex = 17
        Me.gbox_Options.TabStop = False
        Me.gbox_Options.Text = "Options"
        '
        'chkOnlyGamesFromToday
        '
        Me.chkOnlyGamesFromToday.AutoSize = True
        Me.chkOnlyGamesFromToday.Location = New System.Drawing.Point(253, 18)
        Me.chkOnlyGamesFromToday.Name = "chkOnlyGamesFromToday"
        Me.chkOnlyGamesFromToday.Size = New System.Drawing.Size(138, 18)
        Me.chkOnlyGamesFromToday.TabIndex = 19
        Me.chkOnlyGamesFromToday.Text = "Only Game From Today"
        Me.chkOnlyGamesFromToday.UseVisualStyleBackColor = True
        '
        'lblTimeAdjust
        '
        Me.lblTimeAdjust.Location = New System.Drawing.Point(440, 19)
        Me.lblTimeAdjust.Name = "lblTimeAdjust"
        Me.lblTimeAdjust.Size = New System.Drawing.Size(141, 33)
        Me.lblTimeAdjust.TabIndex = 18
        Me.lblTimeAdjust.Text = "Adjust game time by (Hrs)"
        '
        'txtTimeAdj
        '
        Me.txtTimeAdj.Location = New System.Drawing.Point(409, 19)
        Me.txtTimeAdj.Name = "txtTimeAdj"
        Me.txtTimeAdj.Size = New System.Drawing.Size(27, 20)
        Me.txtTimeAdj.TabIndex = 17
        Me.txtTimeAdj.Text = "0"
        '
        'cbox_NameSRC
        '
        Me.cbox_NameSRC.FormattingEnabled = True
        Me.cbox_NameSRC.Items.AddRange(New Object() {"city", "name", "alias"})
        Me.cbox_NameSRC.Location = New System.Drawing.Point(386, 66)
        Me.cbox_NameSRC.Name = "cbox_NameSRC"
        Me.cbox_NameSRC.Size = New System.Drawing.Size(82, 22)
        Me.cbox_NameSRC.TabIndex = 15
        '
        'lblTeamNameSrc
        '
        Me.lblTeamNameSrc.AutoSize = True
        Me.lblTeamNameSrc.Location = New System.Drawing.Point(474, 69)
        Me.lblTeamNameSrc.Name = "lblTeamNameSrc"
        Me.lblTeamNameSrc.Size = New System.Drawing.Size(107, 14)
        Me.lblTeamNameSrc.TabIndex = 16
        Me.lblTeamNameSrc.Text = "Get Team Name from"
        '
        'lblDelayDesc
        '
        Me.lblDelayDesc.Location = New System.Drawing.Point(40, 66)
        Me.lblDelayDesc.Name = "lblDelayDesc"
        Me.lblDelayDesc.Size = New System.Drawing.Size(141, 33)
        Me.lblDelayDesc.TabIndex = 3
        Me.lblDelayDesc.Text = "Display Time (in Seconds) Each Score will be shown"
        '
        'txtDelay
        '
        Me.txtDelay.Location = New System.Drawing.Point(9, 66)
        Me.txtDelay.Name = "txtDelay"
        Me.txtDelay.Size = New System.Drawing.Size(27, 20)
        Me.txtDelay.TabIndex = 2
        Me.txtDelay.Text = "3"
        '
        'chkShowPreGame
        '
        Me.chkShowPreGame.AutoSize = True
        Me.chkShowPreGame.Location = New System.Drawing.Point(9, 19)
        Me.chkShowPreGame.Name = "chkShowPreGame"
        Me.chkShowPreGame.Size = New System.Drawing.Size(106, 18)
        Me.chkShowPreGame.TabIndex = 5
        Me.chkShowPreGame.Text = "Show Pre-Game"
        Me.chkShowPreGame.UseVisualStyleBackColor = True
        '
        'lblNumberGames
        '
        Me.lblNumberGames.Location = New System.Drawing.Point(220, 69)
        Me.lblNumberGames.Name = "lblNumberGames"
        Me.lblNumberGames.Size = New System.Drawing.Size(150, 33)
        Me.lblNumberGames.TabIndex = 7
        Me.lblNumberGames.Text = "Number of games shown in Bug Layout (Max of 5)"
        '
        'txtGamesPerPage
        '
        Me.txtGamesPerPage.Location = New System.Drawing.Point(187, 66)
        Me.txtGamesPerPage.Name = "txtGamesPerPage"
        Me.txtGamesPerPage.Size = New System.Drawing.Size(27, 20)
        Me.txtGamesPerPage.TabIndex = 6
        Me.txtGamesPerPage.Text = "1"
        '
        'chkShowFinalGames
        '
        Me.chkShowFinalGames.AutoSize = True
        Me.chkShowFinalGames.Checked = True
        Me.chkShowFinalGames.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkShowFinalGames.Location = New System.Drawing.Point(121, 19)
        Me.chkShowFinalGames.Name = "chkShowFinalGames"
        Me.chkShowFinalGames.Size = New System.Drawing.Size(117, 18)
        Me.chkShowFinalGames.TabIndex = 10
        Me.chkShowFinalGames.Text = "Show Final Games"
        Me.chkShowFinalGames.UseVisualStyleBackColor = True
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Location = New System.Drawing.Point(119, 56)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(57, 14)
        Me.lblPassword.TabIndex = 14
        Me.lblPassword.Text = "Password"
        '
        'btnStartStop
        '
        Me.btnStartStop.Location = New System.Drawing.Point(241, 636)
        Me.btnStartStop.Name = "btnStartStop"
        Me.btnStartStop.Size = New System.Drawing.Size(75, 23)
        Me.btnStartStop.TabIndex = 9
        Me.btnStartStop.Text = "Start / Stop"
        Me.btnStartStop.UseVisualStyleBackColor = True
        '
        'btnClearURL
        '
        Me.btnClearURL.Location = New System.Drawing.Point(386, 68)
        Me.btnClearURL.Name = "btnClearURL"
        Me.btnClearURL.Size = New System.Drawing.Size(75, 23)
        Me.btnClearURL.TabIndex = 8
        Me.btnClearURL.Text = "Clear"
        Me.btnClearURL.UseVisualStyleBackColor = True
        Me.btnClearURL.Visible = False
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(122, 71)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(100, 20)
        Me.txtPassword.TabIndex = 13
        Me.txtPassword.UseSystemPasswordChar = True
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(537, 210)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(113, 23)
        Me.btnSave.TabIndex = 4
        Me.btnSave.Text = "Save And Restart"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'lblUsername
        '
        Me.lblUsername.AutoSize = True
        Me.lblUsername.Location = New System.Drawing.Point(10, 57)
        Me.lblUsername.Name = "lblUsername"
        Me.lblUsername.Size = New System.Drawing.Size(56, 14)
        Me.lblUsername.TabIndex = 12
        Me.lblUsername.Text = "Username"
        '
        'txtUserName
        '
        Me.txtUserName.Location = New System.Drawing.Point(13, 71)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(100, 20)
        Me.txtUserName.TabIndex = 11
        '
        'tmrGetXML
        '
        Me.tmrGetXML.Interval = 120000
        '
        'lstStatus
        '
        Me.lstStatus.FormattingEnabled = True
        Me.lstStatus.ItemHeight = 14
        Me.lstStatus.Location = New System.Drawing.Point(7, 2)
        Me.lstStatus.Name = "lstStatus"
        Me.lstStatus.Size = New System.Drawing.Size(639, 340)
        Me.lstStatus.TabIndex = 3
        '
        '_NotifyIcon
        '
        Me._NotifyIcon.Icon = CType(resources.GetObject("_NotifyIcon.Icon"), System.Drawing.Icon)
        Me._NotifyIcon.Text = "LaunchPad Out Of Town Scores Provider"
        Me._NotifyIcon.Visible = True
        '
        'tmrStart
        '
        '
        'tbMain
        '
        Me.tbMain.Controls.Add(Me.tbPgStatus)
        Me.tbMain.Controls.Add(Me.tbPgExclude)
        Me.tbMain.Controls.Add(Me.tbPgReplace)
        Me.tbMain.Location = New System.Drawing.Point(3, 254)
        Me.tbMain.Name = "tbMain"
        Me.tbMain.SelectedIndex = 0
        Me.tbMain.Size = New System.Drawing.Size(660, 376)
        Me.tbMain.TabIndex = 4
        '
        'tbPgStatus
        '
        Me.tbPgStatus.Controls.Add(Me.lstStatus)
        Me.tbPgStatus.Location = New System.Drawing.Point(4, 23)
        Me.tbPgStatus.Name = "tbPgStatus"
        Me.tbPgStatus.Padding = New System.Windows.Forms.Padding(3)
        Me.tbPgStatus.Size = New System.Drawing.Size(652, 349)
        Me.tbPgStatus.TabIndex = 0
        Me.tbPgStatus.Text = "Status"
        Me.tbPgStatus.UseVisualStyleBackColor = True
        '
        'tbPgExclude
        '
        Me.tbPgExclude.Controls.Add(Me.lblCurrExclusions)
        Me.tbPgExclude.Controls.Add(Me.lblCurrNames)
        Me.tbPgExclude.Controls.Add(Me.btnSaveExclusions)
        Me.tbPgExclude.Controls.Add(Me.btnDelete)
        Me.tbPgExclude.Controls.Add(Me.btnAdd2Exclude)
        Me.tbPgExclude.Controls.Add(Me.lstCurrentExclusions)
        Me.tbPgExclude.Controls.Add(Me.lstCurrentTeamNames)
        Me.tbPgExclude.Location = New System.Drawing.Point(4, 23)
        Me.tbPgExclude.Name = "tbPgExclude"
        Me.tbPgExclude.Padding = New System.Windows.Forms.Padding(3)
        Me.tbPgExclude.Size = New System.Drawing.Size(652, 349)
        Me.tbPgExclude.TabIndex = 1
        Me.tbPgExclude.Text = "Exclusions"
        Me.tbPgExclude.UseVisualStyleBackColor = True
        '
        'lblCurrExclusions
        '
        Me.lblCurrExclusions.AutoSize = True
        Me.lblCurrExclusions.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCurrExclusions.Location = New System.Drawing.Point(327, 17)
        Me.lblCurrExclusions.Name = "lblCurrExclusions"
        Me.lblCurrExclusions.Size = New System.Drawing.Size(176, 14)
        Me.lblCurrExclusions.TabIndex = 6
        Me.lblCurrExclusions.Text = "Current Excluded Team Names"
        '
        'lblCurrNames
        '
        Me.lblCurrNames.AutoSize = True
        Me.lblCurrNames.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCurrNames.Location = New System.Drawing.Point(80, 17)
        Me.lblCurrNames.Name = "lblCurrNames"
        Me.lblCurrNames.Size = New System.Drawing.Size(124, 14)
        Me.lblCurrNames.TabIndex = 5
        Me.lblCurrNames.Text = "Current Team Names"
        '
        'btnSaveExclusions
        '
        Me.btnSaveExclusions.Location = New System.Drawing.Point(571, 309)
        Me.btnSaveExclusions.Name = "btnSaveExclusions"
        Me.btnSaveExclusions.Size = New System.Drawing.Size(75, 23)
        Me.btnSaveExclusions.TabIndex = 4
        Me.btnSaveExclusions.Text = "Save"
        Me.btnSaveExclusions.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(496, 171)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(75, 23)
        Me.btnDelete.TabIndex = 3
        Me.btnDelete.Text = "Remove"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnAdd2Exclude
        '
        Me.btnAdd2Exclude.Location = New System.Drawing.Point(249, 171)
        Me.btnAdd2Exclude.Name = "btnAdd2Exclude"
        Me.btnAdd2Exclude.Size = New System.Drawing.Size(75, 23)
        Me.btnAdd2Exclude.TabIndex = 2
        Me.btnAdd2Exclude.Text = "Add -->"
        Me.btnAdd2Exclude.UseVisualStyleBackColor = True
        '
        'lstCurrentExclusions
        '
        Me.lstCurrentExclusions.FormattingEnabled = True
        Me.lstCurrentExclusions.ItemHeight = 14
        Me.lstCurrentExclusions.Location = New System.Drawing.Point(330, 34)
        Me.lstCurrentExclusions.Name = "lstCurrentExclusions"
        Me.lstCurrentExclusions.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lstCurrentExclusions.Size = New System.Drawing.Size(160, 298)
        Me.lstCurrentExclusions.Sorted = True
        Me.lstCurrentExclusions.TabIndex = 1
        '
        'lstCurrentTeamNames
        '
        Me.lstCurrentTeamNames.FormattingEnabled = True
        Me.lstCurrentTeamNames.ItemHeight = 14
        Me.lstCurrentTeamNames.Location = New System.Drawing.Point(83, 34)
        Me.lstCurrentTeamNames.Name = "lstCurrentTeamNames"
        Me.lstCurrentTeamNames.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lstCurrentTeamNames.Size = New System.Drawing.Size(160, 298)
        Me.lstCurrentTeamNames.Sorted = True
        Me.lstCurrentTeamNames.TabIndex = 0
        '
        'tbPgReplace
        '
        Me.tbPgReplace.Controls.Add(Me.txtReplaceWith)
        Me.tbPgReplace.Controls.Add(Me.lblRep_ReplaceWith)
        Me.tbPgReplace.Controls.Add(Me.lblRep_CurrTeamName)
        Me.tbPgReplace.Controls.Add(Me.btnUpdateReplace)
        Me.tbPgReplace.Controls.Add(Me.btnRemoveReplace)
        Me.tbPgReplace.Controls.Add(Me.lstReplaceCurrNames)
        Me.tbPgReplace.Location = New System.Drawing.Point(4, 23)
        Me.tbPgReplace.Name = "tbPgReplace"
        Me.tbPgReplace.Padding = New System.Windows.Forms.Padding(3)
        Me.tbPgReplace.Size = New System.Drawing.Size(652, 349)
        Me.tbPgReplace.TabIndex = 2
        Me.tbPgReplace.Text = "Team Names"
        Me.tbPgReplace.UseVisualStyleBackColor = True
        '
        'txtReplaceWith
        '
        Me.txtReplaceWith.Location = New System.Drawing.Point(330, 34)
        Me.txtReplaceWith.Name = "txtReplaceWith"
        Me.txtReplaceWith.Size = New System.Drawing.Size(160, 20)
        Me.txtReplaceWith.TabIndex = 14
        '
        'lblRep_ReplaceWith
        '
        Me.lblRep_ReplaceWith.AutoSize = True
        Me.lblRep_ReplaceWith.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRep_ReplaceWith.Location = New System.Drawing.Point(327, 17)
        Me.lblRep_ReplaceWith.Name = "lblRep_ReplaceWith"
        Me.lblRep_ReplaceWith.Size = New System.Drawing.Size(77, 14)
        Me.lblRep_ReplaceWith.TabIndex = 13
        Me.lblRep_ReplaceWith.Text = "Replace With"
        '
        'lblRep_CurrTeamName
        '
        Me.lblRep_CurrTeamName.AutoSize = True
        Me.lblRep_CurrTeamName.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRep_CurrTeamName.Location = New System.Drawing.Point(80, 17)
        Me.lblRep_CurrTeamName.Name = "lblRep_CurrTeamName"
        Me.lblRep_CurrTeamName.Size = New System.Drawing.Size(124, 14)
        Me.lblRep_CurrTeamName.TabIndex = 12
        Me.lblRep_CurrTeamName.Text = "Current Team Names"
        '
        'btnUpdateReplace
        '
        Me.btnUpdateReplace.Location = New System.Drawing.Point(566, 310)
        Me.btnUpdateReplace.Name = "btnUpdateReplace"
        Me.btnUpdateReplace.Size = New System.Drawing.Size(80, 23)
        Me.btnUpdateReplace.TabIndex = 11
        Me.btnUpdateReplace.Text = "Save"
        Me.btnUpdateReplace.UseVisualStyleBackColor = True
        '
        'btnRemoveReplace
        '
        Me.btnRemoveReplace.Location = New System.Drawing.Point(83, 310)
        Me.btnRemoveReplace.Name = "btnRemoveReplace"
        Me.btnRemoveReplace.Size = New System.Drawing.Size(160, 23)
        Me.btnRemoveReplace.TabIndex = 10
        Me.btnRemoveReplace.Text = "Remove Selected"
        Me.btnRemoveReplace.UseVisualStyleBackColor = True
        '
        'lstReplaceCurrNames
        '
        Me.lstReplaceCurrNames.FormattingEnabled = True
        Me.lstReplaceCurrNames.ItemHeight = 14
        Me.lstReplaceCurrNames.Location = New System.Drawing.Point(83, 34)
        Me.lstReplaceCurrNames.Name = "lstReplaceCurrNames"
        Me.lstReplaceCurrNames.Size = New System.Drawing.Size(160, 270)
        Me.lstReplaceCurrNames.Sorted = True
        Me.lstReplaceCurrNames.TabIndex = 7
        '
        'btnClearLog
        '
        Me.btnClearLog.Location = New System.Drawing.Point(352, 636)
        Me.btnClearLog.Name = "btnClearLog"
        Me.btnClearLog.Size = New System.Drawing.Size(75, 23)
        Me.btnClearLog.TabIndex = 10
        Me.btnClearLog.Text = "Clear Log"
        Me.btnClearLog.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(668, 671)
        Me.Controls.Add(Me.btnClearLog)
        Me.Controls.Add(Me.tbMain)
        Me.Controls.Add(Me.gbxSettings)
        Me.Controls.Add(Me.btnStartStop)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.Text = "OutOfTownScores Reader"
        Me.gbxSettings.ResumeLayout(False)
        Me.gbxSettings.PerformLayout()
        Me.gbox_Options.ResumeLayout(False)
        Me.gbox_Options.PerformLayout()
        Me.tbMain.ResumeLayout(False)
        Me.tbPgStatus.ResumeLayout(False)
        Me.tbPgExclude.ResumeLayout(False)
        Me.tbPgExclude.PerformLayout()
        Me.tbPgReplace.ResumeLayout(False)
        Me.tbPgReplace.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tmrStepper As System.Windows.Forms.Timer
    Friend WithEvents txtURL As System.Windows.Forms.TextBox
    Friend WithEvents lblURLDesc As System.Windows.Forms.Label
    Friend WithEvents gbxSettings As System.Windows.Forms.GroupBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents txtDelay As System.Windows.Forms.TextBox
    Friend WithEvents lblDelayDesc As System.Windows.Forms.Label
    Friend WithEvents tmrGetXML As System.Windows.Forms.Timer
    Friend WithEvents lstStatus As System.Windows.Forms.ListBox
    Friend WithEvents chkShowPreGame As System.Windows.Forms.CheckBox
    Friend WithEvents txtGamesPerPage As System.Windows.Forms.TextBox
    Friend WithEvents lblNumberGames As System.Windows.Forms.Label
    Friend WithEvents btnClearURL As System.Windows.Forms.Button
    Friend WithEvents _NotifyIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents tmrStart As System.Windows.Forms.Timer
    Friend WithEvents tbMain As System.Windows.Forms.TabControl
    Friend WithEvents tbPgStatus As System.Windows.Forms.TabPage
    Friend WithEvents tbPgExclude As System.Windows.Forms.TabPage
    Friend WithEvents btnStartStop As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnAdd2Exclude As System.Windows.Forms.Button
    Friend WithEvents lstCurrentExclusions As System.Windows.Forms.ListBox
    Friend WithEvents lstCurrentTeamNames As System.Windows.Forms.ListBox
    Friend WithEvents btnSaveExclusions As System.Windows.Forms.Button
    Friend WithEvents lblCurrExclusions As System.Windows.Forms.Label
    Friend WithEvents lblCurrNames As System.Windows.Forms.Label
    Friend WithEvents chkShowFinalGames As System.Windows.Forms.CheckBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblUsername As System.Windows.Forms.Label
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents tbPgReplace As System.Windows.Forms.TabPage
    Friend WithEvents lblRep_ReplaceWith As System.Windows.Forms.Label
    Friend WithEvents lblRep_CurrTeamName As System.Windows.Forms.Label
    Friend WithEvents btnUpdateReplace As System.Windows.Forms.Button
    Friend WithEvents btnRemoveReplace As System.Windows.Forms.Button
    Friend WithEvents lstReplaceCurrNames As System.Windows.Forms.ListBox
    Friend WithEvents txtReplaceWith As System.Windows.Forms.TextBox
    Friend WithEvents gbox_Options As System.Windows.Forms.GroupBox
    Friend WithEvents cbox_NameSRC As System.Windows.Forms.ComboBox
    Friend WithEvents lblTeamNameSrc As System.Windows.Forms.Label
    Friend WithEvents lblTimeAdjust As System.Windows.Forms.Label
    Friend WithEvents txtTimeAdj As System.Windows.Forms.TextBox
    Friend WithEvents chkOnlyGamesFromToday As System.Windows.Forms.CheckBox
    Friend WithEvents btnClearLog As System.Windows.Forms.Button

End Class
