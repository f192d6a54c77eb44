#Region "Imports"

Imports FOXClientLicense
Imports FOXDiag
Imports FOXEnum

#End Region
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBotflow
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        On Error GoTo ErrorHandler

        mobjLicense = Nothing
        mobjMainImageList = Nothing
        mobjTheme = Nothing
        mobjBotflowInfo = New modLicenseConstants.BotflowInfo()
        mobjLanguage = Nothing
        mobjLicense = Nothing
        mobjDiag = Nothing
        If disposing Then
            If (Not (components) Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc, 0, genmTraceLineColor.LineColor_Black, -1)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtBotflowName = New ValleMex.ucTextbox()
        Me.txtSignature = New ValleMex.ucTextbox()
        Me.txtDomain = New ValleMex.ucTextbox()
        Me.txtMachineName = New ValleMex.ucTextbox()
        Me.txtDateLastModified = New ValleMex.ucTextbox()
        Me.lblBotflowName = New System.Windows.Forms.Label()
        Me.lblSignature = New System.Windows.Forms.Label()
        Me.lblDomain = New System.Windows.Forms.Label()
        Me.lblMachineName = New System.Windows.Forms.Label()
        Me.lblDateLastModified = New System.Windows.Forms.Label()
        Me.btnOkCancel = New ValleMex.ccButtonBar()
        Me.SuspendLayout()
        '
        'txtBotflowName
        '
        Me.txtBotflowName.Alignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtBotflowName.BlackedOut = False
        Me.txtBotflowName.BlackedOutColor = System.Drawing.Color.Empty
        Me.txtBotflowName.BorderColor = System.Drawing.Color.Silver
        Me.txtBotflowName.BorderThickness = 1
        Me.txtBotflowName.ClearTextOnDropdownSelected = True
        Me.txtBotflowName.Culture = CType(-1, FOXEnum.genmLanguage)
        Me.txtBotflowName.DropdownItems = Nothing
        Me.txtBotflowName.Editable = True
        Me.txtBotflowName.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.txtBotflowName.Location = New System.Drawing.Point(129, 12)
        Me.txtBotflowName.MaxDropdownItems = 10
        Me.txtBotflowName.MaxLength = 32767
        Me.txtBotflowName.Multiline = False
        Me.txtBotflowName.Name = "txtBotflowName"
        Me.txtBotflowName.Padding = New System.Windows.Forms.Padding(5)
        Me.txtBotflowName.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.txtBotflowName.PlaceholderText = ""
        Me.txtBotflowName.PlaceholderTextForecolor = System.Drawing.Color.Silver
        Me.txtBotflowName.RaiseEventTextChangedSettled = False
        Me.txtBotflowName.SelectionLength = 0
        Me.txtBotflowName.SelectionStart = 0
        Me.txtBotflowName.Size = New System.Drawing.Size(532, 27)
        Me.txtBotflowName.SpinAllowsTokens = False
        Me.txtBotflowName.SpinIsDouble = False
        Me.txtBotflowName.SpinMaxIncrement = 1.0R
        Me.txtBotflowName.SpinMaxValue = 999999.0R
        Me.txtBotflowName.SpinMinValue = 0R
        Me.txtBotflowName.TabIndex = 0
        Me.txtBotflowName.UseSystemPasswordChar = False
        '
        'txtSignature
        '
        Me.txtSignature.Alignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtSignature.BlackedOut = False
        Me.txtSignature.BlackedOutColor = System.Drawing.Color.Empty
        Me.txtSignature.BorderColor = System.Drawing.Color.Silver
        Me.txtSignature.BorderThickness = 1
        Me.txtSignature.ClearTextOnDropdownSelected = True
        Me.txtSignature.Culture = CType(-1, FOXEnum.genmLanguage)
        Me.txtSignature.DropdownItems = Nothing
        Me.txtSignature.Editable = True
        Me.txtSignature.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.txtSignature.Location = New System.Drawing.Point(129, 59)
        Me.txtSignature.MaxDropdownItems = 10
        Me.txtSignature.MaxLength = 32767
        Me.txtSignature.Multiline = False
        Me.txtSignature.Name = "txtSignature"
        Me.txtSignature.Padding = New System.Windows.Forms.Padding(5)
        Me.txtSignature.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.txtSignature.PlaceholderText = ""
        Me.txtSignature.PlaceholderTextForecolor = System.Drawing.Color.Silver
        Me.txtSignature.RaiseEventTextChangedSettled = False
        Me.txtSignature.SelectionLength = 0
        Me.txtSignature.SelectionStart = 0
        Me.txtSignature.Size = New System.Drawing.Size(527, 27)
        Me.txtSignature.SpinAllowsTokens = False
        Me.txtSignature.SpinIsDouble = False
        Me.txtSignature.SpinMaxIncrement = 1.0R
        Me.txtSignature.SpinMaxValue = 999999.0R
        Me.txtSignature.SpinMinValue = 0R
        Me.txtSignature.TabIndex = 1
        Me.txtSignature.UseSystemPasswordChar = False
        '
        'txtDomain
        '
        Me.txtDomain.Alignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtDomain.BlackedOut = False
        Me.txtDomain.BlackedOutColor = System.Drawing.Color.Empty
        Me.txtDomain.BorderColor = System.Drawing.Color.Silver
        Me.txtDomain.BorderThickness = 1
        Me.txtDomain.ClearTextOnDropdownSelected = True
        Me.txtDomain.Culture = CType(-1, FOXEnum.genmLanguage)
        Me.txtDomain.DropdownItems = Nothing
        Me.txtDomain.Editable = True
        Me.txtDomain.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.txtDomain.Location = New System.Drawing.Point(129, 103)
        Me.txtDomain.MaxDropdownItems = 10
        Me.txtDomain.MaxLength = 32767
        Me.txtDomain.Multiline = False
        Me.txtDomain.Name = "txtDomain"
        Me.txtDomain.Padding = New System.Windows.Forms.Padding(5)
        Me.txtDomain.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.txtDomain.PlaceholderText = ""
        Me.txtDomain.PlaceholderTextForecolor = System.Drawing.Color.Silver
        Me.txtDomain.RaiseEventTextChangedSettled = False
        Me.txtDomain.SelectionLength = 0
        Me.txtDomain.SelectionStart = 0
        Me.txtDomain.Size = New System.Drawing.Size(259, 27)
        Me.txtDomain.SpinAllowsTokens = False
        Me.txtDomain.SpinIsDouble = False
        Me.txtDomain.SpinMaxIncrement = 1.0R
        Me.txtDomain.SpinMaxValue = 999999.0R
        Me.txtDomain.SpinMinValue = 0R
        Me.txtDomain.TabIndex = 2
        Me.txtDomain.UseSystemPasswordChar = False
        '
        'txtMachineName
        '
        Me.txtMachineName.Alignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtMachineName.BlackedOut = False
        Me.txtMachineName.BlackedOutColor = System.Drawing.Color.Empty
        Me.txtMachineName.BorderColor = System.Drawing.Color.Silver
        Me.txtMachineName.BorderThickness = 1
        Me.txtMachineName.ClearTextOnDropdownSelected = True
        Me.txtMachineName.Culture = CType(-1, FOXEnum.genmLanguage)
        Me.txtMachineName.DropdownItems = Nothing
        Me.txtMachineName.Editable = True
        Me.txtMachineName.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.txtMachineName.Location = New System.Drawing.Point(130, 145)
        Me.txtMachineName.MaxDropdownItems = 10
        Me.txtMachineName.MaxLength = 32767
        Me.txtMachineName.Multiline = False
        Me.txtMachineName.Name = "txtMachineName"
        Me.txtMachineName.Padding = New System.Windows.Forms.Padding(5)
        Me.txtMachineName.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.txtMachineName.PlaceholderText = ""
        Me.txtMachineName.PlaceholderTextForecolor = System.Drawing.Color.Silver
        Me.txtMachineName.RaiseEventTextChangedSettled = False
        Me.txtMachineName.SelectionLength = 0
        Me.txtMachineName.SelectionStart = 0
        Me.txtMachineName.Size = New System.Drawing.Size(258, 27)
        Me.txtMachineName.SpinAllowsTokens = False
        Me.txtMachineName.SpinIsDouble = False
        Me.txtMachineName.SpinMaxIncrement = 1.0R
        Me.txtMachineName.SpinMaxValue = 999999.0R
        Me.txtMachineName.SpinMinValue = 0R
        Me.txtMachineName.TabIndex = 3
        Me.txtMachineName.UseSystemPasswordChar = False
        '
        'txtDateLastModified
        '
        Me.txtDateLastModified.Alignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtDateLastModified.BlackedOut = False
        Me.txtDateLastModified.BlackedOutColor = System.Drawing.Color.Empty
        Me.txtDateLastModified.BorderColor = System.Drawing.Color.Silver
        Me.txtDateLastModified.BorderThickness = 1
        Me.txtDateLastModified.ClearTextOnDropdownSelected = True
        Me.txtDateLastModified.Culture = CType(-1, FOXEnum.genmLanguage)
        Me.txtDateLastModified.DropdownItems = Nothing
        Me.txtDateLastModified.Editable = True
        Me.txtDateLastModified.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.txtDateLastModified.Location = New System.Drawing.Point(130, 188)
        Me.txtDateLastModified.MaxDropdownItems = 10
        Me.txtDateLastModified.MaxLength = 32767
        Me.txtDateLastModified.Multiline = False
        Me.txtDateLastModified.Name = "txtDateLastModified"
        Me.txtDateLastModified.Padding = New System.Windows.Forms.Padding(5)
        Me.txtDateLastModified.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.txtDateLastModified.PlaceholderText = ""
        Me.txtDateLastModified.PlaceholderTextForecolor = System.Drawing.Color.Silver
        Me.txtDateLastModified.RaiseEventTextChangedSettled = False
        Me.txtDateLastModified.SelectionLength = 0
        Me.txtDateLastModified.SelectionStart = 0
        Me.txtDateLastModified.Size = New System.Drawing.Size(258, 27)
        Me.txtDateLastModified.SpinAllowsTokens = False
        Me.txtDateLastModified.SpinIsDouble = False
        Me.txtDateLastModified.SpinMaxIncrement = 1.0R
        Me.txtDateLastModified.SpinMaxValue = 999999.0R
        Me.txtDateLastModified.SpinMinValue = 0R
        Me.txtDateLastModified.TabIndex = 4
        Me.txtDateLastModified.UseSystemPasswordChar = False
        '
        'lblBotflowName
        '
        Me.lblBotflowName.AutoSize = True
        Me.lblBotflowName.Location = New System.Drawing.Point(21, 20)
        Me.lblBotflowName.Name = "lblBotflowName"
        Me.lblBotflowName.Size = New System.Drawing.Size(38, 13)
        Me.lblBotflowName.TabIndex = 6
        Me.lblBotflowName.Text = "Name:"
        '
        'lblSignature
        '
        Me.lblSignature.AutoSize = True
        Me.lblSignature.Location = New System.Drawing.Point(21, 63)
        Me.lblSignature.Name = "lblSignature"
        Me.lblSignature.Size = New System.Drawing.Size(55, 13)
        Me.lblSignature.TabIndex = 7
        Me.lblSignature.Text = "Signature:"
        '
        'lblDomain
        '
        Me.lblDomain.AutoSize = True
        Me.lblDomain.Location = New System.Drawing.Point(21, 107)
        Me.lblDomain.Name = "lblDomain"
        Me.lblDomain.Size = New System.Drawing.Size(46, 13)
        Me.lblDomain.TabIndex = 8
        Me.lblDomain.Text = "Domain:"
        '
        'lblMachineName
        '
        Me.lblMachineName.AutoSize = True
        Me.lblMachineName.Location = New System.Drawing.Point(21, 156)
        Me.lblMachineName.Name = "lblMachineName"
        Me.lblMachineName.Size = New System.Drawing.Size(82, 13)
        Me.lblMachineName.TabIndex = 9
        Me.lblMachineName.Text = "Machine Name:"
        '
        'lblDateLastModified
        '
        Me.lblDateLastModified.AutoSize = True
        Me.lblDateLastModified.Location = New System.Drawing.Point(21, 194)
        Me.lblDateLastModified.Name = "lblDateLastModified"
        Me.lblDateLastModified.Size = New System.Drawing.Size(94, 13)
        Me.lblDateLastModified.TabIndex = 10
        Me.lblDateLastModified.Text = "Date last modified:"
        '
        'btnOkCancel
        '
        Me.btnOkCancel.BackcolorExpanded = System.Drawing.Color.White
        Me.btnOkCancel.BackcolorHovered = System.Drawing.Color.DarkBlue
        Me.btnOkCancel.ForecolorExpanded = System.Drawing.Color.Black
        Me.btnOkCancel.ForecolorHovered = System.Drawing.Color.White
        Me.btnOkCancel.LabelForecolor = System.Drawing.Color.Gray
        Me.btnOkCancel.LineColor = System.Drawing.Color.Gray
        Me.btnOkCancel.Location = New System.Drawing.Point(36, 274)
        Me.btnOkCancel.MenuBackcolor = System.Drawing.Color.Gray
        Me.btnOkCancel.MenuBackcolorHovered = System.Drawing.Color.Blue
        Me.btnOkCancel.MenuForecolor = System.Drawing.Color.Black
        Me.btnOkCancel.MenuForecolorHovered = System.Drawing.Color.Black
        Me.btnOkCancel.MenuLineColor = System.Drawing.Color.Black
        Me.btnOkCancel.Name = "btnOkCancel"
        Me.btnOkCancel.Redraw = True
        Me.btnOkCancel.Size = New System.Drawing.Size(619, 31)
        Me.btnOkCancel.TabIndex = 12
        '
        'frmBotflow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(673, 305)
        Me.Controls.Add(Me.btnOkCancel)
        Me.Controls.Add(Me.lblDateLastModified)
        Me.Controls.Add(Me.lblMachineName)
        Me.Controls.Add(Me.lblDomain)
        Me.Controls.Add(Me.lblSignature)
        Me.Controls.Add(Me.lblBotflowName)
        Me.Controls.Add(Me.txtDateLastModified)
        Me.Controls.Add(Me.txtMachineName)
        Me.Controls.Add(Me.txtDomain)
        Me.Controls.Add(Me.txtSignature)
        Me.Controls.Add(Me.txtBotflowName)
        Me.Name = "frmBotflow"
        Me.Text = "Botflow"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents txtBotflowName As ValleMex.ucTextbox
    Friend WithEvents txtSignature As ValleMex.ucTextbox
    Friend WithEvents txtDomain As ValleMex.ucTextbox
    Friend WithEvents txtMachineName As ValleMex.ucTextbox
    Friend WithEvents txtDateLastModified As ValleMex.ucTextbox
    Friend WithEvents lblBotflowName As System.Windows.Forms.Label
    Friend WithEvents lblSignature As System.Windows.Forms.Label
    Friend WithEvents lblDomain As System.Windows.Forms.Label
    Friend WithEvents lblMachineName As System.Windows.Forms.Label
    Friend WithEvents lblDateLastModified As System.Windows.Forms.Label
    Friend WithEvents btnOkCancel As ValleMex.ccButtonBar
End Class
