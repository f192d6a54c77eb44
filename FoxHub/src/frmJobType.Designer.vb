Imports FOXDiag

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmJobType
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        On Error GoTo ErrorHandler ' #ErrorHandler#
        ' Unhook the Session reference
        If Not mobjFormLayoutEngine Is Nothing Then
            mobjFormLayoutEngine.Dispose()
            mobjFormLayoutEngine = Nothing
        End If

        ' Destroy refs
        mobjTheme = Nothing
        mobjMainImageList = Nothing
        mobjSession = Nothing
        mobjDiag = Nothing

        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)
        On Error Resume Next ' #ErrorHandler#
        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next

    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.pnlSoloJob = New System.Windows.Forms.Panel()
        Me.lblSoloJobDescription = New System.Windows.Forms.Label()
        Me.lblSoloJob = New System.Windows.Forms.Label()
        Me.pnlIconSoloJob = New System.Windows.Forms.Panel()
        Me.pnlDataJob = New System.Windows.Forms.Panel()
        Me.lblDataJobDescription = New System.Windows.Forms.Label()
        Me.lblDataJob = New System.Windows.Forms.Label()
        Me.pnlIconDataJob = New System.Windows.Forms.Panel()
        Me.lblHelp = New System.Windows.Forms.Label()
        Me.lblHeader = New System.Windows.Forms.Label()
        Me.pnlSoloJob.SuspendLayout()
        Me.pnlDataJob.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlSoloJob
        '
        Me.pnlSoloJob.Controls.Add(Me.lblSoloJobDescription)
        Me.pnlSoloJob.Controls.Add(Me.lblSoloJob)
        Me.pnlSoloJob.Controls.Add(Me.pnlIconSoloJob)
        Me.pnlSoloJob.Location = New System.Drawing.Point(103, 91)
        Me.pnlSoloJob.Name = "pnlSoloJob"
        Me.pnlSoloJob.Size = New System.Drawing.Size(184, 283)
        Me.pnlSoloJob.TabIndex = 0
        '
        'lblSoloJobDescription
        '
        Me.lblSoloJobDescription.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSoloJobDescription.Location = New System.Drawing.Point(29, 212)
        Me.lblSoloJobDescription.Name = "lblSoloJobDescription"
        Me.lblSoloJobDescription.Size = New System.Drawing.Size(115, 42)
        Me.lblSoloJobDescription.TabIndex = 2
        Me.lblSoloJobDescription.Text = "Job is worked by a single bot"
        Me.lblSoloJobDescription.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSoloJob
        '
        Me.lblSoloJob.AutoSize = True
        Me.lblSoloJob.Font = New System.Drawing.Font("Segoe UI", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSoloJob.Location = New System.Drawing.Point(32, 162)
        Me.lblSoloJob.Name = "lblSoloJob"
        Me.lblSoloJob.Size = New System.Drawing.Size(106, 32)
        Me.lblSoloJob.TabIndex = 1
        Me.lblSoloJob.Text = "Solo Job"
        '
        'pnlIconSoloJob
        '
        Me.pnlIconSoloJob.Location = New System.Drawing.Point(36, 27)
        Me.pnlIconSoloJob.Name = "pnlIconSoloJob"
        Me.pnlIconSoloJob.Size = New System.Drawing.Size(100, 100)
        Me.pnlIconSoloJob.TabIndex = 0
        '
        'pnlDataJob
        '
        Me.pnlDataJob.Controls.Add(Me.lblDataJobDescription)
        Me.pnlDataJob.Controls.Add(Me.lblDataJob)
        Me.pnlDataJob.Controls.Add(Me.pnlIconDataJob)
        Me.pnlDataJob.Location = New System.Drawing.Point(361, 91)
        Me.pnlDataJob.Name = "pnlDataJob"
        Me.pnlDataJob.Size = New System.Drawing.Size(197, 282)
        Me.pnlDataJob.TabIndex = 1
        '
        'lblDataJobDescription
        '
        Me.lblDataJobDescription.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDataJobDescription.Location = New System.Drawing.Point(10, 220)
        Me.lblDataJobDescription.Name = "lblDataJobDescription"
        Me.lblDataJobDescription.Size = New System.Drawing.Size(172, 44)
        Me.lblDataJobDescription.TabIndex = 2
        Me.lblDataJobDescription.Text = "Data is divided and worked by many bots"
        Me.lblDataJobDescription.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDataJob
        '
        Me.lblDataJob.AutoSize = True
        Me.lblDataJob.Font = New System.Drawing.Font("Segoe UI", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDataJob.Location = New System.Drawing.Point(34, 171)
        Me.lblDataJob.Name = "lblDataJob"
        Me.lblDataJob.Size = New System.Drawing.Size(108, 32)
        Me.lblDataJob.TabIndex = 1
        Me.lblDataJob.Text = "Data Job"
        '
        'pnlIconDataJob
        '
        Me.pnlIconDataJob.Location = New System.Drawing.Point(37, 27)
        Me.pnlIconDataJob.Name = "pnlIconDataJob"
        Me.pnlIconDataJob.Size = New System.Drawing.Size(101, 100)
        Me.pnlIconDataJob.TabIndex = 0
        '
        'lblHelp
        '
        Me.lblHelp.AutoSize = True
        Me.lblHelp.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHelp.Location = New System.Drawing.Point(262, 444)
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Size = New System.Drawing.Size(117, 20)
        Me.lblHelp.TabIndex = 6
        Me.lblHelp.Text = "Help me choose"
        '
        'lblHeader
        '
        Me.lblHeader.AutoSize = True
        Me.lblHeader.Font = New System.Drawing.Font("Segoe UI", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeader.Location = New System.Drawing.Point(181, 35)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(378, 37)
        Me.lblHeader.TabIndex = 7
        Me.lblHeader.Text = "Choose the type of job to add:"
        '
        'frmJobType
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(730, 542)
        Me.Controls.Add(Me.lblHeader)
        Me.Controls.Add(Me.lblHelp)
        Me.Controls.Add(Me.pnlDataJob)
        Me.Controls.Add(Me.pnlSoloJob)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "frmJobType"
        Me.Text = "Job Type"
        Me.pnlSoloJob.ResumeLayout(False)
        Me.pnlSoloJob.PerformLayout()
        Me.pnlDataJob.ResumeLayout(False)
        Me.pnlDataJob.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pnlSoloJob As System.Windows.Forms.Panel
    Friend WithEvents pnlIconSoloJob As System.Windows.Forms.Panel
    Friend WithEvents pnlDataJob As System.Windows.Forms.Panel
    Friend WithEvents pnlIconDataJob As System.Windows.Forms.Panel
    Friend WithEvents lblHelp As System.Windows.Forms.Label
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents lblSoloJob As System.Windows.Forms.Label
    Friend WithEvents lblSoloJobDescription As System.Windows.Forms.Label
    Friend WithEvents lblDataJob As System.Windows.Forms.Label
    Friend WithEvents lblDataJobDescription As System.Windows.Forms.Label
End Class
