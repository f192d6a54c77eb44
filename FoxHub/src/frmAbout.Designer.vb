<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbout
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        On Error GoTo ErrorHandler

        mobjTheme = Nothing
        mobjMainImageList = Nothing
        mobjControlCore = Nothing
        mobjDiag = Nothing

        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)

        On Error Resume Next
        Exit Sub
ErrorHandler:
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.btnOK = New ValleMex.ccButton()
        Me.lblCopyright = New System.Windows.Forms.Label()
        Me.pnlLogo = New System.Windows.Forms.Panel()
        Me.lblEdition = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.lblTechnicalSupport = New System.Windows.Forms.Label()
        Me.lblPhone = New System.Windows.Forms.Label()
        Me.lblWebsite = New System.Windows.Forms.Label()
        Me.lblEmail = New System.Windows.Forms.Label()
        Me.lblSessionID = New System.Windows.Forms.Label()
        Me.lblOCRCopyright = New System.Windows.Forms.Label()
        Me.pnlButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlButtons
        '
        Me.pnlButtons.BackColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.pnlButtons.Controls.Add(Me.btnOK)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Location = New System.Drawing.Point(0, 461)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(730, 81)
        Me.pnlButtons.TabIndex = 4
        '
        'btnOK
        '
        Me.btnOK.BackcolorDown = System.Drawing.Color.Empty
        Me.btnOK.BackcolorHovered = System.Drawing.Color.Empty
        Me.btnOK.BlackedOut = False
        Me.btnOK.BlackOutColor = System.Drawing.Color.Empty
        Me.btnOK.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnOK.IconAlignment = ValleMex.ccButton.genmButtonIconAlignment.[Default]
        Me.btnOK.IconKey = Nothing
        Me.btnOK.Location = New System.Drawing.Point(601, 15)
        Me.btnOK.MainImageList = Nothing
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Padding = New System.Windows.Forms.Padding(10)
        Me.btnOK.Size = New System.Drawing.Size(112, 52)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        Me.btnOK.TextAlignment = ValleMex.ccButton.genmButtonTextAlignment.[Default]
        Me.btnOK.UseAcceptButtonColors = False
        '
        'lblCopyright
        '
        Me.lblCopyright.AutoSize = True
        Me.lblCopyright.Location = New System.Drawing.Point(231, 404)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Size = New System.Drawing.Size(209, 15)
        Me.lblCopyright.TabIndex = 5
        Me.lblCopyright.Text = "Copyright 1995 - 2017, ValreLix, Inc."
        '
        'pnlLogo
        '
        Me.pnlLogo.Location = New System.Drawing.Point(147, 49)
        Me.pnlLogo.Name = "pnlLogo"
        Me.pnlLogo.Size = New System.Drawing.Size(359, 115)
        Me.pnlLogo.TabIndex = 6
        '
        'lblEdition
        '
        Me.lblEdition.AutoSize = True
        Me.lblEdition.Location = New System.Drawing.Point(283, 193)
        Me.lblEdition.Name = "lblEdition"
        Me.lblEdition.Size = New System.Drawing.Size(99, 15)
        Me.lblEdition.TabIndex = 7
        Me.lblEdition.Text = "Enterprise Edition"
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.Location = New System.Drawing.Point(283, 221)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(70, 15)
        Me.lblVersion.TabIndex = 8
        Me.lblVersion.Text = "Version x.x.x"
        '
        'lblTechnicalSupport
        '
        Me.lblTechnicalSupport.AutoSize = True
        Me.lblTechnicalSupport.Location = New System.Drawing.Point(281, 290)
        Me.lblTechnicalSupport.Name = "lblTechnicalSupport"
        Me.lblTechnicalSupport.Size = New System.Drawing.Size(106, 15)
        Me.lblTechnicalSupport.TabIndex = 9
        Me.lblTechnicalSupport.Text = "Technical Support:"
        '
        'lblPhone
        '
        Me.lblPhone.AutoSize = True
        Me.lblPhone.Location = New System.Drawing.Point(281, 317)
        Me.lblPhone.Name = "lblPhone"
        Me.lblPhone.Size = New System.Drawing.Size(88, 15)
        Me.lblPhone.TabIndex = 10
        Me.lblPhone.Text = "1-800-555-5555"
        '
        'lblWebsite
        '
        Me.lblWebsite.AutoSize = True
        Me.lblWebsite.Location = New System.Drawing.Point(281, 372)
        Me.lblWebsite.Name = "lblWebsite"
        Me.lblWebsite.Size = New System.Drawing.Size(165, 15)
        Me.lblWebsite.TabIndex = 12
        Me.lblWebsite.Text = "www.company.example/support"
        '
        'lblEmail
        '
        Me.lblEmail.AutoSize = True
        Me.lblEmail.Location = New System.Drawing.Point(281, 345)
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.Size = New System.Drawing.Size(140, 15)
        Me.lblEmail.TabIndex = 11
        Me.lblEmail.Text = "success@company.example"
        '
        'lblSessionID
        '
        Me.lblSessionID.AutoSize = True
        Me.lblSessionID.Location = New System.Drawing.Point(283, 248)
        Me.lblSessionID.Name = "lblSessionID"
        Me.lblSessionID.Size = New System.Drawing.Size(54, 15)
        Me.lblSessionID.TabIndex = 13
        Me.lblSessionID.Text = "Session x"
        '
        'lblOCRCopyright
        '
        Me.lblOCRCopyright.AutoSize = True
        Me.lblOCRCopyright.Location = New System.Drawing.Point(231, 431)
        Me.lblOCRCopyright.Name = "lblOCRCopyright"
        Me.lblOCRCopyright.Size = New System.Drawing.Size(329, 15)
        Me.lblOCRCopyright.TabIndex = 14
        Me.lblOCRCopyright.Text = "Portions of this product were created using Nicomsoft OCR..."
        '
        'frmAbout
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(730, 542)
        Me.Controls.Add(Me.lblOCRCopyright)
        Me.Controls.Add(Me.lblSessionID)
        Me.Controls.Add(Me.lblWebsite)
        Me.Controls.Add(Me.lblEmail)
        Me.Controls.Add(Me.lblPhone)
        Me.Controls.Add(Me.lblTechnicalSupport)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.lblEdition)
        Me.Controls.Add(Me.pnlLogo)
        Me.Controls.Add(Me.lblCopyright)
        Me.Controls.Add(Me.pnlButtons)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "frmAbout"
        Me.Text = "frmAbout"
        Me.pnlButtons.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents pnlButtons As System.Windows.Forms.Panel
    Friend WithEvents btnOK As ValleMex.ccButton
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
    Friend WithEvents pnlLogo As System.Windows.Forms.Panel
    Friend WithEvents lblEdition As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblTechnicalSupport As System.Windows.Forms.Label
    Friend WithEvents lblPhone As System.Windows.Forms.Label
    Friend WithEvents lblWebsite As System.Windows.Forms.Label
    Friend WithEvents lblEmail As System.Windows.Forms.Label
    Friend WithEvents lblSessionID As System.Windows.Forms.Label
    Friend WithEvents lblOCRCopyright As System.Windows.Forms.Label
End Class
