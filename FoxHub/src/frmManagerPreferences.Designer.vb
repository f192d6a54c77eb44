<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmManagerPreferences
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		On Error GoTo ErrorHandler

		If Not mobjFormLayoutEngine Is Nothing Then
			If Not mobjFormLayoutEngine.Control(mstrDATAVIEW_TEXTBOX_SQLSERVER) Is Nothing Then
				With CType(mobjFormLayoutEngine.Control(mstrDATAVIEW_TEXTBOX_SQLSERVER), ValleMex.ucTextbox)
					RemoveHandler .MouseDown, AddressOf HandleSQLServerMouseDown
				End With
			End If
		End If

		If Not mobjFormLayoutEngine Is Nothing Then
			mobjFormLayoutEngine.Reset()
			mobjFormLayoutEngine.Dispose()
			mobjFormLayoutEngine = Nothing
		End If

		'UPGRADE_NOTE: Object mobjTheme may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
		mobjTheme = Nothing
		'UPGRADE_NOTE: Object mobjMainImageList may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
		mobjMainImageList = Nothing
		'UPGRADE_NOTE: Object mobjSession may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
		mobjSession = Nothing

		If Not mobjDataImportFromDB Is Nothing Then
			mobjDataImportFromDB.Dispose()
			mobjDataImportFromDB = Nothing
		End If

		'UPGRADE_NOTE: Object mobjDiag may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
		mobjDiag = Nothing
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)

		On Error Resume Next
		Exit Sub

	ErrorHandler:

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next

	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Friend WithEvents ccNavBar1 As ValleMex.ccNavBar
	Friend WithEvents pnlAccount As System.Windows.Forms.Panel
	Friend WithEvents pnlData As System.Windows.Forms.Panel
	Friend WithEvents pnlEmail As System.Windows.Forms.Panel
	Friend WithEvents pnlErrors As System.Windows.Forms.Panel
	Friend WithEvents pnlRunning As System.Windows.Forms.Panel
	Friend WithEvents pnlHeader As System.Windows.Forms.Panel
	Friend WithEvents pnlButtons As System.Windows.Forms.Panel
	Friend WithEvents btnHelp As ValleMex.ccButton
	Friend WithEvents btnOK As ValleMex.ccButton
	Friend WithEvents btnCancel As ValleMex.ccButton
	Friend WithEvents lblViewName As System.Windows.Forms.Label
  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.pnlAccount = New System.Windows.Forms.Panel()
    Me.pnlData = New System.Windows.Forms.Panel()
    Me.pnlEmail = New System.Windows.Forms.Panel()
    Me.pnlErrors = New System.Windows.Forms.Panel()
    Me.pnlRunning = New System.Windows.Forms.Panel()
    Me.pnlHeader = New System.Windows.Forms.Panel()
    Me.lblViewName = New System.Windows.Forms.Label()
    Me.pnlButtons = New System.Windows.Forms.Panel()
    Me.btnHelp = New ValleMex.ccButton()
    Me.btnOK = New ValleMex.ccButton()
    Me.btnCancel = New ValleMex.ccButton()
    Me.ccNavBar1 = New ValleMex.ccNavBar()
    Me.pnlHeader.SuspendLayout()
    Me.pnlButtons.SuspendLayout()
    Me.SuspendLayout()
    '
    'pnlAccount
    '
    Me.pnlAccount.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
    Me.pnlAccount.Location = New System.Drawing.Point(191, 58)
    Me.pnlAccount.Name = "pnlAccount"
    Me.pnlAccount.Size = New System.Drawing.Size(200, 35)
    Me.pnlAccount.TabIndex = 3
    '
    'pnlData
    '
    Me.pnlData.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
    Me.pnlData.Location = New System.Drawing.Point(191, 140)
    Me.pnlData.Name = "pnlData"
    Me.pnlData.Size = New System.Drawing.Size(200, 35)
    Me.pnlData.TabIndex = 4
    '
    'pnlEmail
    '
    Me.pnlEmail.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
    Me.pnlEmail.Location = New System.Drawing.Point(191, 181)
    Me.pnlEmail.Name = "pnlEmail"
    Me.pnlEmail.Size = New System.Drawing.Size(200, 35)
    Me.pnlEmail.TabIndex = 6
    '
    'pnlErrors
    '
    Me.pnlErrors.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.pnlErrors.Location = New System.Drawing.Point(191, 222)
    Me.pnlErrors.Name = "pnlErrors"
    Me.pnlErrors.Size = New System.Drawing.Size(200, 35)
    Me.pnlErrors.TabIndex = 5
    '
    'pnlRunning
    '
    Me.pnlRunning.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.pnlRunning.Location = New System.Drawing.Point(191, 304)
    Me.pnlRunning.Name = "pnlRunning"
    Me.pnlRunning.Size = New System.Drawing.Size(200, 35)
    Me.pnlRunning.TabIndex = 11
    '
    'pnlHeader
    '
    Me.pnlHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(224, Byte), Integer))
    Me.pnlHeader.Controls.Add(Me.lblViewName)
    Me.pnlHeader.Location = New System.Drawing.Point(182, 12)
    Me.pnlHeader.Name = "pnlHeader"
    Me.pnlHeader.Size = New System.Drawing.Size(742, 31)
    Me.pnlHeader.TabIndex = 4
    '
    'lblViewName
    '
    Me.lblViewName.AutoSize = True
    Me.lblViewName.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblViewName.ForeColor = System.Drawing.Color.White
    Me.lblViewName.Location = New System.Drawing.Point(6, 0)
    Me.lblViewName.Name = "lblViewName"
    Me.lblViewName.Size = New System.Drawing.Size(74, 17)
    Me.lblViewName.TabIndex = 7
    Me.lblViewName.Text = "View Name"
    '
    'pnlButtons
    '
    Me.pnlButtons.BackColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(199, Byte), Integer))
    Me.pnlButtons.Controls.Add(Me.btnHelp)
    Me.pnlButtons.Controls.Add(Me.btnOK)
    Me.pnlButtons.Controls.Add(Me.btnCancel)
    Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.pnlButtons.Location = New System.Drawing.Point(0, 525)
    Me.pnlButtons.Name = "pnlButtons"
    Me.pnlButtons.Size = New System.Drawing.Size(936, 44)
    Me.pnlButtons.TabIndex = 13
    '
    'btnHelp
    '
    Me.btnHelp.BackcolorDown = System.Drawing.Color.Empty
    Me.btnHelp.BackcolorHovered = System.Drawing.Color.Empty
    Me.btnHelp.BlackedOut = False
    Me.btnHelp.BlackOutColor = System.Drawing.Color.Empty
    Me.btnHelp.Cursor = System.Windows.Forms.Cursors.Hand
    Me.btnHelp.CustomBackcolor = System.Drawing.Color.Transparent
    Me.btnHelp.DialogResult = System.Windows.Forms.DialogResult.None
    Me.btnHelp.IconAlignment = ValleMex.ccButton.genmButtonIconAlignment.defButtonIconAlignmentLeft
    Me.btnHelp.IconKey = Nothing
    Me.btnHelp.Location = New System.Drawing.Point(12, 3)
    Me.btnHelp.MainImageList = Nothing
    Me.btnHelp.Name = "btnHelp"
    Me.btnHelp.Padding = New System.Windows.Forms.Padding(10)
    Me.btnHelp.RightIconKey = ""
    Me.btnHelp.Size = New System.Drawing.Size(78, 35)
    Me.btnHelp.TabIndex = 4
    Me.btnHelp.Text = "Help"
    Me.btnHelp.TextAlignment = ValleMex.ccButton.genmButtonTextAlignment.defButtonTextAlignment_Center
    Me.btnHelp.UseAcceptButtonColors = False
    Me.btnHelp.UseCustomBackColor = False
    '
    'btnOK
    '
    Me.btnOK.BackcolorDown = System.Drawing.Color.Empty
    Me.btnOK.BackcolorHovered = System.Drawing.Color.Empty
    Me.btnOK.BlackedOut = False
    Me.btnOK.BlackOutColor = System.Drawing.Color.Empty
    Me.btnOK.Cursor = System.Windows.Forms.Cursors.Hand
    Me.btnOK.CustomBackcolor = System.Drawing.Color.Transparent
    Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.None
    Me.btnOK.IconAlignment = ValleMex.ccButton.genmButtonIconAlignment.defButtonIconAlignmentLeft
    Me.btnOK.IconKey = Nothing
    Me.btnOK.Location = New System.Drawing.Point(710, 3)
    Me.btnOK.MainImageList = Nothing
    Me.btnOK.Name = "btnOK"
    Me.btnOK.Padding = New System.Windows.Forms.Padding(10)
    Me.btnOK.RightIconKey = ""
    Me.btnOK.Size = New System.Drawing.Size(78, 35)
    Me.btnOK.TabIndex = 3
    Me.btnOK.Text = "OK"
    Me.btnOK.TextAlignment = ValleMex.ccButton.genmButtonTextAlignment.defButtonTextAlignment_Center
    Me.btnOK.UseAcceptButtonColors = False
    Me.btnOK.UseCustomBackColor = False
    '
    'btnCancel
    '
    Me.btnCancel.BackcolorDown = System.Drawing.Color.Empty
    Me.btnCancel.BackcolorHovered = System.Drawing.Color.Empty
    Me.btnCancel.BlackedOut = False
    Me.btnCancel.BlackOutColor = System.Drawing.Color.Empty
    Me.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand
    Me.btnCancel.CustomBackcolor = System.Drawing.Color.Transparent
    Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.None
    Me.btnCancel.IconAlignment = ValleMex.ccButton.genmButtonIconAlignment.defButtonIconAlignmentLeft
    Me.btnCancel.IconKey = Nothing
    Me.btnCancel.Location = New System.Drawing.Point(794, 3)
    Me.btnCancel.MainImageList = Nothing
    Me.btnCancel.Name = "btnCancel"
    Me.btnCancel.Padding = New System.Windows.Forms.Padding(10)
    Me.btnCancel.RightIconKey = ""
    Me.btnCancel.Size = New System.Drawing.Size(78, 35)
    Me.btnCancel.TabIndex = 2
    Me.btnCancel.Text = "Cancel"
    Me.btnCancel.TextAlignment = ValleMex.ccButton.genmButtonTextAlignment.defButtonTextAlignment_Center
    Me.btnCancel.UseAcceptButtonColors = False
    Me.btnCancel.UseCustomBackColor = False
    '
    'ccNavBar1
    '
    Me.ccNavBar1.ColorStyle = ValleMex.ccNavBar.genmNavBarColorStyle.defNavBarColorStyle_Accent
    Me.ccNavBar1.HeaderText = "Items"
    Me.ccNavBar1.Location = New System.Drawing.Point(12, 12)
    Me.ccNavBar1.MainImageList = Nothing
    Me.ccNavBar1.Name = "ccNavBar1"
    Me.ccNavBar1.Redraw = True
    Me.ccNavBar1.ShowHeader = True
    Me.ccNavBar1.ShowIcons = False
    Me.ccNavBar1.Size = New System.Drawing.Size(164, 499)
    Me.ccNavBar1.TabIndex = 1
    '
    'frmManagerPreferences
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(936, 569)
    Me.Controls.Add(Me.pnlButtons)
    Me.Controls.Add(Me.pnlHeader)
    Me.Controls.Add(Me.pnlRunning)
    Me.Controls.Add(Me.pnlEmail)
    Me.Controls.Add(Me.pnlErrors)
    Me.Controls.Add(Me.pnlData)
    Me.Controls.Add(Me.pnlAccount)
    Me.Controls.Add(Me.ccNavBar1)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmManagerPreferences"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "Preferences"
    Me.pnlHeader.ResumeLayout(False)
    Me.pnlHeader.PerformLayout()
    Me.pnlButtons.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub

End Class
