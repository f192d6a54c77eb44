<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucScheduleView_FTMgr
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to release our resources and clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        On Error GoTo Err_Handler
        'Dispose of my brush
        If Not mobjBrush Is Nothing Then mobjBrush.Dispose()
        mobjBrush = Nothing

        'Destroy References
        mobjServiceClient = Nothing
        mobjSession = Nothing
        mobjMgrConfig = Nothing
        mrectAddButtonHotspot = Nothing

        mobjMainImageList = Nothing
        mobjTheme = Nothing
        mobjBots = Nothing
        mobjQueueItems = Nothing

        If Not mobjStringFormat_HeaderText Is Nothing Then mobjStringFormat_HeaderText.Dispose()
        mobjStringFormat_HeaderText = Nothing

        mobjDiag = Nothing

        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)

        On Error Resume Next
        Exit Sub

Err_Handler:
        Dim intErr As Integer = Err.Number
        Dim strDescription As String = Err.Description
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strDescription)
        Resume Next
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlScheduleDivider = New System.Windows.Forms.Panel()
        Me.pnlCalendar = New System.Windows.Forms.Panel()
        Me.ccCalendar1 = New ValleMex.ccCalendar()
        Me.grdScheduledItems = New ValleMex.ucGrid()
        Me.pnlCalendar.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlScheduleDivider
        '
        Me.pnlScheduleDivider.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.pnlScheduleDivider.Location = New System.Drawing.Point(93, 10)
        Me.pnlScheduleDivider.Name = "pnlScheduleDivider"
        Me.pnlScheduleDivider.Size = New System.Drawing.Size(9, 215)
        Me.pnlScheduleDivider.TabIndex = 0
        '
        'pnlCalendar
        '
        Me.pnlCalendar.BackColor = System.Drawing.SystemColors.ControlDark
        Me.pnlCalendar.Controls.Add(Me.ccCalendar1)
        Me.pnlCalendar.Location = New System.Drawing.Point(13, 15)
        Me.pnlCalendar.Name = "pnlCalendar"
        Me.pnlCalendar.Size = New System.Drawing.Size(61, 209)
        Me.pnlCalendar.TabIndex = 1
        '
        'ccCalendar1
        '
        Me.ccCalendar1.Location = New System.Drawing.Point(mintHEADERICONLEFT, mintHEADER_HEIGHT)
        Me.ccCalendar1.MainImageList = Nothing
        Me.ccCalendar1.Name = "ccCalendar1"
        Me.ccCalendar1.Redraw = True
        Me.ccCalendar1.Size = New System.Drawing.Size(38, 66)
        Me.ccCalendar1.TabIndex = 0
        Me.ccCalendar1.Text = "CcCalendar1"
        '
        'grdScheduledItems
        '
        Me.grdScheduledItems.ActiveRow = 0
        Me.grdScheduledItems.AllowNaturalSort = False
        Me.grdScheduledItems.BackColor = System.Drawing.Color.LightGray
        Me.grdScheduledItems.BlackedOut = False
        Me.grdScheduledItems.BorderThickness = 1
        Me.grdScheduledItems.CheckboxesDefaultToFalse = False
        Me.grdScheduledItems.ColumnCount = 0
        Me.grdScheduledItems.FontFamily = "Segoe UI"
        Me.grdScheduledItems.FontSize = 9
        Me.grdScheduledItems.FontStyle = System.Drawing.FontStyle.Regular
        Me.grdScheduledItems.FontVerticalOffset = 0
        Me.grdScheduledItems.GridMode = ValleMex.ucGrid.menmGridMode.Standard
        Me.grdScheduledItems.HeaderHeight = 29
        Me.grdScheduledItems.HorizontalLargeChange = 100
        Me.grdScheduledItems.IsComboboxGrid = False
        Me.grdScheduledItems.LanguageEngine = Nothing
        Me.grdScheduledItems.Location = New System.Drawing.Point(119, 14)
        Me.grdScheduledItems.MainImageList = Nothing
        Me.grdScheduledItems.MaxNoteLines = 3
        Me.grdScheduledItems.MultiSelect = False
        Me.grdScheduledItems.Name = "grdScheduledItems"
        Me.grdScheduledItems.NoRowsToDisplayText = "No items."
        Me.grdScheduledItems.Redraw = True
        Me.grdScheduledItems.RowCount = 0
        Me.grdScheduledItems.RowPadding = 8
        Me.grdScheduledItems.ShowCheckboxes = False
        Me.grdScheduledItems.ShowGridlines = True
        Me.grdScheduledItems.ShowHeaders = True
        Me.grdScheduledItems.ShowNotes = False
        Me.grdScheduledItems.Size = New System.Drawing.Size(121, 210)
        Me.grdScheduledItems.SortedColumnIndex = 0
        Me.grdScheduledItems.SortOrder = FOXEnum.genmSortOrder.Ascending
        Me.grdScheduledItems.TabIndex = 2
        Me.grdScheduledItems.Theme = Nothing
        Me.grdScheduledItems.VerticalLargeChange = 100
        Me.grdScheduledItems.VerticalScrollbarOrientation = ValleMex.ccScrollbar.menmScrollbarMode.Float
        '
        'ucScheduleView_FTMgr
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grdScheduledItems)
        Me.Controls.Add(Me.pnlCalendar)
        Me.Controls.Add(Me.pnlScheduleDivider)
        Me.Name = "ucScheduleView_FTMgr"
        Me.Size = New System.Drawing.Size(261, 237)
        Me.pnlCalendar.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlScheduleDivider As Panel
    Friend WithEvents pnlCalendar As Panel
    Friend WithEvents ccCalendar1 As ValleMex.ccCalendar
    Friend WithEvents grdScheduledItems As ValleMex.ucGrid
End Class
