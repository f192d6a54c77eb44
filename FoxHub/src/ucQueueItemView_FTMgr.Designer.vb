<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucQueueItemView_FTMgr
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        On Error GoTo ErrorHandler
        If Not (mobjBrush Is Nothing) Then
            mobjBrush.Dispose()
            mobjBrush = Nothing
        End If

        mobjMainImageList = Nothing
        mobjTheme = Nothing
        mobjSession = Nothing
        mobjMgrConfig = Nothing
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If

        mobjDiag = Nothing

        MyBase.Dispose(disposing)
        On Error GoTo 0
        Exit Sub

ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlLeftPanel = New System.Windows.Forms.Panel()
        Me.ccProgressBar1 = New ValleMex.ccProgressBar()
        Me.pnlSourceIcon = New System.Windows.Forms.Panel()
        Me.ccInfoButtonEditJob = New ValleMex.ccInfoButton()
        Me.CcInfoButtonAddBot = New ValleMex.ccInfoButton()
        Me.lblQueuedValue = New System.Windows.Forms.Label()
        Me.lblQueuedLabel = New System.Windows.Forms.Label()
        Me.lblStartedValue = New System.Windows.Forms.Label()
        Me.lblStartedLabel = New System.Windows.Forms.Label()
        Me.lblDurationValue = New System.Windows.Forms.Label()
        Me.lblDurationLabel = New System.Windows.Forms.Label()
        Me.lblEstimateValue = New System.Windows.Forms.Label()
        Me.lblEstimateLabel = New System.Windows.Forms.Label()
        Me.lblProgressValue = New System.Windows.Forms.Label()
        Me.lblProgressLabel = New System.Windows.Forms.Label()
        Me.lblBotsValue = New System.Windows.Forms.Label()
        Me.lblBotsLabel = New System.Windows.Forms.Label()
        Me.lblSourceValue = New System.Windows.Forms.Label()
        Me.lblSourceLabel = New System.Windows.Forms.Label()
        Me.lblTypeValue = New System.Windows.Forms.Label()
        Me.lblTypeLabel = New System.Windows.Forms.Label()
        Me.ccInfoButtonStatus = New ValleMex.ccInfoButton()
        Me.pnlBreadCrumb1 = New System.Windows.Forms.Panel()
        Me.lblJobName = New System.Windows.Forms.Label()
        Me.ccButtonRunningBreadCrumb = New ValleMex.ccButton()
        Me.UcBotTiles1 = New ValleMex.ucBotTiles()
        Me.pnlLeftPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlLeftPanel
        '
        Me.pnlLeftPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.pnlLeftPanel.Controls.Add(Me.ccProgressBar1)
        Me.pnlLeftPanel.Controls.Add(Me.pnlSourceIcon)
        Me.pnlLeftPanel.Controls.Add(Me.ccInfoButtonEditJob)
        Me.pnlLeftPanel.Controls.Add(Me.CcInfoButtonAddBot)
        Me.pnlLeftPanel.Controls.Add(Me.lblQueuedValue)
        Me.pnlLeftPanel.Controls.Add(Me.lblQueuedLabel)
        Me.pnlLeftPanel.Controls.Add(Me.lblStartedValue)
        Me.pnlLeftPanel.Controls.Add(Me.lblStartedLabel)
        Me.pnlLeftPanel.Controls.Add(Me.lblDurationValue)
        Me.pnlLeftPanel.Controls.Add(Me.lblDurationLabel)
        Me.pnlLeftPanel.Controls.Add(Me.lblEstimateValue)
        Me.pnlLeftPanel.Controls.Add(Me.lblEstimateLabel)
        Me.pnlLeftPanel.Controls.Add(Me.lblProgressValue)
        Me.pnlLeftPanel.Controls.Add(Me.lblProgressLabel)
        Me.pnlLeftPanel.Controls.Add(Me.lblBotsValue)
        Me.pnlLeftPanel.Controls.Add(Me.lblBotsLabel)
        Me.pnlLeftPanel.Controls.Add(Me.lblSourceValue)
        Me.pnlLeftPanel.Controls.Add(Me.lblSourceLabel)
        Me.pnlLeftPanel.Controls.Add(Me.lblTypeValue)
        Me.pnlLeftPanel.Controls.Add(Me.lblTypeLabel)
        Me.pnlLeftPanel.Controls.Add(Me.ccInfoButtonStatus)
        Me.pnlLeftPanel.Location = New System.Drawing.Point(22, 98)
        Me.pnlLeftPanel.Name = "pnlLeftPanel"
        Me.pnlLeftPanel.Size = New System.Drawing.Size(198, 407)
        Me.pnlLeftPanel.TabIndex = 0
        '
        'ccProgressBar1
        '
        Me.ccProgressBar1.BlackedOut = False
        Me.ccProgressBar1.BlackOutColor = System.Drawing.Color.Empty
        Me.ccProgressBar1.ColorMode = ValleMex.ccProgressBar.genmColorMode.SetValueBarColor
        Me.ccProgressBar1.DisplayTextForecolor = System.Drawing.Color.Empty
        Me.ccProgressBar1.DisplayTextLocation = ValleMex.ccProgressBar.genmDisplayTextLocation.Inside
        Me.ccProgressBar1.DisplayTextStyle = ValleMex.ccProgressBar.genmDisplayTextStyle.Normal
        Me.ccProgressBar1.Location = New System.Drawing.Point(42, 89)
        Me.ccProgressBar1.MaxValue = 100
        Me.ccProgressBar1.MinValue = 0
        Me.ccProgressBar1.Name = "ccProgressBar1"
        Me.ccProgressBar1.Size = New System.Drawing.Size(75, 23)
        Me.ccProgressBar1.TabIndex = 20
        Me.ccProgressBar1.Text = "CcProgressBar1"
        Me.ccProgressBar1.TextPrefix = ""
        Me.ccProgressBar1.TextSuffix = ""
        Me.ccProgressBar1.TrackColor = System.Drawing.Color.Gainsboro
        Me.ccProgressBar1.Value = 50
        Me.ccProgressBar1.ValueBarColor = System.Drawing.Color.Blue
        '
        'pnlSourceIcon
        '
        Me.pnlSourceIcon.Location = New System.Drawing.Point(77, 70)
        Me.pnlSourceIcon.Name = "pnlSourceIcon"
        Me.pnlSourceIcon.Size = New System.Drawing.Size(40, 13)
        Me.pnlSourceIcon.TabIndex = 19
        '
        'ccInfoButtonEditJob
        '
        Me.ccInfoButtonEditJob.BackcolorDown = System.Drawing.Color.Empty
        Me.ccInfoButtonEditJob.BackcolorHovered = System.Drawing.Color.Empty
        Me.ccInfoButtonEditJob.BlackedOut = False
        Me.ccInfoButtonEditJob.BlackOutColor = System.Drawing.Color.Empty
        Me.ccInfoButtonEditJob.ButtonType = ValleMex.ccInfoButton.genmButtonType.Color
        Me.ccInfoButtonEditJob.Cursor = System.Windows.Forms.Cursors.Default
        Me.ccInfoButtonEditJob.DividerLineColor = System.Drawing.Color.Empty
        Me.ccInfoButtonEditJob.IconAlignment = ValleMex.ccInfoButton.genmButtonIconAlignment.Center
        Me.ccInfoButtonEditJob.IconKey = Nothing
        Me.ccInfoButtonEditJob.Location = New System.Drawing.Point(29, 349)
        Me.ccInfoButtonEditJob.MainImageList = Nothing
        Me.ccInfoButtonEditJob.Name = "ccInfoButtonEditJob"
        Me.ccInfoButtonEditJob.Padding = New System.Windows.Forms.Padding(5)
        Me.ccInfoButtonEditJob.Size = New System.Drawing.Size(147, 23)
        Me.ccInfoButtonEditJob.TabIndex = 18
        Me.ccInfoButtonEditJob.Text = "ccInfoButtonEditJob"
        Me.ccInfoButtonEditJob.TextAlignment = ValleMex.ccInfoButton.genmButtonTextAlignment.Center
        '
        'CcInfoButtonAddBot
        '
        Me.CcInfoButtonAddBot.BackcolorDown = System.Drawing.Color.Empty
        Me.CcInfoButtonAddBot.BackcolorHovered = System.Drawing.Color.Empty
        Me.CcInfoButtonAddBot.BlackedOut = False
        Me.CcInfoButtonAddBot.BlackOutColor = System.Drawing.Color.Empty
        Me.CcInfoButtonAddBot.ButtonType = ValleMex.ccInfoButton.genmButtonType.Color
        Me.CcInfoButtonAddBot.Cursor = System.Windows.Forms.Cursors.Default
        Me.CcInfoButtonAddBot.DividerLineColor = System.Drawing.Color.Empty
        Me.CcInfoButtonAddBot.IconAlignment = ValleMex.ccInfoButton.genmButtonIconAlignment.Center
        Me.CcInfoButtonAddBot.IconKey = Nothing
        Me.CcInfoButtonAddBot.Location = New System.Drawing.Point(26, 320)
        Me.CcInfoButtonAddBot.MainImageList = Nothing
        Me.CcInfoButtonAddBot.Name = "CcInfoButtonAddBot"
        Me.CcInfoButtonAddBot.Padding = New System.Windows.Forms.Padding(5)
        Me.CcInfoButtonAddBot.Size = New System.Drawing.Size(150, 23)
        Me.CcInfoButtonAddBot.TabIndex = 17
        Me.CcInfoButtonAddBot.Text = "ccInfoButtonAddBot"
        Me.CcInfoButtonAddBot.TextAlignment = ValleMex.ccInfoButton.genmButtonTextAlignment.Center
        '
        'lblQueuedValue
        '
        Me.lblQueuedValue.Location = New System.Drawing.Point(108, 238)
        Me.lblQueuedValue.Name = "lblQueuedValue"
        Me.lblQueuedValue.Size = New System.Drawing.Size(100, 23)
        Me.lblQueuedValue.TabIndex = 16
        Me.lblQueuedValue.Text = "value"
        '
        'lblQueuedLabel
        '
        Me.lblQueuedLabel.Location = New System.Drawing.Point(26, 239)
        Me.lblQueuedLabel.Name = "lblQueuedLabel"
        Me.lblQueuedLabel.Size = New System.Drawing.Size(58, 23)
        Me.lblQueuedLabel.TabIndex = 15
        Me.lblQueuedLabel.Text = "Queued:"
        '
        'lblStartedValue
        '
        Me.lblStartedValue.Location = New System.Drawing.Point(108, 210)
        Me.lblStartedValue.Name = "lblStartedValue"
        Me.lblStartedValue.Size = New System.Drawing.Size(60, 23)
        Me.lblStartedValue.TabIndex = 14
        Me.lblStartedValue.Text = "value"
        '
        'lblStartedLabel
        '
        Me.lblStartedLabel.Location = New System.Drawing.Point(23, 211)
        Me.lblStartedLabel.Name = "lblStartedLabel"
        Me.lblStartedLabel.Size = New System.Drawing.Size(55, 23)
        Me.lblStartedLabel.TabIndex = 13
        Me.lblStartedLabel.Text = "Started:"
        '
        'lblDurationValue
        '
        Me.lblDurationValue.Location = New System.Drawing.Point(108, 180)
        Me.lblDurationValue.Name = "lblDurationValue"
        Me.lblDurationValue.Size = New System.Drawing.Size(60, 23)
        Me.lblDurationValue.TabIndex = 12
        Me.lblDurationValue.Text = "value"
        '
        'lblDurationLabel
        '
        Me.lblDurationLabel.Location = New System.Drawing.Point(20, 181)
        Me.lblDurationLabel.Name = "lblDurationLabel"
        Me.lblDurationLabel.Size = New System.Drawing.Size(64, 23)
        Me.lblDurationLabel.TabIndex = 11
        Me.lblDurationLabel.Text = "Duration:"
        '
        'lblEstimateValue
        '
        Me.lblEstimateValue.Location = New System.Drawing.Point(108, 150)
        Me.lblEstimateValue.Name = "lblEstimateValue"
        Me.lblEstimateValue.Size = New System.Drawing.Size(60, 23)
        Me.lblEstimateValue.TabIndex = 10
        Me.lblEstimateValue.Text = "value"
        '
        'lblEstimateLabel
        '
        Me.lblEstimateLabel.Location = New System.Drawing.Point(20, 151)
        Me.lblEstimateLabel.Name = "lblEstimateLabel"
        Me.lblEstimateLabel.Size = New System.Drawing.Size(64, 23)
        Me.lblEstimateLabel.TabIndex = 9
        Me.lblEstimateLabel.Text = "Estimate:"
        '
        'lblProgressValue
        '
        Me.lblProgressValue.Location = New System.Drawing.Point(126, 119)
        Me.lblProgressValue.Name = "lblProgressValue"
        Me.lblProgressValue.Size = New System.Drawing.Size(50, 23)
        Me.lblProgressValue.TabIndex = 8
        Me.lblProgressValue.Text = "value"
        '
        'lblProgressLabel
        '
        Me.lblProgressLabel.Location = New System.Drawing.Point(20, 123)
        Me.lblProgressLabel.Name = "lblProgressLabel"
        Me.lblProgressLabel.Size = New System.Drawing.Size(58, 23)
        Me.lblProgressLabel.TabIndex = 7
        Me.lblProgressLabel.Text = "Progress:"
        '
        'lblBotsValue
        '
        Me.lblBotsValue.Location = New System.Drawing.Point(126, 89)
        Me.lblBotsValue.Name = "lblBotsValue"
        Me.lblBotsValue.Size = New System.Drawing.Size(50, 23)
        Me.lblBotsValue.TabIndex = 6
        Me.lblBotsValue.Text = "value"
        '
        'lblBotsLabel
        '
        Me.lblBotsLabel.Location = New System.Drawing.Point(17, 96)
        Me.lblBotsLabel.Name = "lblBotsLabel"
        Me.lblBotsLabel.Size = New System.Drawing.Size(57, 23)
        Me.lblBotsLabel.TabIndex = 5
        Me.lblBotsLabel.Text = "Bots:"
        '
        'lblSourceValue
        '
        Me.lblSourceValue.AutoSize = True
        Me.lblSourceValue.Location = New System.Drawing.Point(143, 70)
        Me.lblSourceValue.Name = "lblSourceValue"
        Me.lblSourceValue.Size = New System.Drawing.Size(33, 13)
        Me.lblSourceValue.TabIndex = 4
        Me.lblSourceValue.Text = "value"
        '
        'lblSourceLabel
        '
        Me.lblSourceLabel.Location = New System.Drawing.Point(17, 70)
        Me.lblSourceLabel.Name = "lblSourceLabel"
        Me.lblSourceLabel.Size = New System.Drawing.Size(100, 23)
        Me.lblSourceLabel.TabIndex = 3
        Me.lblSourceLabel.Text = "Source:"
        '
        'lblTypeValue
        '
        Me.lblTypeValue.Location = New System.Drawing.Point(105, 44)
        Me.lblTypeValue.Name = "lblTypeValue"
        Me.lblTypeValue.Size = New System.Drawing.Size(100, 23)
        Me.lblTypeValue.TabIndex = 2
        Me.lblTypeValue.Text = "value"
        '
        'lblTypeLabel
        '
        Me.lblTypeLabel.Location = New System.Drawing.Point(14, 44)
        Me.lblTypeLabel.Name = "lblTypeLabel"
        Me.lblTypeLabel.Size = New System.Drawing.Size(34, 20)
        Me.lblTypeLabel.TabIndex = 1
        Me.lblTypeLabel.Text = "Type:"
        '
        'ccInfoButtonStatus
        '
        Me.ccInfoButtonStatus.BackcolorDown = System.Drawing.Color.Empty
        Me.ccInfoButtonStatus.BackcolorHovered = System.Drawing.Color.Empty
        Me.ccInfoButtonStatus.BlackedOut = False
        Me.ccInfoButtonStatus.BlackOutColor = System.Drawing.Color.Empty
        Me.ccInfoButtonStatus.ButtonType = ValleMex.ccInfoButton.genmButtonType.Color
        Me.ccInfoButtonStatus.Cursor = System.Windows.Forms.Cursors.Default
        Me.ccInfoButtonStatus.DividerLineColor = System.Drawing.Color.Empty
        Me.ccInfoButtonStatus.IconAlignment = ValleMex.ccInfoButton.genmButtonIconAlignment.Center
        Me.ccInfoButtonStatus.IconKey = Nothing
        Me.ccInfoButtonStatus.Location = New System.Drawing.Point(26, 14)
        Me.ccInfoButtonStatus.MainImageList = Nothing
        Me.ccInfoButtonStatus.Name = "ccInfoButtonStatus"
        Me.ccInfoButtonStatus.Padding = New System.Windows.Forms.Padding(5)
        Me.ccInfoButtonStatus.Size = New System.Drawing.Size(150, 23)
        Me.ccInfoButtonStatus.TabIndex = 0
        Me.ccInfoButtonStatus.Text = "ccInfoButtonStatus"
        Me.ccInfoButtonStatus.TextAlignment = ValleMex.ccInfoButton.genmButtonTextAlignment.Center
        '
        'pnlBreadCrumb1
        '
        Me.pnlBreadCrumb1.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.pnlBreadCrumb1.Location = New System.Drawing.Point(129, 12)
        Me.pnlBreadCrumb1.Name = "pnlBreadCrumb1"
        Me.pnlBreadCrumb1.Size = New System.Drawing.Size(47, 31)
        Me.pnlBreadCrumb1.TabIndex = 3
        '
        'lblJobName
        '
        Me.lblJobName.AutoSize = True
        Me.lblJobName.Location = New System.Drawing.Point(252, 12)
        Me.lblJobName.Name = "lblJobName"
        Me.lblJobName.Size = New System.Drawing.Size(55, 13)
        Me.lblJobName.TabIndex = 2
        Me.lblJobName.Text = "Job Name"
        '
        'ccButtonRunningBreadCrumb
        '
        Me.ccButtonRunningBreadCrumb.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.ccButtonRunningBreadCrumb.BackcolorDown = System.Drawing.Color.Empty
        Me.ccButtonRunningBreadCrumb.BackcolorHovered = System.Drawing.Color.Empty
        Me.ccButtonRunningBreadCrumb.BlackedOut = False
        Me.ccButtonRunningBreadCrumb.BlackOutColor = System.Drawing.Color.Empty
        Me.ccButtonRunningBreadCrumb.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ccButtonRunningBreadCrumb.CustomBackcolor = System.Drawing.Color.Transparent
        Me.ccButtonRunningBreadCrumb.DialogResult = System.Windows.Forms.DialogResult.None
        Me.ccButtonRunningBreadCrumb.IconAlignment = ValleMex.ccButton.genmButtonIconAlignment.Center
        Me.ccButtonRunningBreadCrumb.IconKey = Nothing
        Me.ccButtonRunningBreadCrumb.Location = New System.Drawing.Point(14, 3)
        Me.ccButtonRunningBreadCrumb.MainImageList = Nothing
        Me.ccButtonRunningBreadCrumb.Name = "ccButtonRunningBreadCrumb"
        Me.ccButtonRunningBreadCrumb.Padding = New System.Windows.Forms.Padding(10)
        Me.ccButtonRunningBreadCrumb.RightIconKey = ""
        Me.ccButtonRunningBreadCrumb.Size = New System.Drawing.Size(93, 40)
        Me.ccButtonRunningBreadCrumb.TabIndex = 0
        Me.ccButtonRunningBreadCrumb.TextAlignment = ValleMex.ccButton.genmButtonTextAlignment.Center
        Me.ccButtonRunningBreadCrumb.UseAcceptButtonColors = False
        Me.ccButtonRunningBreadCrumb.UseCustomBackColor = False
        '
        'UcBotTiles1
        '
        Me.UcBotTiles1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.UcBotTiles1.BlackedOut = False
        Me.UcBotTiles1.BotTileSize = FOXEnum.genmBotTileSize.Grid
        Me.UcBotTiles1.Diag = Nothing
        Me.UcBotTiles1.ExperienceLevel = FOXEnum.genmExperienceLevel.Beginner
        Me.UcBotTiles1.Language = Nothing
        Me.UcBotTiles1.Location = New System.Drawing.Point(264, 98)
        Me.UcBotTiles1.MainImageList = Nothing
        Me.UcBotTiles1.Name = "UcBotTiles1"
        Me.UcBotTiles1.Redraw = True
        Me.UcBotTiles1.Session = Nothing
        Me.UcBotTiles1.ShowFutureFeatures = False
        Me.UcBotTiles1.Size = New System.Drawing.Size(981, 407)
        Me.UcBotTiles1.TabIndex = 2
        '
        'ucQueueItemView_FTMgr
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Controls.Add(Me.UcBotTiles1)
        Me.Controls.Add(Me.pnlLeftPanel)
        Me.Name = "ucQueueItemView_FTMgr"
        Me.Size = New System.Drawing.Size(1245, 527)
        Me.pnlLeftPanel.ResumeLayout(False)
        Me.pnlLeftPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlLeftPanel As System.Windows.Forms.Panel
    Friend WithEvents UcBotTiles1 As ValleMex.ucBotTiles
    Friend WithEvents lblJobName As System.Windows.Forms.Label
    Friend WithEvents ccButtonRunningBreadCrumb As ValleMex.ccButton
    Friend WithEvents pnlBreadCrumb1 As System.Windows.Forms.Panel
    Friend WithEvents ccInfoButtonStatus As ValleMex.ccInfoButton
    Friend WithEvents lblQueuedValue As System.Windows.Forms.Label
    Friend WithEvents lblQueuedLabel As System.Windows.Forms.Label
    Friend WithEvents lblStartedValue As System.Windows.Forms.Label
    Friend WithEvents lblStartedLabel As System.Windows.Forms.Label
    Friend WithEvents lblDurationValue As System.Windows.Forms.Label
    Friend WithEvents lblDurationLabel As System.Windows.Forms.Label
    Friend WithEvents lblEstimateValue As System.Windows.Forms.Label
    Friend WithEvents lblEstimateLabel As System.Windows.Forms.Label
    Friend WithEvents lblProgressValue As System.Windows.Forms.Label
    Friend WithEvents lblProgressLabel As System.Windows.Forms.Label
    Friend WithEvents lblBotsValue As System.Windows.Forms.Label
    Friend WithEvents lblBotsLabel As System.Windows.Forms.Label
    Friend WithEvents lblSourceValue As System.Windows.Forms.Label
    Friend WithEvents lblSourceLabel As System.Windows.Forms.Label
    Friend WithEvents lblTypeValue As System.Windows.Forms.Label
    Friend WithEvents lblTypeLabel As System.Windows.Forms.Label
    Friend WithEvents ccInfoButtonEditJob As ValleMex.ccInfoButton
    Friend WithEvents CcInfoButtonAddBot As ValleMex.ccInfoButton
    Friend WithEvents pnlSourceIcon As System.Windows.Forms.Panel
    Friend WithEvents ccProgressBar1 As ValleMex.ccProgressBar

End Class
