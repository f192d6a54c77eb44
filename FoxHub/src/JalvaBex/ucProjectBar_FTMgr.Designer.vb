Imports FoxHub
Imports System.Reflection
Imports FOXDiag.modDiag

Namespace Global.JalvaBex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucProjectBar_FTMgr
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(disposing As Boolean)

        On Error GoTo Error_Handler

        '---Release the events attached to the add panel.
        For Each objControl As Control In pnlAdd.Controls
            RemoveHandler objControl.MouseLeave, AddressOf pnlAdd_MouseLeave
        Next

        '---Release the brush used for drawing.
        If (mobjBrush IsNot Nothing) Then
            mobjBrush.Dispose()
            mobjBrush = Nothing
        End If

        '---Release the font used for the item titles.
        If (mobjItemFont IsNot Nothing) Then
            mobjItemFont.Dispose()
            mobjItemFont = Nothing
        End If

        '---Release the font used for the counts.
        If (mobjCountFont IsNot Nothing) Then
            mobjCountFont.Dispose()
            mobjCountFont = Nothing
        End If

        '---Release the reference to the rectange objects.
        mrectAddHotspot = Nothing
        mrectBotsHotSpot = Nothing
        mrectJobsHotSpot = Nothing
        mrectScheduleItemHotSpot = Nothing

        mobjCurrentUser = Nothing
        mobjMainImageList = Nothing
        mobjTheme = Nothing

        mobjSession = Nothing

        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If

        MyBase.Dispose(disposing)

        On Error Resume Next
        Exit Sub

