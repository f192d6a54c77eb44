Imports System.Reflection

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPleaseWait
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		On Error GoTo RaiseError

		If mobjFormLayoutEngine IsNot Nothing Then
			mobjFormLayoutEngine.Dispose()
			mobjFormLayoutEngine = Nothing
		End If

		mobjTheme = Nothing
		mobjMainImageList = Nothing
		mobjSession = Nothing

		mobjDiag = Nothing
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
		On Error Resume Next
		Exit Sub
RaiseError:
		MyPrintErr(MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next

	End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblPleaseWait = New System.Windows.Forms.Label()
        Me.CcProgressBar1 = New ValleMex.ccProgressBar()
        Me.SuspendLayout()
        '
        'lblPleaseWait
        '
        Me.lblPleaseWait.AutoSize = True
        Me.lblPleaseWait.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPleaseWait.Location = New System.Drawing.Point(205, 82)
        Me.lblPleaseWait.Name = "lblPleaseWait"
        Me.lblPleaseWait.Size = New System.Drawing.Size(75, 16)
        Me.lblPleaseWait.TabIndex = 0
        Me.lblPleaseWait.Text = "Please wait"
        Me.lblPleaseWait.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CcProgressBar1
        '
        Me.CcProgressBar1.BlackedOut = False
        Me.CcProgressBar1.BlackOutColor = System.Drawing.Color.Empty
        Me.CcProgressBar1.ColorMode = ValleMex.ccProgressBar.genmColorMode.User
        Me.CcProgressBar1.DisplayTextForecolor = System.Drawing.Color.Empty
        Me.CcProgressBar1.DisplayTextLocation = ValleMex.ccProgressBar.genmDisplayTextLocation.Over
        Me.CcProgressBar1.DisplayTextStyle = ValleMex.ccProgressBar.genmDisplayTextStyle.Number
        Me.CcProgressBar1.Location = New System.Drawing.Point(154, 149)
        Me.CcProgressBar1.MaxValue = 100
        Me.CcProgressBar1.MinValue = 0
        Me.CcProgressBar1.Name = "CcProgressBar1"
        Me.CcProgressBar1.Size = New System.Drawing.Size(254, 21)
        Me.CcProgressBar1.TabIndex = 1
        Me.CcProgressBar1.Text = "CcProgressBar1"
        Me.CcProgressBar1.TextPrefix = ""
        Me.CcProgressBar1.TextSuffix = ""
        Me.CcProgressBar1.TrackColor = System.Drawing.Color.Gainsboro
        Me.CcProgressBar1.Value = 50
        Me.CcProgressBar1.ValueBarColor = System.Drawing.Color.Blue
        '
        'frmPleaseWait
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(596, 393)
        Me.Controls.Add(Me.CcProgressBar1)
        Me.Controls.Add(Me.lblPleaseWait)
        Me.Name = "frmPleaseWait"
        Me.Text = "Please wait"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblPleaseWait As Label
    Friend WithEvents CcProgressBar1 As ValleMex.ccProgressBar
End Class
