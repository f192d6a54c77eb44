Partial Class frmManager
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmManager))
        Me.ilMain = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlSplash = New System.Windows.Forms.Panel()
        Me.pnlActivationMessages = New System.Windows.Forms.Panel()
        Me.lblStartupStatus = New System.Windows.Forms.Label()
        Me.picSplashLogo = New System.Windows.Forms.PictureBox()
        Me.pnlMaster = New System.Windows.Forms.Panel()
        Me.picMiniLogo = New System.Windows.Forms.PictureBox()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.pnlDivider_Tracking = New System.Windows.Forms.Panel()
        Me.ucMainNavBar1 = New ValleMex.ucMainNavBar()
        Me.pnlRunControls = New System.Windows.Forms.Panel()
        Me.pnlDashboard = New System.Windows.Forms.Panel()
        Me.tbrMain = New ValleMex.ccToolbar()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.tbrDiag = New ValleMex.ccToolbar()
        Me.ucTriggerView_FTMgr1 = New FoxHub.ucTriggerView_FTMgr()
        Me.ucCredentialView_FTMgr1 = New FoxHub.ucCredentialView_FTMgr()
        Me.ucScheduleView_FTMgr1 = New FoxHub.ucScheduleView_FTMgr()
        Me.ucHistoryView_FTMgr1 = New FoxHub.ucHistoryView_FTMgr()
        Me.ucBotView_FTMgr1 = New FoxHub.ucBotView_FTMgr()
        Me.ucJobView_FTMgr1 = New FoxHub.ucJobView_FTMgr()
        Me.ucRunningView_FTMgr1 = New FoxHub.ucRunningView_FTMgr()
        Me.ucQueueItemView_FTMgr1 = New FoxHub.ucQueueItemView_FTMgr()
        Me.pnlSplash.SuspendLayout()
        CType(Me.picSplashLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMaster.SuspendLayout()
        CType(Me.picMiniLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'ilMain
        '
        Me.ilMain.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ilMain.ImageSize = New System.Drawing.Size(16, 16)
        Me.ilMain.TransparentColor = System.Drawing.Color.Transparent
        '
        'pnlSplash
        '
        Me.pnlSplash.BackColor = System.Drawing.Color.Red
        Me.pnlSplash.Controls.Add(Me.pnlActivationMessages)
        Me.pnlSplash.Controls.Add(Me.lblStartupStatus)
        Me.pnlSplash.Controls.Add(Me.picSplashLogo)
        Me.pnlSplash.Location = New System.Drawing.Point(13, 57)
        Me.pnlSplash.Name = "pnlSplash"
        Me.pnlSplash.Size = New System.Drawing.Size(188, 246)
        Me.pnlSplash.TabIndex = 31
        '
        'pnlActivationMessages
        '
        Me.pnlActivationMessages.Location = New System.Drawing.Point(19, 122)
        Me.pnlActivationMessages.Name = "pnlActivationMessages"
        Me.pnlActivationMessages.Size = New System.Drawing.Size(136, 98)
        Me.pnlActivationMessages.TabIndex = 2
        '
        'lblStartupStatus
        '
        Me.lblStartupStatus.AutoSize = True
        Me.lblStartupStatus.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStartupStatus.ForeColor = System.Drawing.Color.White
        Me.lblStartupStatus.Location = New System.Drawing.Point(14, 94)
        Me.lblStartupStatus.Name = "lblStartupStatus"
        Me.lblStartupStatus.Size = New System.Drawing.Size(141, 25)
        Me.lblStartupStatus.TabIndex = 1
        Me.lblStartupStatus.Text = "[Startup Status]"
        '
        'picSplashLogo
        '
        Me.picSplashLogo.BackColor = System.Drawing.Color.White
        Me.picSplashLogo.Location = New System.Drawing.Point(17, 17)
        Me.picSplashLogo.Name = "picSplashLogo"
        Me.picSplashLogo.Size = New System.Drawing.Size(138, 74)
        Me.picSplashLogo.TabIndex = 0
        Me.picSplashLogo.TabStop = False
        '
        'pnlMaster
        '
        Me.pnlMaster.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.pnlMaster.Controls.Add(Me.picMiniLogo)
        Me.pnlMaster.Controls.Add(Me.pnlMain)
        Me.pnlMaster.Controls.Add(Me.pnlDashboard)
        Me.pnlMaster.Controls.Add(Me.tbrMain)
        Me.pnlMaster.Location = New System.Drawing.Point(207, 57)
        Me.pnlMaster.Name = "pnlMaster"
        Me.pnlMaster.Size = New System.Drawing.Size(705, 415)
        Me.pnlMaster.TabIndex = 32
        '
        'picMiniLogo
        '
        Me.picMiniLogo.BackColor = System.Drawing.Color.White
        Me.picMiniLogo.Location = New System.Drawing.Point(33, 17)
        Me.picMiniLogo.Name = "picMiniLogo"
        Me.picMiniLogo.Size = New System.Drawing.Size(47, 33)
        Me.picMiniLogo.TabIndex = 37
        Me.picMiniLogo.TabStop = False
        '
        'pnlMain
        '
        Me.pnlMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.pnlMain.Controls.Add(Me.ucQueueItemView_FTMgr1)
        Me.pnlMain.Controls.Add(Me.ucTriggerView_FTMgr1)
        Me.pnlMain.Controls.Add(Me.ucCredentialView_FTMgr1)
        Me.pnlMain.Controls.Add(Me.ucScheduleView_FTMgr1)
        Me.pnlMain.Controls.Add(Me.pnlDivider_Tracking)
        Me.pnlMain.Controls.Add(Me.ucMainNavBar1)
        Me.pnlMain.Controls.Add(Me.ucHistoryView_FTMgr1)
        Me.pnlMain.Controls.Add(Me.ucBotView_FTMgr1)
        Me.pnlMain.Controls.Add(Me.ucJobView_FTMgr1)
        Me.pnlMain.Controls.Add(Me.ucRunningView_FTMgr1)
        Me.pnlMain.Controls.Add(Me.pnlRunControls)
        Me.pnlMain.Location = New System.Drawing.Point(17, 122)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(663, 278)
        Me.pnlMain.TabIndex = 36
        '
        'pnlDivider_Tracking
        '
        Me.pnlDivider_Tracking.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.pnlDivider_Tracking.Location = New System.Drawing.Point(395, 35)
        Me.pnlDivider_Tracking.Name = "pnlDivider_Tracking"
        Me.pnlDivider_Tracking.Size = New System.Drawing.Size(16, 63)
        Me.pnlDivider_Tracking.TabIndex = 45
        '
        'ucMainNavBar1
        '
        Me.ucMainNavBar1.BackColor = System.Drawing.Color.Aqua
        Me.ucMainNavBar1.BlackedOut = False
        Me.ucMainNavBar1.CurrentMgrView = FOXEnum.genmMgrView.enmMgrAll
        Me.ucMainNavBar1.Diag = Nothing
        Me.ucMainNavBar1.DrawHeader = False
        Me.ucMainNavBar1.ExperienceLevel = FOXEnum.genmExperienceLevel.enmMgrBasic
        Me.ucMainNavBar1.Location = New System.Drawing.Point(16, 18)
        Me.ucMainNavBar1.MainImageList = Nothing
        Me.ucMainNavBar1.ManagerView = False
        Me.ucMainNavBar1.Name = "ucMainNavBar1"
        Me.ucMainNavBar1.Session = Nothing
        Me.ucMainNavBar1.ShowFutureFeatures = False
        Me.ucMainNavBar1.Size = New System.Drawing.Size(75, 189)
        Me.ucMainNavBar1.TabIndex = 44
        '
        'pnlRunControls
        '
        Me.pnlRunControls.BackColor = System.Drawing.Color.Black
        Me.pnlRunControls.Location = New System.Drawing.Point(16, 219)
        Me.pnlRunControls.Name = "pnlRunControls"
        Me.pnlRunControls.Size = New System.Drawing.Size(630, 40)
        Me.pnlRunControls.TabIndex = 35
        '
        'pnlDashboard
        '
        Me.pnlDashboard.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.pnlDashboard.Location = New System.Drawing.Point(17, 56)
        Me.pnlDashboard.Name = "pnlDashboard"
        Me.pnlDashboard.Size = New System.Drawing.Size(663, 58)
        Me.pnlDashboard.TabIndex = 17
        '
        'tbrMain
        '
        Me.tbrMain.BackcolorExpanded = System.Drawing.Color.White
        Me.tbrMain.BackcolorHovered = System.Drawing.Color.DarkBlue
        Me.tbrMain.BlackedOut = False
        Me.tbrMain.BlackOutColor = System.Drawing.Color.FromArgb(CType(CType(200, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.tbrMain.ColorStyle = ValleMex.ccToolbar.genmToolbarColorStyle.enmFOXGreyWhite
        Me.tbrMain.ControlCore = Nothing
        Me.tbrMain.ForecolorExpanded = System.Drawing.Color.Black
        Me.tbrMain.ForecolorHovered = System.Drawing.Color.White
        Me.tbrMain.LabelDimmedForecolor = System.Drawing.Color.Gray
        Me.tbrMain.LabelForecolor = System.Drawing.Color.Gray
        Me.tbrMain.LineColor = System.Drawing.Color.Gray
        Me.tbrMain.Location = New System.Drawing.Point(17, 17)
        Me.tbrMain.MenuBackcolor = System.Drawing.Color.Gray
        Me.tbrMain.MenuBackcolorHovered = System.Drawing.Color.Blue
        Me.tbrMain.MenuForecolor = System.Drawing.Color.Black
        Me.tbrMain.MenuForecolorHovered = System.Drawing.Color.Black
        Me.tbrMain.MenuLineColor = System.Drawing.Color.Black
        Me.tbrMain.Name = "tbrMain"
        Me.tbrMain.Redraw = True
        Me.tbrMain.Size = New System.Drawing.Size(663, 33)
        Me.tbrMain.TabIndex = 28
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Text = "NotifyIcon1"
        Me.NotifyIcon1.Visible = True
        '
        'tbrDiag
        '
        Me.tbrDiag.BackcolorExpanded = System.Drawing.Color.White
        Me.tbrDiag.BackcolorHovered = System.Drawing.Color.DarkBlue
        Me.tbrDiag.BlackedOut = False
        Me.tbrDiag.BlackOutColor = System.Drawing.Color.FromArgb(CType(CType(200, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.tbrDiag.ColorStyle = ValleMex.ccToolbar.genmToolbarColorStyle.enmFOXGreyWhite
        Me.tbrDiag.ControlCore = Nothing
        Me.tbrDiag.ForecolorExpanded = System.Drawing.Color.Black
        Me.tbrDiag.ForecolorHovered = System.Drawing.Color.White
        Me.tbrDiag.LabelDimmedForecolor = System.Drawing.Color.Gray
        Me.tbrDiag.LabelForecolor = System.Drawing.Color.Gray
        Me.tbrDiag.LineColor = System.Drawing.Color.Gray
        Me.tbrDiag.Location = New System.Drawing.Point(13, 14)
        Me.tbrDiag.MenuBackcolor = System.Drawing.Color.Gray
        Me.tbrDiag.MenuBackcolorHovered = System.Drawing.Color.Blue
        Me.tbrDiag.MenuForecolor = System.Drawing.Color.Black
        Me.tbrDiag.MenuForecolorHovered = System.Drawing.Color.Black
        Me.tbrDiag.MenuLineColor = System.Drawing.Color.Black
        Me.tbrDiag.Name = "tbrDiag"
        Me.tbrDiag.Redraw = True
        Me.tbrDiag.Size = New System.Drawing.Size(899, 37)
        Me.tbrDiag.TabIndex = 33
        '
        'ucTriggerView_FTMgr1
        '
        Me.ucTriggerView_FTMgr1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ucTriggerView_FTMgr1.BlackedOut = False
        Me.ucTriggerView_FTMgr1.Bots = Nothing
        Me.ucTriggerView_FTMgr1.CurrentMgrView = FOXEnum.genmMgrView.enmMgrAll
        Me.ucTriggerView_FTMgr1.Diag = Nothing
        Me.ucTriggerView_FTMgr1.ExperienceLevel = FOXEnum.genmExperienceLevel.enmMgrBasic
        Me.ucTriggerView_FTMgr1.Location = New System.Drawing.Point(257, 104)
        Me.ucTriggerView_FTMgr1.MainImageList = Nothing
        Me.ucTriggerView_FTMgr1.MainNavBarWidth = 0
        Me.ucTriggerView_FTMgr1.MgrConfig = Nothing
        Me.ucTriggerView_FTMgr1.Name = "ucTriggerView_FTMgr1"
        Me.ucTriggerView_FTMgr1.QueueItems = Nothing
        Me.ucTriggerView_FTMgr1.Session = Nothing
        Me.ucTriggerView_FTMgr1.ShowFutureFeatures = False
        Me.ucTriggerView_FTMgr1.Size = New System.Drawing.Size(44, 80)
        Me.ucTriggerView_FTMgr1.TabIndex = 48
        '
        'ucCredentialView_FTMgr1
        '
        Me.ucCredentialView_FTMgr1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ucCredentialView_FTMgr1.BlackedOut = False
        Me.ucCredentialView_FTMgr1.CurrentMgrView = FOXEnum.genmMgrView.enmMgrAll
        Me.ucCredentialView_FTMgr1.Diag = Nothing
        Me.ucCredentialView_FTMgr1.ExperienceLevel = FOXEnum.genmExperienceLevel.enmMgrBasic
        Me.ucCredentialView_FTMgr1.Location = New System.Drawing.Point(157, 104)
        Me.ucCredentialView_FTMgr1.MainImageList = Nothing
        Me.ucCredentialView_FTMgr1.Name = "ucCredentialView_FTMgr1"
        Me.ucCredentialView_FTMgr1.Session = Nothing
        Me.ucCredentialView_FTMgr1.ShowFutureFeatures = False
        Me.ucCredentialView_FTMgr1.Size = New System.Drawing.Size(44, 80)
        Me.ucCredentialView_FTMgr1.TabIndex = 47
        '
        'ucScheduleView_FTMgr1
        '
        Me.ucScheduleView_FTMgr1.AddCustomButtons = False
        Me.ucScheduleView_FTMgr1.Blackedout = False
        Me.ucScheduleView_FTMgr1.CurrentMgrView = FOXEnum.genmMgrView.enmMgrAll
        Me.ucScheduleView_FTMgr1.CustomIcon = ""
        Me.ucScheduleView_FTMgr1.CustomText = ""
        Me.ucScheduleView_FTMgr1.Diag = Nothing
        Me.ucScheduleView_FTMgr1.DrawHeader = False
        Me.ucScheduleView_FTMgr1.ExperienceLevel = FOXEnum.genmExperienceLevel.enmMgrBasic
        Me.ucScheduleView_FTMgr1.IconIsThemed = False
        Me.ucScheduleView_FTMgr1.Location = New System.Drawing.Point(157, 18)
        Me.ucScheduleView_FTMgr1.MainImageList = Nothing
        Me.ucScheduleView_FTMgr1.Name = "ucScheduleView_FTMgr1"
        Me.ucScheduleView_FTMgr1.Session = Nothing
        Me.ucScheduleView_FTMgr1.ShowAddButton = False
        Me.ucScheduleView_FTMgr1.ShowFutureFeatures = False
        Me.ucScheduleView_FTMgr1.Size = New System.Drawing.Size(44, 80)
        Me.ucScheduleView_FTMgr1.TabIndex = 46
        Me.ucScheduleView_FTMgr1.UseCustomIcon = False
        Me.ucScheduleView_FTMgr1.UseCustomMessage = False
        '
        'ucHistoryView_FTMgr1
        '
        Me.ucHistoryView_FTMgr1.AddCustomButtons = False
        Me.ucHistoryView_FTMgr1.Blackedout = False
        Me.ucHistoryView_FTMgr1.CurrentMgrView = FOXEnum.genmMgrView.enmMgrAll
        Me.ucHistoryView_FTMgr1.CustomIcon = ""
        Me.ucHistoryView_FTMgr1.CustomText = ""
        Me.ucHistoryView_FTMgr1.Diag = Nothing
        Me.ucHistoryView_FTMgr1.DrawHeader = False
        Me.ucHistoryView_FTMgr1.ExperienceLevel = FOXEnum.genmExperienceLevel.enmMgrBasic
        Me.ucHistoryView_FTMgr1.History = Nothing
        Me.ucHistoryView_FTMgr1.IconIsThemed = False
        Me.ucHistoryView_FTMgr1.Location = New System.Drawing.Point(207, 18)
        Me.ucHistoryView_FTMgr1.MainImageList = Nothing
        Me.ucHistoryView_FTMgr1.Name = "ucHistoryView_FTMgr1"
        Me.ucHistoryView_FTMgr1.QueueItems = Nothing
        Me.ucHistoryView_FTMgr1.Session = Nothing
        Me.ucHistoryView_FTMgr1.ShowClearButton = False
        Me.ucHistoryView_FTMgr1.ShowFutureFeatures = False
        Me.ucHistoryView_FTMgr1.Size = New System.Drawing.Size(44, 80)
        Me.ucHistoryView_FTMgr1.TabIndex = 43
        Me.ucHistoryView_FTMgr1.UseCustomIcon = False
        Me.ucHistoryView_FTMgr1.UseCustomMessage = False
        '
        'ucBotView_FTMgr1
        '
        Me.ucBotView_FTMgr1.AddCustomButtons = False
        Me.ucBotView_FTMgr1.Blackedout = False
        Me.ucBotView_FTMgr1.BotView_Mode = FoxHub.ucBotView_FTMgr.menmBotViewMode.All_Bots
        Me.ucBotView_FTMgr1.CurrentMgrView = FOXEnum.genmMgrView.enmMgrAll
        Me.ucBotView_FTMgr1.CustomIcon = ""
        Me.ucBotView_FTMgr1.CustomText = ""
        Me.ucBotView_FTMgr1.Diag = Nothing
        Me.ucBotView_FTMgr1.DrawHeader = False
        Me.ucBotView_FTMgr1.ExperienceLevel = FOXEnum.genmExperienceLevel.enmMgrBasic
        Me.ucBotView_FTMgr1.IconIsThemed = False
        Me.ucBotView_FTMgr1.Location = New System.Drawing.Point(107, 104)
        Me.ucBotView_FTMgr1.MainImageList = Nothing
        Me.ucBotView_FTMgr1.Name = "ucBotView_FTMgr1"
        Me.ucBotView_FTMgr1.QueueItemID = 0
        Me.ucBotView_FTMgr1.QueueItems = Nothing
        Me.ucBotView_FTMgr1.ScanBotsThread = Nothing
        Me.ucBotView_FTMgr1.Session = Nothing
        Me.ucBotView_FTMgr1.ShowAddButton = False
        Me.ucBotView_FTMgr1.ShowFutureFeatures = False
        Me.ucBotView_FTMgr1.ShowQueueItem = False
        Me.ucBotView_FTMgr1.Size = New System.Drawing.Size(44, 80)
        Me.ucBotView_FTMgr1.TabIndex = 42
        Me.ucBotView_FTMgr1.UseCustomIcon = False
        Me.ucBotView_FTMgr1.UseCustomMessage = False
        '
        'ucJobView_FTMgr1
        '
        Me.ucJobView_FTMgr1.AddCustomButtons = False
        Me.ucJobView_FTMgr1.Blackedout = False
        Me.ucJobView_FTMgr1.CurrentMgrView = FOXEnum.genmMgrView.enmMgrAll
        Me.ucJobView_FTMgr1.CustomIcon = ""
        Me.ucJobView_FTMgr1.CustomText = ""
        Me.ucJobView_FTMgr1.Diag = Nothing
        Me.ucJobView_FTMgr1.DrawHeader = False
        Me.ucJobView_FTMgr1.ExperienceLevel = FOXEnum.genmExperienceLevel.enmMgrBasic
        Me.ucJobView_FTMgr1.IconIsThemed = False
        Me.ucJobView_FTMgr1.Location = New System.Drawing.Point(207, 104)
        Me.ucJobView_FTMgr1.MainImageList = Nothing
        Me.ucJobView_FTMgr1.Name = "ucJobView_FTMgr1"
        Me.ucJobView_FTMgr1.QueueItemsLoading = Nothing
        Me.ucJobView_FTMgr1.Session = Nothing
        Me.ucJobView_FTMgr1.ShowAddButton = False
        Me.ucJobView_FTMgr1.ShowFutureFeatures = False
        Me.ucJobView_FTMgr1.Size = New System.Drawing.Size(44, 80)
        Me.ucJobView_FTMgr1.TabIndex = 41
        Me.ucJobView_FTMgr1.UseCustomIcon = False
        Me.ucJobView_FTMgr1.UseCustomMessage = False
        '
        'ucRunningView_FTMgr1
        '
        Me.ucRunningView_FTMgr1.AddCustomButtons = False
        Me.ucRunningView_FTMgr1.BlackedOut = False
        Me.ucRunningView_FTMgr1.CurrentMgrView = FOXEnum.genmMgrView.enmMgrAll
        Me.ucRunningView_FTMgr1.CustomIcon = ""
        Me.ucRunningView_FTMgr1.CustomText = ""
        Me.ucRunningView_FTMgr1.Diag = Nothing
        Me.ucRunningView_FTMgr1.DiagForm = Nothing
        Me.ucRunningView_FTMgr1.DrawHeader = False
        Me.ucRunningView_FTMgr1.ExperienceLevel = FOXEnum.genmExperienceLevel.enmMgrBasic
        Me.ucRunningView_FTMgr1.History = Nothing
        Me.ucRunningView_FTMgr1.IconIsThemed = False
        Me.ucRunningView_FTMgr1.LoadingQueueItems = False
        Me.ucRunningView_FTMgr1.Location = New System.Drawing.Point(107, 18)
        Me.ucRunningView_FTMgr1.MainImageList = Nothing
        Me.ucRunningView_FTMgr1.Name = "ucRunningView_FTMgr1"
        Me.ucRunningView_FTMgr1.QueueItems = Nothing
        Me.ucRunningView_FTMgr1.QueueItemsLoading = Nothing
        Me.ucRunningView_FTMgr1.Session = Nothing
        Me.ucRunningView_FTMgr1.ShowAddButton = False
        Me.ucRunningView_FTMgr1.ShowFutureFeatures = False
        Me.ucRunningView_FTMgr1.Size = New System.Drawing.Size(44, 80)
        Me.ucRunningView_FTMgr1.TabIndex = 40
        Me.ucRunningView_FTMgr1.UseCustomIcon = False
        Me.ucRunningView_FTMgr1.UseCustomMessage = False
        '
        'ucQueueItemView_FTMgr1
        '
        Me.ucQueueItemView_FTMgr1.BlackedOut = False
        Me.ucQueueItemView_FTMgr1.CurrentMgrView = FOXEnum.genmMgrView.enmMgrAll
        Me.ucQueueItemView_FTMgr1.Diag = Nothing
        Me.ucQueueItemView_FTMgr1.ExperienceLevel = FOXEnum.genmExperienceLevel.enmMgrBasic
        Me.ucQueueItemView_FTMgr1.Location = New System.Drawing.Point(259, 18)
        Me.ucQueueItemView_FTMgr1.MainImageList = Nothing
        Me.ucQueueItemView_FTMgr1.Name = "ucQueueItemView_FTMgr1"
        Me.ucQueueItemView_FTMgr1.Session = Nothing
        Me.ucQueueItemView_FTMgr1.ShowFutureFeatures = False
        Me.ucQueueItemView_FTMgr1.Size = New System.Drawing.Size(44, 80)
        Me.ucQueueItemView_FTMgr1.TabIndex = 49
        '
        'frmManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(941, 505)
        Me.Controls.Add(Me.pnlSplash)
        Me.Controls.Add(Me.pnlMaster)
        Me.Controls.Add(Me.tbrDiag)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmManager"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FoxHub"
        Me.pnlSplash.ResumeLayout(False)
        Me.pnlSplash.PerformLayout()
        CType(Me.picSplashLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMaster.ResumeLayout(False)
        CType(Me.picMiniLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ilMain As System.Windows.Forms.ImageList
    Friend WithEvents pnlSplash As System.Windows.Forms.Panel
    Private WithEvents pnlActivationMessages As System.Windows.Forms.Panel
    Friend WithEvents lblStartupStatus As System.Windows.Forms.Label
    Friend WithEvents picSplashLogo As System.Windows.Forms.PictureBox
    Private WithEvents pnlMaster As System.Windows.Forms.Panel
    Friend WithEvents pnlDashboard As System.Windows.Forms.Panel
    Friend WithEvents tbrMain As ValleMex.ccToolbar
    Friend WithEvents tbrDiag As ValleMex.ccToolbar
    Friend WithEvents pnlRunControls As System.Windows.Forms.Panel
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents picMiniLogo As System.Windows.Forms.PictureBox

    Private Const mintCYTEMEX_FOXHUB_LOGO_LEFT_ADJUST As Integer = 40
    Friend WithEvents ucRunningView_FTMgr1 As ucRunningView_FTMgr
    Friend WithEvents ucJobView_FTMgr1 As ucJobView_FTMgr
    Friend WithEvents ucBotView_FTMgr1 As ucBotView_FTMgr
    Friend WithEvents ucHistoryView_FTMgr1 As ucHistoryView_FTMgr
    Friend WithEvents ucMainNavBar1 As ValleMex.ucMainNavBar
    Friend WithEvents pnlDivider_Tracking As System.Windows.Forms.Panel
    Friend WithEvents ucScheduleView_FTMgr1 As ucScheduleView_FTMgr
    Friend WithEvents ucCredentialView_FTMgr1 As ucCredentialView_FTMgr
    Friend WithEvents ucTriggerView_FTMgr1 As ucTriggerView_FTMgr
    Friend WithEvents ucQueueItemView_FTMgr1 As ucQueueItemView_FTMgr

End Class
