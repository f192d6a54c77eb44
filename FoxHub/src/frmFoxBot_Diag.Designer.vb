Imports FOXDiag

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmFoxBot_Diag
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
   Protected Overrides Sub Dispose(disposing As Boolean)
      'IGNORE ERROR
      On Error GoTo eh

      mobjSession = Nothing
      mobjServiceClient = Nothing
      mobjQueueItems = Nothing
      If disposing AndAlso components IsNot Nothing Then
         components.Dispose()
      End If
      MyBase.Dispose(disposing)

      'ERROR HANDLING
      On Error Resume Next
      Exit Sub
eh:      MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
      Resume Next
      'END ERROR HANDLING
   End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
      Me.lblDetails = New System.Windows.Forms.Label()
      Me.SplitContainer = New System.Windows.Forms.SplitContainer()
      Me.TabControl1 = New System.Windows.Forms.TabControl()
      Me.TabPage1 = New System.Windows.Forms.TabPage()
      Me.grdRunningFoxBots = New ValleMex.ucGrid()
      Me.TabPage2 = New System.Windows.Forms.TabPage()
      Me.grdActiveClients = New ValleMex.ucGrid()
      Me.txtRunningBotDetails = New ValleMex.ucTextbox()
      Me.pnlTopPanel = New System.Windows.Forms.Panel()
      Me.chkRaiseDiagEvents = New ValleMex.ccCheckbox()
      Me.btnHostProject = New ValleMex.ccButton()
      Me.btnLoadAvailableBots = New ValleMex.ccButton()
      Me.ccProcessRecordsSwitch = New ValleMex.ccSwitch()
      Me.btnLog = New ValleMex.ccButton()
      Me.btnRemoveBot = New ValleMex.ccButton()
      Me.btnAddBot = New ValleMex.ccButton()
      CType(Me.SplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.SplitContainer.Panel1.SuspendLayout()
      Me.SplitContainer.Panel2.SuspendLayout()
      Me.SplitContainer.SuspendLayout()
      Me.TabControl1.SuspendLayout()
      Me.TabPage1.SuspendLayout()
      Me.TabPage2.SuspendLayout()
      Me.pnlTopPanel.SuspendLayout()
      Me.SuspendLayout()
      '
      'lblDetails
      '
      Me.lblDetails.AutoSize = True
      Me.lblDetails.Location = New System.Drawing.Point(-268, 8)
      Me.lblDetails.Name = "lblDetails"
      Me.lblDetails.Size = New System.Drawing.Size(39, 13)
      Me.lblDetails.TabIndex = 7
      Me.lblDetails.Text = "Details"
      '
      'SplitContainer
      '
      Me.SplitContainer.Dock = System.Windows.Forms.DockStyle.Bottom
      Me.SplitContainer.Location = New System.Drawing.Point(0, 73)
      Me.SplitContainer.Name = "SplitContainer"
      Me.SplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
      '
      'SplitContainer.Panel1
      '
      Me.SplitContainer.Panel1.Controls.Add(Me.TabControl1)
      '
      'SplitContainer.Panel2
      '
      Me.SplitContainer.Panel2.Controls.Add(Me.txtRunningBotDetails)
      Me.SplitContainer.Panel2.Controls.Add(Me.lblDetails)
      Me.SplitContainer.Size = New System.Drawing.Size(655, 320)
      Me.SplitContainer.SplitterDistance = 160
      Me.SplitContainer.TabIndex = 13
      '
      'TabControl1
      '
      Me.TabControl1.Controls.Add(Me.TabPage1)
      Me.TabControl1.Controls.Add(Me.TabPage2)
      Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
      Me.TabControl1.Location = New System.Drawing.Point(0, 0)
      Me.TabControl1.Name = "TabControl1"
      Me.TabControl1.SelectedIndex = 0
      Me.TabControl1.Size = New System.Drawing.Size(655, 160)
      Me.TabControl1.TabIndex = 1
      '
      'TabPage1
      '
      Me.TabPage1.Controls.Add(Me.grdRunningFoxBots)
      Me.TabPage1.Location = New System.Drawing.Point(4, 22)
      Me.TabPage1.Name = "TabPage1"
      Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
      Me.TabPage1.Size = New System.Drawing.Size(647, 134)
      Me.TabPage1.TabIndex = 0
      Me.TabPage1.Text = "MachineName"
      Me.TabPage1.UseVisualStyleBackColor = True
      '
      'grdRunningFoxBots
      '
      Me.grdRunningFoxBots.ActiveRow = 0
      Me.grdRunningFoxBots.AllowNaturalSort = False
      Me.grdRunningFoxBots.BackColor = System.Drawing.Color.LightGray
      Me.grdRunningFoxBots.BlackedOut = False
      Me.grdRunningFoxBots.BorderThickness = 1
      Me.grdRunningFoxBots.ColumnCount = 0
      Me.grdRunningFoxBots.Dock = System.Windows.Forms.DockStyle.Fill
      Me.grdRunningFoxBots.FontFamily = "Segoe UI"
      Me.grdRunningFoxBots.FontSize = 9
      Me.grdRunningFoxBots.FontStyle = System.Drawing.FontStyle.Regular
      Me.grdRunningFoxBots.FontVerticalOffset = 0
      Me.grdRunningFoxBots.HeaderHeight = 29
      Me.grdRunningFoxBots.IsComboboxGrid = False
      Me.grdRunningFoxBots.Location = New System.Drawing.Point(3, 3)
      Me.grdRunningFoxBots.MainImageList = Nothing
      Me.grdRunningFoxBots.MaxNoteLines = 3
      Me.grdRunningFoxBots.MultiSelect = False
      Me.grdRunningFoxBots.Name = "grdRunningFoxBots"
      Me.grdRunningFoxBots.NoRowsToDisplayText = "No items."
      Me.grdRunningFoxBots.Redraw = True
      Me.grdRunningFoxBots.RowCount = 0
      Me.grdRunningFoxBots.RowPadding = 8
      Me.grdRunningFoxBots.ShowCheckboxes = False
      Me.grdRunningFoxBots.ShowGridlines = True
      Me.grdRunningFoxBots.ShowHeaders = True
      Me.grdRunningFoxBots.ShowNotes = False
      Me.grdRunningFoxBots.Size = New System.Drawing.Size(641, 128)
      Me.grdRunningFoxBots.SortOrder = FOXEnum.genmSortOrder.Undefined
      Me.grdRunningFoxBots.TabIndex = 1
      Me.grdRunningFoxBots.Theme = Nothing
      Me.grdRunningFoxBots.VerticalScrollbarOrientation = ValleMex.ccScrollbar.menmScrollbarMode.Auto
      '
      'TabPage2
      '
      Me.TabPage2.Controls.Add(Me.grdActiveClients)
      Me.TabPage2.Location = New System.Drawing.Point(4, 22)
      Me.TabPage2.Name = "TabPage2"
      Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
      Me.TabPage2.Size = New System.Drawing.Size(618, 134)
      Me.TabPage2.TabIndex = 1
      Me.TabPage2.Text = "BotID"
      Me.TabPage2.UseVisualStyleBackColor = True
      '
      'grdActiveClients
      '
      Me.grdActiveClients.ActiveRow = 0
      Me.grdActiveClients.AllowNaturalSort = False
      Me.grdActiveClients.BackColor = System.Drawing.Color.LightGray
      Me.grdActiveClients.BlackedOut = False
      Me.grdActiveClients.BorderThickness = 1
      Me.grdActiveClients.ColumnCount = 0
      Me.grdActiveClients.Dock = System.Windows.Forms.DockStyle.Fill
      Me.grdActiveClients.FontFamily = "Segoe UI"
      Me.grdActiveClients.FontSize = 9
      Me.grdActiveClients.FontStyle = System.Drawing.FontStyle.Regular
      Me.grdActiveClients.FontVerticalOffset = 0
      Me.grdActiveClients.HeaderHeight = 29
      Me.grdActiveClients.IsComboboxGrid = False
      Me.grdActiveClients.Location = New System.Drawing.Point(3, 3)
      Me.grdActiveClients.MainImageList = Nothing
      Me.grdActiveClients.MaxNoteLines = 3
      Me.grdActiveClients.MultiSelect = False
      Me.grdActiveClients.Name = "grdActiveClients"
      Me.grdActiveClients.NoRowsToDisplayText = "No items."
      Me.grdActiveClients.Redraw = True
      Me.grdActiveClients.RowCount = 0
      Me.grdActiveClients.RowPadding = 8
      Me.grdActiveClients.ShowCheckboxes = False
      Me.grdActiveClients.ShowGridlines = True
      Me.grdActiveClients.ShowHeaders = True
      Me.grdActiveClients.ShowNotes = False
      Me.grdActiveClients.Size = New System.Drawing.Size(612, 128)
      Me.grdActiveClients.SortOrder = FOXEnum.genmSortOrder.Undefined
      Me.grdActiveClients.TabIndex = 2
      Me.grdActiveClients.Theme = Nothing
      Me.grdActiveClients.VerticalScrollbarOrientation = ValleMex.ccScrollbar.menmScrollbarMode.Auto
      '
      'txtRunningBotDetails
      '
      Me.txtRunningBotDetails.Alignment = System.Windows.Forms.HorizontalAlignment.Left
      Me.txtRunningBotDetails.BlackedOut = False
      Me.txtRunningBotDetails.BlackedOutColor = System.Drawing.Color.Empty
      Me.txtRunningBotDetails.BorderColor = System.Drawing.Color.Silver
      Me.txtRunningBotDetails.BorderThickness = 1
      Me.txtRunningBotDetails.ClearTextOnDropdownSelected = True
      Me.txtRunningBotDetails.DropdownItems = Nothing
      Me.txtRunningBotDetails.Editable = True
      Me.txtRunningBotDetails.Font = New System.Drawing.Font("Segoe UI", 9.0!)
      Me.txtRunningBotDetails.Location = New System.Drawing.Point(-163, 2)
      Me.txtRunningBotDetails.MaxDropdownItems = 10
      Me.txtRunningBotDetails.MaxLength = 32767
      Me.txtRunningBotDetails.Multiline = True
      Me.txtRunningBotDetails.Name = "txtRunningBotDetails"
      Me.txtRunningBotDetails.Padding = New System.Windows.Forms.Padding(5)
      Me.txtRunningBotDetails.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
      Me.txtRunningBotDetails.PlaceholderText = ""
      Me.txtRunningBotDetails.PlaceholderTextForecolor = System.Drawing.Color.Silver
      Me.txtRunningBotDetails.SelectionLength = 0
      Me.txtRunningBotDetails.SelectionStart = 0
      Me.txtRunningBotDetails.Size = New System.Drawing.Size(469, 27)
      Me.txtRunningBotDetails.SpinAllowsTokens = False
      Me.txtRunningBotDetails.SpinIsDouble = False
      Me.txtRunningBotDetails.SpinMaxIncrement = 1.0R
      Me.txtRunningBotDetails.SpinMaxValue = 999999.0R
      Me.txtRunningBotDetails.SpinMinValue = 0.0R
      Me.txtRunningBotDetails.TabIndex = 1
      Me.txtRunningBotDetails.UseSystemPasswordChar = False
      '
      'pnlTopPanel
      '
      Me.pnlTopPanel.Controls.Add(Me.chkRaiseDiagEvents)
      Me.pnlTopPanel.Controls.Add(Me.btnHostProject)
      Me.pnlTopPanel.Controls.Add(Me.btnLoadAvailableBots)
      Me.pnlTopPanel.Controls.Add(Me.ccProcessRecordsSwitch)
      Me.pnlTopPanel.Controls.Add(Me.btnLog)
      Me.pnlTopPanel.Controls.Add(Me.btnRemoveBot)
      Me.pnlTopPanel.Controls.Add(Me.btnAddBot)
      Me.pnlTopPanel.Dock = System.Windows.Forms.DockStyle.Top
      Me.pnlTopPanel.Location = New System.Drawing.Point(0, 0)
      Me.pnlTopPanel.Name = "pnlTopPanel"
      Me.pnlTopPanel.Size = New System.Drawing.Size(655, 74)
      Me.pnlTopPanel.TabIndex = 14
      '
      'chkRaiseDiagEvents
      '
      Me.chkRaiseDiagEvents.AutoSize = True
      Me.chkRaiseDiagEvents.Checked = True
      Me.chkRaiseDiagEvents.CheckState = System.Windows.Forms.CheckState.Indeterminate
      Me.chkRaiseDiagEvents.Cursor = System.Windows.Forms.Cursors.Hand
      Me.chkRaiseDiagEvents.FalseTag = False
      Me.chkRaiseDiagEvents.Location = New System.Drawing.Point(516, 38)
      Me.chkRaiseDiagEvents.Name = "chkRaiseDiagEvents"
      Me.chkRaiseDiagEvents.Size = New System.Drawing.Size(125, 22)
      Me.chkRaiseDiagEvents.TabIndex = 18
      Me.chkRaiseDiagEvents.Text = "Raise Diag Events"
      Me.chkRaiseDiagEvents.TrueTag = True
      Me.chkRaiseDiagEvents.UseControlForColor = False
      Me.chkRaiseDiagEvents.UseVisualStyleBackColor = True
      '
      'btnHostProject
      '
      Me.btnHostProject.BackcolorDown = System.Drawing.Color.Empty
      Me.btnHostProject.BackcolorHovered = System.Drawing.Color.Empty
      Me.btnHostProject.BlackedOut = False
      Me.btnHostProject.BlackOutColor = System.Drawing.Color.Empty
      Me.btnHostProject.Cursor = System.Windows.Forms.Cursors.Hand
      Me.btnHostProject.DialogResult = System.Windows.Forms.DialogResult.None
      Me.btnHostProject.IconAlignment = ValleMex.ccButton.genmButtonIconAlignment.Left
      Me.btnHostProject.IconKey = Nothing
      Me.btnHostProject.Location = New System.Drawing.Point(249, 34)
      Me.btnHostProject.MainImageList = Nothing
      Me.btnHostProject.Name = "btnHostProject"
      Me.btnHostProject.Padding = New System.Windows.Forms.Padding(10)
      Me.btnHostProject.RightIconKey = ""
      Me.btnHostProject.Size = New System.Drawing.Size(74, 29)
      Me.btnHostProject.TabIndex = 19
      Me.btnHostProject.Text = "Host"
      Me.btnHostProject.TextAlignment = ValleMex.ccButton.genmButtonTextAlignment.Left
      Me.btnHostProject.UseAcceptButtonColors = False
      '
      'btnLoadAvailableBots
      '
      Me.btnLoadAvailableBots.BackcolorDown = System.Drawing.Color.Empty
      Me.btnLoadAvailableBots.BackcolorHovered = System.Drawing.Color.Empty
      Me.btnLoadAvailableBots.BlackedOut = False
      Me.btnLoadAvailableBots.BlackOutColor = System.Drawing.Color.Empty
      Me.btnLoadAvailableBots.Cursor = System.Windows.Forms.Cursors.Hand
      Me.btnLoadAvailableBots.DialogResult = System.Windows.Forms.DialogResult.None
      Me.btnLoadAvailableBots.IconAlignment = ValleMex.ccButton.genmButtonIconAlignment.Left
      Me.btnLoadAvailableBots.IconKey = Nothing
      Me.btnLoadAvailableBots.Location = New System.Drawing.Point(319, 31)
      Me.btnLoadAvailableBots.MainImageList = Nothing
      Me.btnLoadAvailableBots.Name = "btnLoadAvailableBots"
      Me.btnLoadAvailableBots.Padding = New System.Windows.Forms.Padding(10)
      Me.btnLoadAvailableBots.RightIconKey = ""
      Me.btnLoadAvailableBots.Size = New System.Drawing.Size(82, 32)
      Me.btnLoadAvailableBots.TabIndex = 17
      Me.btnLoadAvailableBots.Text = "Get Bots"
      Me.btnLoadAvailableBots.TextAlignment = ValleMex.ccButton.genmButtonTextAlignment.Left
      Me.btnLoadAvailableBots.UseAcceptButtonColors = False
      '
      'ccProcessRecordsSwitch
      '
      Me.ccProcessRecordsSwitch.BackcolorOff = System.Drawing.Color.Black
      Me.ccProcessRecordsSwitch.BackcolorOn = System.Drawing.Color.Green
      Me.ccProcessRecordsSwitch.BlackedOut = False
      Me.ccProcessRecordsSwitch.BlackoutColor = System.Drawing.Color.Empty
      Me.ccProcessRecordsSwitch.Cursor = System.Windows.Forms.Cursors.Hand
      Me.ccProcessRecordsSwitch.Location = New System.Drawing.Point(407, 34)
      Me.ccProcessRecordsSwitch.Name = "ccProcessRecordsSwitch"
      Me.ccProcessRecordsSwitch.Size = New System.Drawing.Size(74, 23)
      Me.ccProcessRecordsSwitch.TabIndex = 16
      Me.ccProcessRecordsSwitch.Text = "CcSwitch1"
      Me.ccProcessRecordsSwitch.TextOff = "Off"
      Me.ccProcessRecordsSwitch.TextOn = "On"
      Me.ccProcessRecordsSwitch.Value = False
      '
      'btnLog
      '
      Me.btnLog.BackcolorDown = System.Drawing.Color.Empty
      Me.btnLog.BackcolorHovered = System.Drawing.Color.Empty
      Me.btnLog.BlackedOut = False
      Me.btnLog.BlackOutColor = System.Drawing.Color.Empty
      Me.btnLog.Cursor = System.Windows.Forms.Cursors.Hand
      Me.btnLog.DialogResult = System.Windows.Forms.DialogResult.None
      Me.btnLog.IconAlignment = ValleMex.ccButton.genmButtonIconAlignment.Left
      Me.btnLog.IconKey = Nothing
      Me.btnLog.Location = New System.Drawing.Point(165, 31)
      Me.btnLog.MainImageList = Nothing
      Me.btnLog.Name = "btnLog"
      Me.btnLog.Padding = New System.Windows.Forms.Padding(10)
      Me.btnLog.RightIconKey = ""
      Me.btnLog.Size = New System.Drawing.Size(78, 32)
      Me.btnLog.TabIndex = 15
      Me.btnLog.Text = "Start Log"
      Me.btnLog.TextAlignment = ValleMex.ccButton.genmButtonTextAlignment.Left
      Me.btnLog.UseAcceptButtonColors = False
      '
      'btnRemoveBot
      '
      Me.btnRemoveBot.BackcolorDown = System.Drawing.Color.Empty
      Me.btnRemoveBot.BackcolorHovered = System.Drawing.Color.Empty
      Me.btnRemoveBot.BlackedOut = False
      Me.btnRemoveBot.BlackOutColor = System.Drawing.Color.Empty
      Me.btnRemoveBot.Cursor = System.Windows.Forms.Cursors.Hand
      Me.btnRemoveBot.DialogResult = System.Windows.Forms.DialogResult.None
      Me.btnRemoveBot.IconAlignment = ValleMex.ccButton.genmButtonIconAlignment.Left
      Me.btnRemoveBot.IconKey = Nothing
      Me.btnRemoveBot.Location = New System.Drawing.Point(78, 31)
      Me.btnRemoveBot.MainImageList = Nothing
      Me.btnRemoveBot.Name = "btnRemoveBot"
      Me.btnRemoveBot.Padding = New System.Windows.Forms.Padding(10)
      Me.btnRemoveBot.RightIconKey = ""
      Me.btnRemoveBot.Size = New System.Drawing.Size(81, 29)
      Me.btnRemoveBot.TabIndex = 14
      Me.btnRemoveBot.Text = "Remove bot"
      Me.btnRemoveBot.TextAlignment = ValleMex.ccButton.genmButtonTextAlignment.Left
      Me.btnRemoveBot.UseAcceptButtonColors = False
      '
      'btnAddBot
      '
      Me.btnAddBot.BackcolorDown = System.Drawing.Color.Empty
      Me.btnAddBot.BackcolorHovered = System.Drawing.Color.Empty
      Me.btnAddBot.BlackedOut = False
      Me.btnAddBot.BlackOutColor = System.Drawing.Color.Empty
      Me.btnAddBot.Cursor = System.Windows.Forms.Cursors.Hand
      Me.btnAddBot.DialogResult = System.Windows.Forms.DialogResult.None
      Me.btnAddBot.IconAlignment = ValleMex.ccButton.genmButtonIconAlignment.Left
      Me.btnAddBot.IconKey = Nothing
      Me.btnAddBot.Location = New System.Drawing.Point(4, 31)
      Me.btnAddBot.MainImageList = Nothing
      Me.btnAddBot.Name = "btnAddBot"
      Me.btnAddBot.Padding = New System.Windows.Forms.Padding(10)
      Me.btnAddBot.RightIconKey = ""
      Me.btnAddBot.Size = New System.Drawing.Size(74, 29)
      Me.btnAddBot.TabIndex = 13
      Me.btnAddBot.Text = "Addbot"
      Me.btnAddBot.TextAlignment = ValleMex.ccButton.genmButtonTextAlignment.Left
      Me.btnAddBot.UseAcceptButtonColors = False
      '
      'frmFoxBot_Diag
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.ClientSize = New System.Drawing.Size(655, 393)
      Me.Controls.Add(Me.pnlTopPanel)
      Me.Controls.Add(Me.SplitContainer)
      Me.Name = "frmFoxBot_Diag"
      Me.Text = "frmFoxBot_Diag"
      Me.SplitContainer.Panel1.ResumeLayout(False)
      Me.SplitContainer.Panel2.ResumeLayout(False)
      Me.SplitContainer.Panel2.PerformLayout()
      CType(Me.SplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
      Me.SplitContainer.ResumeLayout(False)
      Me.TabControl1.ResumeLayout(False)
      Me.TabPage1.ResumeLayout(False)
      Me.TabPage2.ResumeLayout(False)
      Me.pnlTopPanel.ResumeLayout(False)
      Me.pnlTopPanel.PerformLayout()
      Me.ResumeLayout(False)

   End Sub

   Friend WithEvents txtRunningBotDetails As ValleMex.ucTextbox
   Friend WithEvents lblDetails As Label
   Friend WithEvents SplitContainer As SplitContainer
   Friend WithEvents pnlTopPanel As Panel
   Friend WithEvents chkRaiseDiagEvents As ValleMex.ccCheckbox
   Friend WithEvents btnHostProject As ValleMex.ccButton
   Friend WithEvents btnLoadAvailableBots As ValleMex.ccButton
   Friend WithEvents ccProcessRecordsSwitch As ValleMex.ccSwitch
   Friend WithEvents btnLog As ValleMex.ccButton
   Friend WithEvents btnRemoveBot As ValleMex.ccButton
   Friend WithEvents btnAddBot As ValleMex.ccButton
   Friend WithEvents TabControl1 As TabControl
   Friend WithEvents TabPage1 As TabPage
   Friend WithEvents grdRunningFoxBots As ValleMex.ucGrid
   Friend WithEvents TabPage2 As TabPage
   Friend WithEvents grdActiveClients As ValleMex.ucGrid
End Class