Error_Handler:
        MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ucVerticalScrollbar = New ValleMex.ccScrollbar()
        Me.btnBot = New ValleMex.ccButton()
        Me.pnlAdd = New System.Windows.Forms.Panel()
        Me.btnSchedule = New ValleMex.ccButton()
        Me.btnJob = New ValleMex.ccButton()
        Me.pnlAdd.SuspendLayout()
        Me.SuspendLayout()
        '
        'ucVerticalScrollbar
        '
        Me.ucVerticalScrollbar.BlackedOut = False
        Me.ucVerticalScrollbar.FullSpeedLock = False
        Me.ucVerticalScrollbar.LargeChange = 5
        Me.ucVerticalScrollbar.Location = New System.Drawing.Point(292, 23)
        Me.ucVerticalScrollbar.MaxValue = 10
        Me.ucVerticalScrollbar.MinValue = 1
        Me.ucVerticalScrollbar.Name = "ucVerticalScrollbar"
        Me.ucVerticalScrollbar.Orientation = ValleMex.ccScrollbar.menmScrollbarMode.Vertical
        Me.ucVerticalScrollbar.Size = New System.Drawing.Size(21, 602)
        Me.ucVerticalScrollbar.SmallChange = 1
        Me.ucVerticalScrollbar.TabIndex = 16
        Me.ucVerticalScrollbar.Text = "UcScrollbar1"
        Me.ucVerticalScrollbar.Value = 1
        Me.ucVerticalScrollbar.ViewPercent = 25
        '
        'btnBot
        '
        Me.btnBot.BackcolorDown = System.Drawing.Color.Empty
        Me.btnBot.BackcolorHovered = System.Drawing.Color.Empty
        Me.btnBot.BlackedOut = False
        Me.btnBot.BlackOutColor = System.Drawing.Color.Empty
        Me.btnBot.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnBot.CustomBackcolor = System.Drawing.Color.Transparent
        Me.btnBot.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnBot.IconAlignment = ValleMex.ccButton.genmButtonIconAlignment.Right
        Me.btnBot.IconKey = Nothing
        Me.btnBot.Location = New System.Drawing.Point(14, 3)
        Me.btnBot.MainImageList = Nothing
        Me.btnBot.Name = "btnBot"
        Me.btnBot.Padding = New System.Windows.Forms.Padding(10)
        Me.btnBot.RightIconKey = ""
        Me.btnBot.Size = New System.Drawing.Size(274, 30)
        Me.btnBot.TabIndex = 10
        Me.btnBot.Text = "Bot"
        Me.btnBot.TextAlignment = ValleMex.ccButton.genmButtonTextAlignment.Left
        Me.btnBot.UseAcceptButtonColors = False
        Me.btnBot.UseCustomBackColor = False
        '
        'pnlAdd
        '
        Me.pnlAdd.BackColor = System.Drawing.Color.Transparent
        Me.pnlAdd.Controls.Add(Me.btnSchedule)
        Me.pnlAdd.Controls.Add(Me.btnJob)
        Me.pnlAdd.Controls.Add(Me.btnBot)
        Me.pnlAdd.Location = New System.Drawing.Point(-15, 44)
        Me.pnlAdd.Name = "pnlAdd"
        Me.pnlAdd.Size = New System.Drawing.Size(301, 581)
        Me.pnlAdd.TabIndex = 17
        '
        'btnSchedule
        '
        Me.btnSchedule.BackcolorDown = System.Drawing.Color.Empty
        Me.btnSchedule.BackcolorHovered = System.Drawing.Color.Empty
        Me.btnSchedule.BlackedOut = False
        Me.btnSchedule.BlackOutColor = System.Drawing.Color.Empty
        Me.btnSchedule.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnSchedule.CustomBackcolor = System.Drawing.Color.Transparent
        Me.btnSchedule.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnSchedule.IconAlignment = ValleMex.ccButton.genmButtonIconAlignment.Right
        Me.btnSchedule.IconKey = Nothing
        Me.btnSchedule.Location = New System.Drawing.Point(18, 75)
        Me.btnSchedule.MainImageList = Nothing
        Me.btnSchedule.Name = "btnSchedule"
        Me.btnSchedule.Padding = New System.Windows.Forms.Padding(10)
        Me.btnSchedule.RightIconKey = ""
        Me.btnSchedule.Size = New System.Drawing.Size(269, 35)
        Me.btnSchedule.TabIndex = 19
        Me.btnSchedule.Text = "Schedule"
        Me.btnSchedule.TextAlignment = ValleMex.ccButton.genmButtonTextAlignment.Left
        Me.btnSchedule.UseAcceptButtonColors = False
        Me.btnSchedule.UseCustomBackColor = False
        '
        'btnJob
        '
        Me.btnJob.BackcolorDown = System.Drawing.Color.Empty
        Me.btnJob.BackcolorHovered = System.Drawing.Color.Empty
        Me.btnJob.BlackedOut = False
        Me.btnJob.BlackOutColor = System.Drawing.Color.Empty
        Me.btnJob.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnJob.CustomBackcolor = System.Drawing.Color.Transparent
        Me.btnJob.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnJob.IconAlignment = ValleMex.ccButton.genmButtonIconAlignment.Right
        Me.btnJob.IconKey = Nothing
        Me.btnJob.Location = New System.Drawing.Point(14, 39)
        Me.btnJob.MainImageList = Nothing
        Me.btnJob.Name = "btnJob"
        Me.btnJob.Padding = New System.Windows.Forms.Padding(10)
        Me.btnJob.RightIconKey = ""
        Me.btnJob.Size = New System.Drawing.Size(274, 30)
        Me.btnJob.TabIndex = 18
        Me.btnJob.Text = "Job"
        Me.btnJob.TextAlignment = ValleMex.ccButton.genmButtonTextAlignment.Left
        Me.btnJob.UseAcceptButtonColors = False
        Me.btnJob.UseCustomBackColor = False
        '
        'ucProjectBar_FTMgr
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ucVerticalScrollbar)
        Me.Controls.Add(Me.pnlAdd)
        Me.Name = "ucProjectBar_FTMgr"
        Me.Size = New System.Drawing.Size(328, 632)
        Me.pnlAdd.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ucVerticalScrollbar As ValleMex.ccScrollbar
    Friend WithEvents btnBot As ValleMex.ccButton
    Friend WithEvents pnlAdd As Panel
    Friend WithEvents btnJob As ValleMex.ccButton
    Friend WithEvents btnSchedule As ValleMex.ccButton
End Class
End Namespace
