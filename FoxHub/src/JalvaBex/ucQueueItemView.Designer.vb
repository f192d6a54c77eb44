Imports FoxHub
Namespace Global.JalvaBex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucQueueItemView
  Inherits System.Windows.Forms.UserControl

  'UserControl overrides dispose to clean up the component list.
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    On Error GoTo L0
    mobjTheme = Nothing
    mobjMainImageList = Nothing
    mobjSession = Nothing

    Me.mlstButtonNames = Nothing
    Me.mlstbuttonHotSpots = Nothing
    Me.mrectActiveButton_HotSpot = Nothing
    If Not mobjBrush Is Nothing Then
      mobjBrush.Dispose()
      mobjBrush = Nothing
    End If

    If Not mobjStopQueueItemsThread Is Nothing Then
      mobjStopQueueItemsThread.Abort()
      mobjStopQueueItemsThread = Nothing
    End If

    If Not mobjPauseQueueItemsThread Is Nothing Then
      mobjPauseQueueItemsThread.Abort()
      mobjPauseQueueItemsThread = Nothing
    End If

    mobjDiag = Nothing

    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If

    MyBase.Dispose(disposing)

    On Error Resume Next
    Exit Sub
L0:
    Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
    Resume Next
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.ccScrollbar1 = New ValleMex.ccScrollbar()
    Me.ccInfoButton1 = New ValleMex.ccInfoButton()
    Me.ccProgressBar1 = New ValleMex.ccProgressBar()
    Me.SuspendLayout()
    '
    'ccScrollbar1
    '
    Me.ccScrollbar1.BlackedOut = False
    Me.ccScrollbar1.FullSpeedLock = False
    Me.ccScrollbar1.LargeChange = 5
    Me.ccScrollbar1.Location = New System.Drawing.Point(127, 16)
    Me.ccScrollbar1.MaxValue = 10
    Me.ccScrollbar1.MinValue = 0
    Me.ccScrollbar1.Name = "ccScrollbar1"
    Me.ccScrollbar1.Orientation = ValleMex.ccScrollbar.menmScrollbarMode.VErtical_Thin
    Me.ccScrollbar1.Size = New System.Drawing.Size(8, 121)
    Me.ccScrollbar1.SmallChange = 1
    Me.ccScrollbar1.TabIndex = 0
    Me.ccScrollbar1.Text = "CcScrollbar1"
    Me.ccScrollbar1.Value = 1
    Me.ccScrollbar1.ViewPercent = 25
    '
    'ccInfoButton1
    '
    Me.ccInfoButton1.BackcolorDown = System.Drawing.Color.Empty
    Me.ccInfoButton1.BackcolorHovered = System.Drawing.Color.Empty
    Me.ccInfoButton1.BlackedOut = False
    Me.ccInfoButton1.BlackOutColor = System.Drawing.Color.Empty
    Me.ccInfoButton1.ButtonType = ValleMex.ccInfoButton.genmButtonType.Fill_Solid
    Me.ccInfoButton1.Cursor = System.Windows.Forms.Cursors.Default
    Me.ccInfoButton1.DividerLineColor = System.Drawing.Color.Empty
    Me.ccInfoButton1.IconAlignment = ValleMex.ccInfoButton.genmButtonIconAlignment.LeftOfText
    Me.ccInfoButton1.IconKey = Nothing
    Me.ccInfoButton1.Location = New System.Drawing.Point(16, 19)
    Me.ccInfoButton1.MainImageList = Nothing
    Me.ccInfoButton1.Name = "ccInfoButton1"
    Me.ccInfoButton1.Padding = New System.Windows.Forms.Padding(5)
    Me.ccInfoButton1.Size = New System.Drawing.Size(86, 16)
    Me.ccInfoButton1.TabIndex = 1
    Me.ccInfoButton1.Text = "ccInfoButton1"
    Me.ccInfoButton1.TextAlignment = ValleMex.ccInfoButton.genmButtonTextAlignment.Upper_Center
    '
    'ccProgressBar1
    '
    Me.ccProgressBar1.BlackedOut = False
    Me.ccProgressBar1.BlackOutColor = System.Drawing.Color.Empty
    Me.ccProgressBar1.ColorMode = ValleMex.ccProgressBar.genmColorMode.Custom
    Me.ccProgressBar1.DisplayTextForecolor = System.Drawing.Color.Empty
    Me.ccProgressBar1.DisplayTextLocation = ValleMex.ccProgressBar.genmDisplayTextLocation.Inside
    Me.ccProgressBar1.DisplayTextStyle = ValleMex.ccProgressBar.genmDisplayTextStyle.NoDisplay
    Me.ccProgressBar1.Location = New System.Drawing.Point(17, 54)
    Me.ccProgressBar1.MaxValue = 100
    Me.ccProgressBar1.MinValue = 0
    Me.ccProgressBar1.Name = "ccProgressBar1"
    Me.ccProgressBar1.Size = New System.Drawing.Size(84, 15)
    Me.ccProgressBar1.TabIndex = 2
    Me.ccProgressBar1.Text = "CcProgressBar1"
    Me.ccProgressBar1.TextPrefix = ""
    Me.ccProgressBar1.TextSuffix = ""
    Me.ccProgressBar1.TrackColor = System.Drawing.Color.Gainsboro
    Me.ccProgressBar1.Value = 50
    Me.ccProgressBar1.ValueBarColor = System.Drawing.Color.Blue
    '
    'ucQueueItemView
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.ccProgressBar1)
    Me.Controls.Add(Me.ccInfoButton1)
    Me.Controls.Add(Me.ccScrollbar1)
    Me.Name = "ucQueueItemView"
    Me.Size = New System.Drawing.Size(151, 150)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents ccScrollbar1 As ValleMex.ccScrollbar
  Friend WithEvents ccInfoButton1 As ValleMex.ccInfoButton
  Friend WithEvents ccProgressBar1 As ValleMex.ccProgressBar

End Class
End Namespace
