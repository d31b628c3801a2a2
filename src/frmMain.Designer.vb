<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If (disposing AndAlso Not components Is Nothing) Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.CtrlMain = New System.Windows.Forms.TabControl()
		Me.TabMain = New System.Windows.Forms.TabPage()
		Me.ChkNetsh = New System.Windows.Forms.CheckBox()
		Me.LblApplication = New System.Windows.Forms.Label()
		Me.CbApplication = New System.Windows.Forms.ComboBox()
		Me.BttnStart = New System.Windows.Forms.Button()
		Me.TabGames = New System.Windows.Forms.TabPage()
		Me.GrpSound = New System.Windows.Forms.GroupBox()
		Me.TrbVoice = New System.Windows.Forms.TrackBar()
		Me.LblVoice = New System.Windows.Forms.Label()
		Me.TrbMusic = New System.Windows.Forms.TrackBar()
		Me.LblMusic = New System.Windows.Forms.Label()
		Me.TrbMaster = New System.Windows.Forms.TrackBar()
		Me.LblMaster = New System.Windows.Forms.Label()
		Me.GrpVideo = New System.Windows.Forms.GroupBox()
		Me.CbResolution = New System.Windows.Forms.ComboBox()
		Me.ChkFps = New System.Windows.Forms.CheckBox()
		Me.ChkSpacedust = New System.Windows.Forms.CheckBox()
		Me.ChkBackdrop = New System.Windows.Forms.CheckBox()
		Me.ChkSoftware = New System.Windows.Forms.CheckBox()
		Me.ChkWindowed = New System.Windows.Forms.CheckBox()
		Me.LblResolution = New System.Windows.Forms.Label()
		Me.TabLocations = New System.Windows.Forms.TabPage()
		Me.GrpPaths3 = New System.Windows.Forms.GroupBox()
		Me.LblPathServer3 = New System.Windows.Forms.Label()
		Me.BttnClearPathServer3 = New System.Windows.Forms.Button()
		Me.BttnPathServer3 = New System.Windows.Forms.Button()
		Me.BttnPathClient3 = New System.Windows.Forms.Button()
		Me.BttnClearPathClient3 = New System.Windows.Forms.Button()
		Me.LblPathClient3 = New System.Windows.Forms.Label()
		Me.GrpPathsEaw = New System.Windows.Forms.GroupBox()
		Me.LblPathServerEaw = New System.Windows.Forms.Label()
		Me.BttnClearPathServerEaw = New System.Windows.Forms.Button()
		Me.BttnPathServerEaw = New System.Windows.Forms.Button()
		Me.BttnPathClientEaw = New System.Windows.Forms.Button()
		Me.BttnClearPathClientEaw = New System.Windows.Forms.Button()
		Me.LblPathClientEaw = New System.Windows.Forms.Label()
		Me.GrpPaths1 = New System.Windows.Forms.GroupBox()
		Me.BttnPathClient1 = New System.Windows.Forms.Button()
		Me.BttnClearPathClient1 = New System.Windows.Forms.Button()
		Me.LblPathClient1 = New System.Windows.Forms.Label()
		Me.GrpPathsOp = New System.Windows.Forms.GroupBox()
		Me.LblPathServerOp = New System.Windows.Forms.Label()
		Me.BttnClearPathServerOp = New System.Windows.Forms.Button()
		Me.BttnPathServerOp = New System.Windows.Forms.Button()
		Me.BttnPathClientOp = New System.Windows.Forms.Button()
		Me.BttnClearPathClientOp = New System.Windows.Forms.Button()
		Me.LblPathClientOp = New System.Windows.Forms.Label()
		Me.TabServices = New System.Windows.Forms.TabPage()
		Me.GrpRemote = New System.Windows.Forms.GroupBox()
		Me.TxtIrc = New System.Windows.Forms.TextBox()
		Me.LblIrc = New System.Windows.Forms.Label()
		Me.TxtGamespy = New System.Windows.Forms.TextBox()
		Me.LblGamespy = New System.Windows.Forms.Label()
		Me.TxtHttp = New System.Windows.Forms.TextBox()
		Me.LblHttp = New System.Windows.Forms.Label()
		Me.TxtDirectory = New System.Windows.Forms.TextBox()
		Me.LblDirectory = New System.Windows.Forms.Label()
		Me.GrpLocal = New System.Windows.Forms.GroupBox()
		Me.LblLocalIp = New System.Windows.Forms.Label()
		Me.BttnLocalIp = New System.Windows.Forms.Button()
		Me.CbLocalIp = New System.Windows.Forms.ComboBox()
		Me.ChkIrc = New System.Windows.Forms.CheckBox()
		Me.ChkGamespy = New System.Windows.Forms.CheckBox()
		Me.ChkDirectory = New System.Windows.Forms.CheckBox()
		Me.ChkHttp = New System.Windows.Forms.CheckBox()
		Me.TabMotds = New System.Windows.Forms.TabPage()
		Me.GrpMotd3 = New System.Windows.Forms.GroupBox()
		Me.TxtMotd3 = New System.Windows.Forms.TextBox()
		Me.GrpMotdOp = New System.Windows.Forms.GroupBox()
		Me.TxtMotdOp = New System.Windows.Forms.TextBox()
		Me.GrpMotdEaw = New System.Windows.Forms.GroupBox()
		Me.TxtMotdEaw = New System.Windows.Forms.TextBox()
		Me.GrpMotdSys = New System.Windows.Forms.GroupBox()
		Me.TxtMotdSys = New System.Windows.Forms.TextBox()
		Me.DlgFile = New System.Windows.Forms.OpenFileDialog()
		Me.SttMain = New System.Windows.Forms.StatusStrip()
		Me.TtsServices = New System.Windows.Forms.ToolStripStatusLabel()
		Me.CtrlMain.SuspendLayout()
		Me.TabMain.SuspendLayout()
		Me.TabGames.SuspendLayout()
		Me.GrpSound.SuspendLayout()
		CType(Me.TrbVoice, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TrbMusic, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TrbMaster, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.GrpVideo.SuspendLayout()
		Me.TabLocations.SuspendLayout()
		Me.GrpPaths3.SuspendLayout()
		Me.GrpPathsEaw.SuspendLayout()
		Me.GrpPaths1.SuspendLayout()
		Me.GrpPathsOp.SuspendLayout()
		Me.TabServices.SuspendLayout()
		Me.GrpRemote.SuspendLayout()
		Me.GrpLocal.SuspendLayout()
		Me.TabMotds.SuspendLayout()
		Me.GrpMotd3.SuspendLayout()
		Me.GrpMotdOp.SuspendLayout()
		Me.GrpMotdEaw.SuspendLayout()
		Me.GrpMotdSys.SuspendLayout()
		Me.SttMain.SuspendLayout()
		Me.SuspendLayout()
		'
		'CtrlMain
		'
		Me.CtrlMain.Controls.Add(Me.TabMain)
		Me.CtrlMain.Controls.Add(Me.TabGames)
		Me.CtrlMain.Controls.Add(Me.TabLocations)
		Me.CtrlMain.Controls.Add(Me.TabServices)
		Me.CtrlMain.Controls.Add(Me.TabMotds)
		Me.CtrlMain.Location = New System.Drawing.Point(0, 0)
		Me.CtrlMain.Name = EncodedStrings.LoadString(-503802485)
		Me.CtrlMain.SelectedIndex = 0
		Me.CtrlMain.Size = New System.Drawing.Size(624, 422)
		Me.CtrlMain.TabIndex = 0
		'
		'TabMain
		'
		Me.TabMain.Controls.Add(Me.ChkNetsh)
		Me.TabMain.Controls.Add(Me.LblApplication)
		Me.TabMain.Controls.Add(Me.CbApplication)
		Me.TabMain.Controls.Add(Me.BttnStart)
		Me.TabMain.Location = New System.Drawing.Point(4, 22)
		Me.TabMain.Name = EncodedStrings.LoadString(-503802472)
		Me.TabMain.Size = New System.Drawing.Size(616, 396)
		Me.TabMain.TabIndex = 0
		Me.TabMain.Text = EncodedStrings.LoadString(-503802474)
		'
		'ChkNetsh
		'
		Me.ChkNetsh.AutoSize = True
		Me.ChkNetsh.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.ChkNetsh.Location = New System.Drawing.Point(372, 250)
		Me.ChkNetsh.Name = EncodedStrings.LoadString(-503802461)
		Me.ChkNetsh.Size = New System.Drawing.Size(121, 17)
		Me.ChkNetsh.TabIndex = 3
		Me.ChkNetsh.Text = EncodedStrings.LoadString(-503802448)
		Me.ChkNetsh.UseVisualStyleBackColor = True
		'
		'LblApplication
		'
		Me.LblApplication.Font = New System.Drawing.Font(EncodedStrings.LoadString(-503802404), 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LblApplication.Location = New System.Drawing.Point(124, 136)
		Me.LblApplication.Name = EncodedStrings.LoadString(-503802375)
		Me.LblApplication.Size = New System.Drawing.Size(81, 16)
		Me.LblApplication.TabIndex = 0
		Me.LblApplication.Text = EncodedStrings.LoadString(-503802612)
		'
		'CbApplication
		'
		Me.CbApplication.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CbApplication.Font = New System.Drawing.Font(EncodedStrings.LoadString(-503802404), 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CbApplication.Location = New System.Drawing.Point(208, 130)
		Me.CbApplication.Name = EncodedStrings.LoadString(-503802607)
		Me.CbApplication.Size = New System.Drawing.Size(284, 28)
		Me.CbApplication.TabIndex = 1
		'
		'BttnStart
		'
		Me.BttnStart.Font = New System.Drawing.Font(EncodedStrings.LoadString(-503802404), 27.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.BttnStart.Location = New System.Drawing.Point(124, 165)
		Me.BttnStart.Name = EncodedStrings.LoadString(-503802587)
		Me.BttnStart.Size = New System.Drawing.Size(369, 79)
		Me.BttnStart.TabIndex = 2
		Me.BttnStart.Text = EncodedStrings.LoadString(-503802571)
		Me.BttnStart.UseVisualStyleBackColor = True
		'
		'TabGames
		'
		Me.TabGames.Controls.Add(Me.GrpSound)
		Me.TabGames.Controls.Add(Me.GrpVideo)
		Me.TabGames.Location = New System.Drawing.Point(4, 22)
		Me.TabGames.Name = EncodedStrings.LoadString(-503802560)
		Me.TabGames.Size = New System.Drawing.Size(616, 396)
		Me.TabGames.TabIndex = 1
		Me.TabGames.Text = EncodedStrings.LoadString(-503802543)
		'
		'GrpSound
		'
		Me.GrpSound.Controls.Add(Me.LblVoice)
		Me.GrpSound.Controls.Add(Me.LblMusic)
		Me.GrpSound.Controls.Add(Me.LblMaster)
		Me.GrpSound.Controls.Add(Me.TrbVoice)
		Me.GrpSound.Controls.Add(Me.TrbMusic)
		Me.GrpSound.Controls.Add(Me.TrbMaster)
		Me.GrpSound.Location = New System.Drawing.Point(12, 197)
		Me.GrpSound.Name = EncodedStrings.LoadString(-503802526)
		Me.GrpSound.Size = New System.Drawing.Size(592, 124)
		Me.GrpSound.TabIndex = 1
		Me.GrpSound.TabStop = False
		Me.GrpSound.Text = EncodedStrings.LoadString(-503802509)
		'
		'TrbVoice
		'
		Me.TrbVoice.AutoSize = False
		Me.TrbVoice.Location = New System.Drawing.Point(85, 90)
		Me.TrbVoice.Maximum = 100
		Me.TrbVoice.Name = EncodedStrings.LoadString(-503803249)
		Me.TrbVoice.Size = New System.Drawing.Size(498, 30)
		Me.TrbVoice.TabIndex = 5
		Me.TrbVoice.TickFrequency = 10
		'
		'LblVoice
		'
		Me.LblVoice.Location = New System.Drawing.Point(8, 94)
		Me.LblVoice.Name = EncodedStrings.LoadString(-503803236)
		Me.LblVoice.Size = New System.Drawing.Size(80, 13)
		Me.LblVoice.TabIndex = 4
		Me.LblVoice.Text = EncodedStrings.LoadString(-503803219)
		'
		'TrbMusic
		'
		Me.TrbMusic.AutoSize = False
		Me.TrbMusic.Location = New System.Drawing.Point(85, 56)
		Me.TrbMusic.Maximum = 100
		Me.TrbMusic.Name = EncodedStrings.LoadString(-503803202)
		Me.TrbMusic.Size = New System.Drawing.Size(498, 30)
		Me.TrbMusic.TabIndex = 3
		Me.TrbMusic.TickFrequency = 10
		'
		'LblMusic
		'
		Me.LblMusic.Location = New System.Drawing.Point(8, 60)
		Me.LblMusic.Name = EncodedStrings.LoadString(-503803185)
		Me.LblMusic.Size = New System.Drawing.Size(80, 13)
		Me.LblMusic.TabIndex = 2
		Me.LblMusic.Text = EncodedStrings.LoadString(-503803172)
		'
		'TrbMaster
		'
		Me.TrbMaster.AutoSize = False
		Me.TrbMaster.Location = New System.Drawing.Point(85, 22)
		Me.TrbMaster.Maximum = 100
		Me.TrbMaster.Name = EncodedStrings.LoadString(-503803167)
		Me.TrbMaster.Size = New System.Drawing.Size(498, 30)
		Me.TrbMaster.TabIndex = 1
		Me.TrbMaster.TickFrequency = 10
		'
		'LblMaster
		'
		Me.LblMaster.Location = New System.Drawing.Point(8, 26)
		Me.LblMaster.Name = EncodedStrings.LoadString(-503803151)
		Me.LblMaster.Size = New System.Drawing.Size(80, 13)
		Me.LblMaster.TabIndex = 0
		Me.LblMaster.Text = EncodedStrings.LoadString(-503803391)
		'
		'GrpVideo
		'
		Me.GrpVideo.Controls.Add(Me.CbResolution)
		Me.GrpVideo.Controls.Add(Me.ChkFps)
		Me.GrpVideo.Controls.Add(Me.ChkSpacedust)
		Me.GrpVideo.Controls.Add(Me.ChkBackdrop)
		Me.GrpVideo.Controls.Add(Me.ChkSoftware)
		Me.GrpVideo.Controls.Add(Me.ChkWindowed)
		Me.GrpVideo.Controls.Add(Me.LblResolution)
		Me.GrpVideo.Location = New System.Drawing.Point(12, 12)
		Me.GrpVideo.Name = EncodedStrings.LoadString(-503803371)
		Me.GrpVideo.Size = New System.Drawing.Size(592, 175)
		Me.GrpVideo.TabIndex = 0
		Me.GrpVideo.TabStop = False
		Me.GrpVideo.Text = EncodedStrings.LoadString(-503803358)
		'
		'CbResolution
		'
		Me.CbResolution.FormattingEnabled = True
		Me.CbResolution.Location = New System.Drawing.Point(72, 23)
		Me.CbResolution.Name = EncodedStrings.LoadString(-503803330)
		Me.CbResolution.Size = New System.Drawing.Size(158, 21)
		Me.CbResolution.TabIndex = 2
		'
		'ChkFps
		'
		Me.ChkFps.AutoSize = True
		Me.ChkFps.Location = New System.Drawing.Point(9, 148)
		Me.ChkFps.Name = EncodedStrings.LoadString(-503803325)
		Me.ChkFps.Size = New System.Drawing.Size(83, 17)
		Me.ChkFps.TabIndex = 7
		Me.ChkFps.Text = EncodedStrings.LoadString(-503803298)
		Me.ChkFps.UseVisualStyleBackColor = True
		'
		'ChkSpacedust
		'
		Me.ChkSpacedust.AutoSize = True
		Me.ChkSpacedust.Location = New System.Drawing.Point(9, 125)
		Me.ChkSpacedust.Name = EncodedStrings.LoadString(-503803296)
		Me.ChkSpacedust.Size = New System.Drawing.Size(115, 17)
		Me.ChkSpacedust.TabIndex = 6
		Me.ChkSpacedust.Text = EncodedStrings.LoadString(-503803275)
		Me.ChkSpacedust.UseVisualStyleBackColor = True
		'
		'ChkBackdrop
		'
		Me.ChkBackdrop.AutoSize = True
		Me.ChkBackdrop.Location = New System.Drawing.Point(9, 102)
		Me.ChkBackdrop.Name = EncodedStrings.LoadString(-503802980)
		Me.ChkBackdrop.Size = New System.Drawing.Size(157, 17)
		Me.ChkBackdrop.TabIndex = 5
		Me.ChkBackdrop.Text = EncodedStrings.LoadString(-503802962)
		Me.ChkBackdrop.UseVisualStyleBackColor = True
		'
		'ChkSoftware
		'
		Me.ChkSoftware.AutoSize = True
		Me.ChkSoftware.Location = New System.Drawing.Point(9, 56)
		Me.ChkSoftware.Name = EncodedStrings.LoadString(-503802930)
		Me.ChkSoftware.Size = New System.Drawing.Size(314, 17)
		Me.ChkSoftware.TabIndex = 3
		Me.ChkSoftware.Text = EncodedStrings.LoadString(-503802928)
		Me.ChkSoftware.UseVisualStyleBackColor = True
		'
		'ChkWindowed
		'
		Me.ChkWindowed.AutoSize = True
		Me.ChkWindowed.Location = New System.Drawing.Point(9, 79)
		Me.ChkWindowed.Name = EncodedStrings.LoadString(-503803115)
		Me.ChkWindowed.Size = New System.Drawing.Size(215, 17)
		Me.ChkWindowed.TabIndex = 4
		Me.ChkWindowed.Text = EncodedStrings.LoadString(-503803097)
		Me.ChkWindowed.UseVisualStyleBackColor = True
		'
		'LblResolution
		'
		Me.LblResolution.Location = New System.Drawing.Point(8, 26)
		Me.LblResolution.Name = EncodedStrings.LoadString(-503803051)
		Me.LblResolution.Size = New System.Drawing.Size(61, 13)
		Me.LblResolution.TabIndex = 1
		Me.LblResolution.Text = EncodedStrings.LoadString(-503797500)
		'
		'TabLocations
		'
		Me.TabLocations.Controls.Add(Me.GrpPaths3)
		Me.TabLocations.Controls.Add(Me.GrpPathsEaw)
		Me.TabLocations.Controls.Add(Me.GrpPaths1)
		Me.TabLocations.Controls.Add(Me.GrpPathsOp)
		Me.TabLocations.Location = New System.Drawing.Point(4, 22)
		Me.TabLocations.Name = EncodedStrings.LoadString(-503803015)
		Me.TabLocations.Size = New System.Drawing.Size(616, 396)
		Me.TabLocations.TabIndex = 2
		Me.TabLocations.Text = EncodedStrings.LoadString(-503803766)
		'
		'GrpPaths3
		'
		Me.GrpPaths3.Controls.Add(Me.LblPathServer3)
		Me.GrpPaths3.Controls.Add(Me.BttnClearPathServer3)
		Me.GrpPaths3.Controls.Add(Me.BttnPathServer3)
		Me.GrpPaths3.Controls.Add(Me.BttnPathClient3)
		Me.GrpPaths3.Controls.Add(Me.BttnClearPathClient3)
		Me.GrpPaths3.Controls.Add(Me.LblPathClient3)
		Me.GrpPaths3.Location = New System.Drawing.Point(12, 268)
		Me.GrpPaths3.Name = EncodedStrings.LoadString(-503803746)
		Me.GrpPaths3.Size = New System.Drawing.Size(592, 85)
		Me.GrpPaths3.TabIndex = 18
		Me.GrpPaths3.TabStop = False
		Me.GrpPaths3.Text = EncodedStrings.LoadString(-503803730)
		'
		'LblPathServer3
		'
		Me.LblPathServer3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.LblPathServer3.Location = New System.Drawing.Point(108, 52)
		Me.LblPathServer3.Name = EncodedStrings.LoadString(-503803704)
		Me.LblPathServer3.Size = New System.Drawing.Size(475, 21)
		Me.LblPathServer3.TabIndex = 24
		Me.LblPathServer3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'BttnClearPathServer3
		'
		Me.BttnClearPathServer3.Location = New System.Drawing.Point(78, 51)
		Me.BttnClearPathServer3.Name = EncodedStrings.LoadString(-503803681)
		Me.BttnClearPathServer3.Size = New System.Drawing.Size(23, 23)
		Me.BttnClearPathServer3.TabIndex = 23
		Me.BttnClearPathServer3.Text = EncodedStrings.LoadString(-503803656)
		Me.BttnClearPathServer3.UseVisualStyleBackColor = True
		'
		'BttnPathServer3
		'
		Me.BttnPathServer3.Location = New System.Drawing.Point(8, 51)
		Me.BttnPathServer3.Name = EncodedStrings.LoadString(-503803664)
		Me.BttnPathServer3.Size = New System.Drawing.Size(64, 23)
		Me.BttnPathServer3.TabIndex = 22
		Me.BttnPathServer3.Text = EncodedStrings.LoadString(-503803898)
		Me.BttnPathServer3.UseVisualStyleBackColor = True
		'
		'BttnPathClient3
		'
		Me.BttnPathClient3.Location = New System.Drawing.Point(8, 22)
		Me.BttnPathClient3.Name = EncodedStrings.LoadString(-503803882)
		Me.BttnPathClient3.Size = New System.Drawing.Size(64, 23)
		Me.BttnPathClient3.TabIndex = 19
		Me.BttnPathClient3.Text = EncodedStrings.LoadString(-503803844)
		Me.BttnPathClient3.UseVisualStyleBackColor = True
		'
		'BttnClearPathClient3
		'
		Me.BttnClearPathClient3.Location = New System.Drawing.Point(78, 22)
		Me.BttnClearPathClient3.Name = EncodedStrings.LoadString(-503803828)
		Me.BttnClearPathClient3.Size = New System.Drawing.Size(23, 23)
		Me.BttnClearPathClient3.TabIndex = 20
		Me.BttnClearPathClient3.Text = EncodedStrings.LoadString(-503803656)
		Me.BttnClearPathClient3.UseVisualStyleBackColor = True
		'
		'LblPathClient3
		'
		Me.LblPathClient3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.LblPathClient3.Location = New System.Drawing.Point(108, 23)
		Me.LblPathClient3.Name = EncodedStrings.LoadString(-503803799)
		Me.LblPathClient3.Size = New System.Drawing.Size(475, 21)
		Me.LblPathClient3.TabIndex = 21
		Me.LblPathClient3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'GrpPathsEaw
		'
		Me.GrpPathsEaw.Controls.Add(Me.LblPathServerEaw)
		Me.GrpPathsEaw.Controls.Add(Me.BttnClearPathServerEaw)
		Me.GrpPathsEaw.Controls.Add(Me.BttnPathServerEaw)
		Me.GrpPathsEaw.Controls.Add(Me.BttnPathClientEaw)
		Me.GrpPathsEaw.Controls.Add(Me.BttnClearPathClientEaw)
		Me.GrpPathsEaw.Controls.Add(Me.LblPathClientEaw)
		Me.GrpPathsEaw.Location = New System.Drawing.Point(12, 78)
		Me.GrpPathsEaw.Name = EncodedStrings.LoadString(-503803780)
		Me.GrpPathsEaw.Size = New System.Drawing.Size(592, 85)
		Me.GrpPathsEaw.TabIndex = 4
		Me.GrpPathsEaw.TabStop = False
		Me.GrpPathsEaw.Text = EncodedStrings.LoadString(-503803506)
		'
		'LblPathServerEaw
		'
		Me.LblPathServerEaw.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.LblPathServerEaw.Location = New System.Drawing.Point(108, 52)
		Me.LblPathServerEaw.Name = EncodedStrings.LoadString(-503803461)
		Me.LblPathServerEaw.Size = New System.Drawing.Size(475, 21)
		Me.LblPathServerEaw.TabIndex = 10
		Me.LblPathServerEaw.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'BttnClearPathServerEaw
		'
		Me.BttnClearPathServerEaw.Location = New System.Drawing.Point(78, 51)
		Me.BttnClearPathServerEaw.Name = EncodedStrings.LoadString(-503803456)
		Me.BttnClearPathServerEaw.Size = New System.Drawing.Size(23, 23)
		Me.BttnClearPathServerEaw.TabIndex = 9
		Me.BttnClearPathServerEaw.Text = EncodedStrings.LoadString(-503803656)
		Me.BttnClearPathServerEaw.UseVisualStyleBackColor = True
		'
		'BttnPathServerEaw
		'
		Me.BttnPathServerEaw.Location = New System.Drawing.Point(8, 51)
		Me.BttnPathServerEaw.Name = EncodedStrings.LoadString(-503803409)
		Me.BttnPathServerEaw.Size = New System.Drawing.Size(64, 23)
		Me.BttnPathServerEaw.TabIndex = 8
		Me.BttnPathServerEaw.Text = EncodedStrings.LoadString(-503803898)
		Me.BttnPathServerEaw.UseVisualStyleBackColor = True
		'
		'BttnPathClientEaw
		'
		Me.BttnPathClientEaw.Location = New System.Drawing.Point(8, 22)
		Me.BttnPathClientEaw.Name = EncodedStrings.LoadString(-503803401)
		Me.BttnPathClientEaw.Size = New System.Drawing.Size(64, 23)
		Me.BttnPathClientEaw.TabIndex = 5
		Me.BttnPathClientEaw.Text = EncodedStrings.LoadString(-503803844)
		Me.BttnPathClientEaw.UseVisualStyleBackColor = True
		'
		'BttnClearPathClientEaw
		'
		Me.BttnClearPathClientEaw.Location = New System.Drawing.Point(78, 22)
		Me.BttnClearPathClientEaw.Name = EncodedStrings.LoadString(-503803617)
		Me.BttnClearPathClientEaw.Size = New System.Drawing.Size(23, 23)
		Me.BttnClearPathClientEaw.TabIndex = 6
		Me.BttnClearPathClientEaw.Text = EncodedStrings.LoadString(-503803656)
		Me.BttnClearPathClientEaw.UseVisualStyleBackColor = True
		'
		'LblPathClientEaw
		'
		Me.LblPathClientEaw.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.LblPathClientEaw.Location = New System.Drawing.Point(108, 23)
		Me.LblPathClientEaw.Name = EncodedStrings.LoadString(-503803590)
		Me.LblPathClientEaw.Size = New System.Drawing.Size(475, 21)
		Me.LblPathClientEaw.TabIndex = 7
		Me.LblPathClientEaw.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'GrpPaths1
		'
		Me.GrpPaths1.Controls.Add(Me.BttnPathClient1)
		Me.GrpPaths1.Controls.Add(Me.BttnClearPathClient1)
		Me.GrpPaths1.Controls.Add(Me.LblPathClient1)
		Me.GrpPaths1.Location = New System.Drawing.Point(12, 12)
		Me.GrpPaths1.Name = EncodedStrings.LoadString(-503803581)
		Me.GrpPaths1.Size = New System.Drawing.Size(592, 56)
		Me.GrpPaths1.TabIndex = 0
		Me.GrpPaths1.TabStop = False
		Me.GrpPaths1.Text = EncodedStrings.LoadString(-503803565)
		'
		'BttnPathClient1
		'
		Me.BttnPathClient1.Location = New System.Drawing.Point(8, 22)
		Me.BttnPathClient1.Name = EncodedStrings.LoadString(-503803523)
		Me.BttnPathClient1.Size = New System.Drawing.Size(64, 23)
		Me.BttnPathClient1.TabIndex = 1
		Me.BttnPathClient1.Text = EncodedStrings.LoadString(-503803844)
		Me.BttnPathClient1.UseVisualStyleBackColor = True
		'
		'BttnClearPathClient1
		'
		Me.BttnClearPathClient1.Location = New System.Drawing.Point(78, 22)
		Me.BttnClearPathClient1.Name = EncodedStrings.LoadString(-503800189)
		Me.BttnClearPathClient1.Size = New System.Drawing.Size(23, 23)
		Me.BttnClearPathClient1.TabIndex = 2
		Me.BttnClearPathClient1.Text = EncodedStrings.LoadString(-503803656)
		Me.BttnClearPathClient1.UseVisualStyleBackColor = True
		'
		'LblPathClient1
		'
		Me.LblPathClient1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.LblPathClient1.Location = New System.Drawing.Point(108, 23)
		Me.LblPathClient1.Name = EncodedStrings.LoadString(-503800148)
		Me.LblPathClient1.Size = New System.Drawing.Size(475, 21)
		Me.LblPathClient1.TabIndex = 3
		Me.LblPathClient1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'GrpPathsOp
		'
		Me.GrpPathsOp.Controls.Add(Me.LblPathServerOp)
		Me.GrpPathsOp.Controls.Add(Me.BttnClearPathServerOp)
		Me.GrpPathsOp.Controls.Add(Me.BttnPathServerOp)
		Me.GrpPathsOp.Controls.Add(Me.BttnPathClientOp)
		Me.GrpPathsOp.Controls.Add(Me.BttnClearPathClientOp)
		Me.GrpPathsOp.Controls.Add(Me.LblPathClientOp)
		Me.GrpPathsOp.Location = New System.Drawing.Point(12, 173)
		Me.GrpPathsOp.Name = EncodedStrings.LoadString(-503800141)
		Me.GrpPathsOp.Size = New System.Drawing.Size(592, 85)
		Me.GrpPathsOp.TabIndex = 11
		Me.GrpPathsOp.TabStop = False
		Me.GrpPathsOp.Text = EncodedStrings.LoadString(-503800126)
		'
		'LblPathServerOp
		'
		Me.LblPathServerOp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.LblPathServerOp.Location = New System.Drawing.Point(108, 52)
		Me.LblPathServerOp.Name = EncodedStrings.LoadString(-503800068)
		Me.LblPathServerOp.Size = New System.Drawing.Size(475, 21)
		Me.LblPathServerOp.TabIndex = 17
		Me.LblPathServerOp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'BttnClearPathServerOp
		'
		Me.BttnClearPathServerOp.Location = New System.Drawing.Point(78, 51)
		Me.BttnClearPathServerOp.Name = EncodedStrings.LoadString(-503800318)
		Me.BttnClearPathServerOp.Size = New System.Drawing.Size(23, 23)
		Me.BttnClearPathServerOp.TabIndex = 16
		Me.BttnClearPathServerOp.Text = EncodedStrings.LoadString(-503803656)
		Me.BttnClearPathServerOp.UseVisualStyleBackColor = True
		'
		'BttnPathServerOp
		'
		Me.BttnPathServerOp.Location = New System.Drawing.Point(8, 51)
		Me.BttnPathServerOp.Name = EncodedStrings.LoadString(-503800274)
		Me.BttnPathServerOp.Size = New System.Drawing.Size(64, 23)
		Me.BttnPathServerOp.TabIndex = 15
		Me.BttnPathServerOp.Text = EncodedStrings.LoadString(-503803898)
		Me.BttnPathServerOp.UseVisualStyleBackColor = True
		'
		'BttnPathClientOp
		'
		Me.BttnPathClientOp.Location = New System.Drawing.Point(8, 22)
		Me.BttnPathClientOp.Name = EncodedStrings.LoadString(-503800265)
		Me.BttnPathClientOp.Size = New System.Drawing.Size(64, 23)
		Me.BttnPathClientOp.TabIndex = 12
		Me.BttnPathClientOp.Text = EncodedStrings.LoadString(-503803844)
		Me.BttnPathClientOp.UseVisualStyleBackColor = True
		'
		'BttnClearPathClientOp
		'
		Me.BttnClearPathClientOp.Location = New System.Drawing.Point(78, 22)
		Me.BttnClearPathClientOp.Name = EncodedStrings.LoadString(-503800228)
		Me.BttnClearPathClientOp.Size = New System.Drawing.Size(23, 23)
		Me.BttnClearPathClientOp.TabIndex = 13
		Me.BttnClearPathClientOp.Text = EncodedStrings.LoadString(-503803656)
		Me.BttnClearPathClientOp.UseVisualStyleBackColor = True
		'
		'LblPathClientOp
		'
		Me.LblPathClientOp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.LblPathClientOp.Location = New System.Drawing.Point(108, 23)
		Me.LblPathClientOp.Name = EncodedStrings.LoadString(-503800200)
		Me.LblPathClientOp.Size = New System.Drawing.Size(475, 21)
		Me.LblPathClientOp.TabIndex = 14
		Me.LblPathClientOp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'TabServices
		'
		Me.TabServices.Controls.Add(Me.GrpRemote)
		Me.TabServices.Controls.Add(Me.GrpLocal)
		Me.TabServices.Location = New System.Drawing.Point(4, 22)
		Me.TabServices.Name = EncodedStrings.LoadString(-503799922)
		Me.TabServices.Size = New System.Drawing.Size(616, 396)
		Me.TabServices.TabIndex = 3
		Me.TabServices.Text = EncodedStrings.LoadString(-503799920)
		'
		'GrpRemote
		'
		Me.GrpRemote.Controls.Add(Me.TxtIrc)
		Me.GrpRemote.Controls.Add(Me.LblIrc)
		Me.GrpRemote.Controls.Add(Me.TxtGamespy)
		Me.GrpRemote.Controls.Add(Me.LblGamespy)
		Me.GrpRemote.Controls.Add(Me.TxtHttp)
		Me.GrpRemote.Controls.Add(Me.LblHttp)
		Me.GrpRemote.Controls.Add(Me.TxtDirectory)
		Me.GrpRemote.Controls.Add(Me.LblDirectory)
		Me.GrpRemote.Location = New System.Drawing.Point(12, 168)
		Me.GrpRemote.Name = EncodedStrings.LoadString(-503799898)
		Me.GrpRemote.Size = New System.Drawing.Size(592, 139)
		Me.GrpRemote.TabIndex = 8
		Me.GrpRemote.TabStop = False
		Me.GrpRemote.Text = EncodedStrings.LoadString(-503799882)
		'
		'TxtIrc
		'
		Me.TxtIrc.Location = New System.Drawing.Point(103, 107)
		Me.TxtIrc.Name = EncodedStrings.LoadString(-503799841)
		Me.TxtIrc.Size = New System.Drawing.Size(262, 20)
		Me.TxtIrc.TabIndex = 16
		'
		'LblIrc
		'
		Me.LblIrc.Location = New System.Drawing.Point(8, 110)
		Me.LblIrc.Name = EncodedStrings.LoadString(-503799830)
		Me.LblIrc.Size = New System.Drawing.Size(92, 13)
		Me.LblIrc.TabIndex = 15
		Me.LblIrc.Text = EncodedStrings.LoadString(-503799815)
		'
		'TxtGamespy
		'
		Me.TxtGamespy.Location = New System.Drawing.Point(103, 79)
		Me.TxtGamespy.Name = EncodedStrings.LoadString(-503800050)
		Me.TxtGamespy.Size = New System.Drawing.Size(262, 20)
		Me.TxtGamespy.TabIndex = 14
		'
		'LblGamespy
		'
		Me.LblGamespy.Location = New System.Drawing.Point(8, 82)
		Me.LblGamespy.Name = EncodedStrings.LoadString(-503800047)
		Me.LblGamespy.Size = New System.Drawing.Size(92, 13)
		Me.LblGamespy.TabIndex = 13
		Me.LblGamespy.Text = EncodedStrings.LoadString(-503800032)
		'
		'TxtHttp
		'
		Me.TxtHttp.Location = New System.Drawing.Point(103, 51)
		Me.TxtHttp.Name = EncodedStrings.LoadString(-503800010)
		Me.TxtHttp.Size = New System.Drawing.Size(262, 20)
		Me.TxtHttp.TabIndex = 12
		'
		'LblHttp
		'
		Me.LblHttp.Location = New System.Drawing.Point(8, 54)
		Me.LblHttp.Name = EncodedStrings.LoadString(-503799996)
		Me.LblHttp.Size = New System.Drawing.Size(92, 13)
		Me.LblHttp.TabIndex = 11
		Me.LblHttp.Text = EncodedStrings.LoadString(-503799982)
		'
		'TxtDirectory
		'
		Me.TxtDirectory.Location = New System.Drawing.Point(103, 23)
		Me.TxtDirectory.Name = EncodedStrings.LoadString(-503799964)
		Me.TxtDirectory.Size = New System.Drawing.Size(262, 20)
		Me.TxtDirectory.TabIndex = 10
		'
		'LblDirectory
		'
		Me.LblDirectory.Location = New System.Drawing.Point(8, 26)
		Me.LblDirectory.Name = EncodedStrings.LoadString(-503800695)
		Me.LblDirectory.Size = New System.Drawing.Size(92, 13)
		Me.LblDirectory.TabIndex = 9
		Me.LblDirectory.Text = EncodedStrings.LoadString(-503800678)
		'
		'GrpLocal
		'
		Me.GrpLocal.Controls.Add(Me.LblLocalIp)
		Me.GrpLocal.Controls.Add(Me.BttnLocalIp)
		Me.GrpLocal.Controls.Add(Me.CbLocalIp)
		Me.GrpLocal.Controls.Add(Me.ChkIrc)
		Me.GrpLocal.Controls.Add(Me.ChkGamespy)
		Me.GrpLocal.Controls.Add(Me.ChkDirectory)
		Me.GrpLocal.Controls.Add(Me.ChkHttp)
		Me.GrpLocal.Location = New System.Drawing.Point(12, 12)
		Me.GrpLocal.Name = EncodedStrings.LoadString(-503800670)
		Me.GrpLocal.Size = New System.Drawing.Size(592, 146)
		Me.GrpLocal.TabIndex = 0
		Me.GrpLocal.TabStop = False
		Me.GrpLocal.Text = EncodedStrings.LoadString(-503800653)
		'
		'LblLocalIp
		'
		Me.LblLocalIp.Location = New System.Drawing.Point(8, 27)
		Me.LblLocalIp.Name = EncodedStrings.LoadString(-503800634)
		Me.LblLocalIp.Size = New System.Drawing.Size(20, 13)
		Me.LblLocalIp.TabIndex = 1
		Me.LblLocalIp.Text = EncodedStrings.LoadString(-503800599)
		'
		'BttnLocalIp
		'
		Me.BttnLocalIp.Location = New System.Drawing.Point(199, 22)
		Me.BttnLocalIp.Name = EncodedStrings.LoadString(-503800605)
		Me.BttnLocalIp.Size = New System.Drawing.Size(23, 23)
		Me.BttnLocalIp.TabIndex = 3
		Me.BttnLocalIp.Text = EncodedStrings.LoadString(-503800587)
		Me.BttnLocalIp.UseVisualStyleBackColor = True
		'
		'CbLocalIp
		'
		Me.CbLocalIp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CbLocalIp.Location = New System.Drawing.Point(34, 23)
		Me.CbLocalIp.Name = EncodedStrings.LoadString(-503800819)
		Me.CbLocalIp.Size = New System.Drawing.Size(158, 21)
		Me.CbLocalIp.Sorted = True
		Me.CbLocalIp.TabIndex = 2
		'
		'ChkIrc
		'
		Me.ChkIrc.Location = New System.Drawing.Point(9, 120)
		Me.ChkIrc.Name = EncodedStrings.LoadString(-503800803)
		Me.ChkIrc.Size = New System.Drawing.Size(128, 17)
		Me.ChkIrc.TabIndex = 7
		Me.ChkIrc.Text = EncodedStrings.LoadString(-503800792)
		Me.ChkIrc.UseVisualStyleBackColor = True
		'
		'ChkGamespy
		'
		Me.ChkGamespy.Location = New System.Drawing.Point(9, 99)
		Me.ChkGamespy.Name = EncodedStrings.LoadString(-503800779)
		Me.ChkGamespy.Size = New System.Drawing.Size(128, 17)
		Me.ChkGamespy.TabIndex = 6
		Me.ChkGamespy.Text = EncodedStrings.LoadString(-503800764)
		Me.ChkGamespy.UseVisualStyleBackColor = True
		'
		'ChkDirectory
		'
		Me.ChkDirectory.Location = New System.Drawing.Point(9, 57)
		Me.ChkDirectory.Name = EncodedStrings.LoadString(-503800722)
		Me.ChkDirectory.Size = New System.Drawing.Size(126, 17)
		Me.ChkDirectory.TabIndex = 4
		Me.ChkDirectory.Text = EncodedStrings.LoadString(-503800717)
		Me.ChkDirectory.UseVisualStyleBackColor = True
		'
		'ChkHttp
		'
		Me.ChkHttp.Location = New System.Drawing.Point(9, 78)
		Me.ChkHttp.Name = EncodedStrings.LoadString(-503800417)
		Me.ChkHttp.Size = New System.Drawing.Size(106, 17)
		Me.ChkHttp.TabIndex = 5
		Me.ChkHttp.Text = EncodedStrings.LoadString(-503800403)
		Me.ChkHttp.UseVisualStyleBackColor = True
		'
		'TabMotds
		'
		Me.TabMotds.Controls.Add(Me.GrpMotd3)
		Me.TabMotds.Controls.Add(Me.GrpMotdOp)
		Me.TabMotds.Controls.Add(Me.GrpMotdEaw)
		Me.TabMotds.Controls.Add(Me.GrpMotdSys)
		Me.TabMotds.Location = New System.Drawing.Point(4, 22)
		Me.TabMotds.Name = EncodedStrings.LoadString(-503800397)
		Me.TabMotds.Size = New System.Drawing.Size(616, 396)
		Me.TabMotds.TabIndex = 4
		Me.TabMotds.Text = EncodedStrings.LoadString(-503800384)
		'
		'GrpMotd3
		'
		Me.GrpMotd3.Controls.Add(Me.TxtMotd3)
		Me.GrpMotd3.Location = New System.Drawing.Point(12, 315)
		Me.GrpMotd3.Name = EncodedStrings.LoadString(-503800368)
		Me.GrpMotd3.Size = New System.Drawing.Size(592, 91)
		Me.GrpMotd3.TabIndex = 6
		Me.GrpMotd3.TabStop = False
		Me.GrpMotd3.Text = EncodedStrings.LoadString(-503803730)
		'
		'TxtMotd3
		'
		Me.TxtMotd3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.TxtMotd3.Location = New System.Drawing.Point(9, 23)
		Me.TxtMotd3.Multiline = True
		Me.TxtMotd3.Name = EncodedStrings.LoadString(-503800351)
		Me.TxtMotd3.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.TxtMotd3.Size = New System.Drawing.Size(574, 56)
		Me.TxtMotd3.TabIndex = 7
		'
		'GrpMotdOp
		'
		Me.GrpMotdOp.Controls.Add(Me.TxtMotdOp)
		Me.GrpMotdOp.Location = New System.Drawing.Point(12, 214)
		Me.GrpMotdOp.Name = EncodedStrings.LoadString(-503800322)
		Me.GrpMotdOp.Size = New System.Drawing.Size(592, 91)
		Me.GrpMotdOp.TabIndex = 4
		Me.GrpMotdOp.TabStop = False
		Me.GrpMotdOp.Text = EncodedStrings.LoadString(-503800126)
		'
		'TxtMotdOp
		'
		Me.TxtMotdOp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.TxtMotdOp.Location = New System.Drawing.Point(9, 23)
		Me.TxtMotdOp.Multiline = True
		Me.TxtMotdOp.Name = EncodedStrings.LoadString(-503800562)
		Me.TxtMotdOp.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.TxtMotdOp.Size = New System.Drawing.Size(574, 56)
		Me.TxtMotdOp.TabIndex = 5
		'
		'GrpMotdEaw
		'
		Me.GrpMotdEaw.Controls.Add(Me.TxtMotdEaw)
		Me.GrpMotdEaw.Location = New System.Drawing.Point(12, 113)
		Me.GrpMotdEaw.Name = EncodedStrings.LoadString(-503800546)
		Me.GrpMotdEaw.Size = New System.Drawing.Size(592, 91)
		Me.GrpMotdEaw.TabIndex = 2
		Me.GrpMotdEaw.TabStop = False
		Me.GrpMotdEaw.Text = EncodedStrings.LoadString(-503803506)
		'
		'TxtMotdEaw
		'
		Me.TxtMotdEaw.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.TxtMotdEaw.Location = New System.Drawing.Point(9, 23)
		Me.TxtMotdEaw.Multiline = True
		Me.TxtMotdEaw.Name = EncodedStrings.LoadString(-503800543)
		Me.TxtMotdEaw.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.TxtMotdEaw.Size = New System.Drawing.Size(574, 56)
		Me.TxtMotdEaw.TabIndex = 3
		'
		'GrpMotdSys
		'
		Me.GrpMotdSys.Controls.Add(Me.TxtMotdSys)
		Me.GrpMotdSys.Location = New System.Drawing.Point(12, 12)
		Me.GrpMotdSys.Name = EncodedStrings.LoadString(-503800528)
		Me.GrpMotdSys.Size = New System.Drawing.Size(592, 91)
		Me.GrpMotdSys.TabIndex = 0
		Me.GrpMotdSys.TabStop = False
		Me.GrpMotdSys.Text = EncodedStrings.LoadString(-503796770)
		'
		'TxtMotdSys
		'
		Me.TxtMotdSys.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.TxtMotdSys.Location = New System.Drawing.Point(9, 23)
		Me.TxtMotdSys.Multiline = True
		Me.TxtMotdSys.Name = EncodedStrings.LoadString(-503800509)
		Me.TxtMotdSys.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.TxtMotdSys.Size = New System.Drawing.Size(574, 56)
		Me.TxtMotdSys.TabIndex = 1
		'
		'DlgFile
		'
		Me.DlgFile.AutoUpgradeEnabled = False
		'
		'SttMain
		'
		Me.SttMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TtsServices})
		Me.SttMain.Location = New System.Drawing.Point(0, 422)
		Me.SttMain.Name = EncodedStrings.LoadString(-503800494)
		Me.SttMain.Size = New System.Drawing.Size(624, 22)
		Me.SttMain.TabIndex = 5
		'
		'TtsServices
		'
		Me.TtsServices.Name = EncodedStrings.LoadString(-503800480)
		Me.TtsServices.Size = New System.Drawing.Size(0, 17)
		'
		'frmMain
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(624, 444)
		Me.Controls.Add(Me.SttMain)
		Me.Controls.Add(Me.CtrlMain)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.MaximizeBox = False
		Me.Name = EncodedStrings.LoadString(-503800462)
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.CtrlMain.ResumeLayout(False)
		Me.TabMain.ResumeLayout(False)
		Me.TabMain.PerformLayout()
		Me.TabGames.ResumeLayout(False)
		Me.GrpSound.ResumeLayout(False)
		CType(Me.TrbVoice, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TrbMusic, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TrbMaster, System.ComponentModel.ISupportInitialize).EndInit()
		Me.GrpVideo.ResumeLayout(False)
		Me.GrpVideo.PerformLayout()
		Me.TabLocations.ResumeLayout(False)
		Me.GrpPaths3.ResumeLayout(False)
		Me.GrpPathsEaw.ResumeLayout(False)
		Me.GrpPaths1.ResumeLayout(False)
		Me.GrpPathsOp.ResumeLayout(False)
		Me.TabServices.ResumeLayout(False)
		Me.GrpRemote.ResumeLayout(False)
		Me.GrpRemote.PerformLayout()
		Me.GrpLocal.ResumeLayout(False)
		Me.TabMotds.ResumeLayout(False)
		Me.GrpMotd3.ResumeLayout(False)
		Me.GrpMotd3.PerformLayout()
		Me.GrpMotdOp.ResumeLayout(False)
		Me.GrpMotdOp.PerformLayout()
		Me.GrpMotdEaw.ResumeLayout(False)
		Me.GrpMotdEaw.PerformLayout()
		Me.GrpMotdSys.ResumeLayout(False)
		Me.GrpMotdSys.PerformLayout()
		Me.SttMain.ResumeLayout(False)
		Me.SttMain.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents CtrlMain As System.Windows.Forms.TabControl
	Friend WithEvents TabMain As System.Windows.Forms.TabPage
	Friend WithEvents LblApplication As System.Windows.Forms.Label
	Friend WithEvents CbApplication As System.Windows.Forms.ComboBox
	Friend WithEvents BttnStart As System.Windows.Forms.Button
	Friend WithEvents TabServices As System.Windows.Forms.TabPage
	Friend WithEvents TabMotds As System.Windows.Forms.TabPage
	Friend WithEvents TabLocations As System.Windows.Forms.TabPage
	Friend WithEvents GrpPathsOp As System.Windows.Forms.GroupBox
	Friend WithEvents BttnPathClientOp As System.Windows.Forms.Button
	Friend WithEvents BttnClearPathClientOp As System.Windows.Forms.Button
	Friend WithEvents LblPathClientOp As System.Windows.Forms.Label
	Friend WithEvents LblPathServerOp As System.Windows.Forms.Label
	Friend WithEvents BttnClearPathServerOp As System.Windows.Forms.Button
	Friend WithEvents BttnPathServerOp As System.Windows.Forms.Button
	Friend WithEvents GrpPaths3 As System.Windows.Forms.GroupBox
	Friend WithEvents LblPathServer3 As System.Windows.Forms.Label
	Friend WithEvents BttnClearPathServer3 As System.Windows.Forms.Button
	Friend WithEvents BttnPathServer3 As System.Windows.Forms.Button
	Friend WithEvents BttnPathClient3 As System.Windows.Forms.Button
	Friend WithEvents BttnClearPathClient3 As System.Windows.Forms.Button
	Friend WithEvents LblPathClient3 As System.Windows.Forms.Label
	Friend WithEvents GrpPathsEaw As System.Windows.Forms.GroupBox
	Friend WithEvents LblPathServerEaw As System.Windows.Forms.Label
	Friend WithEvents BttnClearPathServerEaw As System.Windows.Forms.Button
	Friend WithEvents BttnPathServerEaw As System.Windows.Forms.Button
	Friend WithEvents BttnPathClientEaw As System.Windows.Forms.Button
	Friend WithEvents BttnClearPathClientEaw As System.Windows.Forms.Button
	Friend WithEvents LblPathClientEaw As System.Windows.Forms.Label
	Friend WithEvents GrpPaths1 As System.Windows.Forms.GroupBox
	Friend WithEvents BttnPathClient1 As System.Windows.Forms.Button
	Friend WithEvents BttnClearPathClient1 As System.Windows.Forms.Button
	Friend WithEvents LblPathClient1 As System.Windows.Forms.Label
	Friend WithEvents GrpLocal As System.Windows.Forms.GroupBox
	Friend WithEvents LblLocalIp As System.Windows.Forms.Label
	Friend WithEvents BttnLocalIp As System.Windows.Forms.Button
	Friend WithEvents CbLocalIp As System.Windows.Forms.ComboBox
	Friend WithEvents ChkIrc As System.Windows.Forms.CheckBox
	Friend WithEvents ChkGamespy As System.Windows.Forms.CheckBox
	Friend WithEvents ChkDirectory As System.Windows.Forms.CheckBox
	Friend WithEvents ChkHttp As System.Windows.Forms.CheckBox
	Friend WithEvents GrpMotdEaw As System.Windows.Forms.GroupBox
	Friend WithEvents TxtMotdEaw As System.Windows.Forms.TextBox
	Friend WithEvents GrpMotdSys As System.Windows.Forms.GroupBox
	Friend WithEvents TxtMotdSys As System.Windows.Forms.TextBox
	Friend WithEvents GrpMotd3 As System.Windows.Forms.GroupBox
	Friend WithEvents TxtMotd3 As System.Windows.Forms.TextBox
	Friend WithEvents GrpMotdOp As System.Windows.Forms.GroupBox
	Friend WithEvents TxtMotdOp As System.Windows.Forms.TextBox
	Friend WithEvents GrpRemote As System.Windows.Forms.GroupBox
	Friend WithEvents LblDirectory As System.Windows.Forms.Label
	Friend WithEvents TxtDirectory As System.Windows.Forms.TextBox
	Friend WithEvents TxtIrc As System.Windows.Forms.TextBox
	Friend WithEvents LblIrc As System.Windows.Forms.Label
	Friend WithEvents TxtGamespy As System.Windows.Forms.TextBox
	Friend WithEvents LblGamespy As System.Windows.Forms.Label
	Friend WithEvents TxtHttp As System.Windows.Forms.TextBox
	Friend WithEvents LblHttp As System.Windows.Forms.Label
	Friend WithEvents TabGames As System.Windows.Forms.TabPage
	Friend WithEvents GrpVideo As System.Windows.Forms.GroupBox
	Friend WithEvents LblResolution As System.Windows.Forms.Label
	Friend WithEvents ChkWindowed As System.Windows.Forms.CheckBox
	Friend WithEvents ChkFps As System.Windows.Forms.CheckBox
	Friend WithEvents ChkSpacedust As System.Windows.Forms.CheckBox
	Friend WithEvents ChkBackdrop As System.Windows.Forms.CheckBox
	Friend WithEvents ChkSoftware As System.Windows.Forms.CheckBox
	Friend WithEvents CbResolution As System.Windows.Forms.ComboBox
	Friend WithEvents DlgFile As System.Windows.Forms.OpenFileDialog
	Friend WithEvents SttMain As System.Windows.Forms.StatusStrip
	Friend WithEvents TtsServices As System.Windows.Forms.ToolStripStatusLabel
	Friend WithEvents GrpSound As System.Windows.Forms.GroupBox
	Friend WithEvents TrbVoice As System.Windows.Forms.TrackBar
	Friend WithEvents LblVoice As System.Windows.Forms.Label
	Friend WithEvents TrbMusic As System.Windows.Forms.TrackBar
	Friend WithEvents LblMusic As System.Windows.Forms.Label
	Friend WithEvents TrbMaster As System.Windows.Forms.TrackBar
	Friend WithEvents LblMaster As System.Windows.Forms.Label
	Friend WithEvents ChkNetsh As System.Windows.Forms.CheckBox

End Class
