<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBotflows
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        On Error GoTo ErrorHandler

        mobjTheme = Nothing
        mobjMainImageList = Nothing
        mobjBrush = Nothing
        mobjFont = Nothing
        mobjStringFormat_HeaderText = Nothing
        mrectAddButtonHotspot = Nothing
        mobjDiag = Nothing

        ' Clean up any components being used.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)

        On Error GoTo 0
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.grdBotflows = New ValleMex.ucGrid()
        Me.SuspendLayout()
        '
        'grdBotflows
        '
        Me.grdBotflows.ActiveRow = 0
        Me.grdBotflows.AllowNaturalSort = False
        Me.grdBotflows.BackColor = System.Drawing.Color.LightGray
        Me.grdBotflows.BlackedOut = False
        Me.grdBotflows.BorderThickness = 1
        Me.grdBotflows.CheckboxesDefaultToFalse = False
        Me.grdBotflows.ColumnCount = 0
        Me.grdBotflows.FontFamily = "Segoe UI"
        Me.grdBotflows.FontSize = 9
        Me.grdBotflows.FontStyle = System.Drawing.FontStyle.Regular
        Me.grdBotflows.FontVerticalOffset = 0
        Me.grdBotflows.GridMode = ValleMex.ucGrid.menmGridMode.Blue_Mode_Mini
        Me.grdBotflows.HeaderHeight = 29
        Me.grdBotflows.HorizontalLargeChange = 100
        Me.grdBotflows.IsComboboxGrid = False
        Me.grdBotflows.LanguageEngine = Nothing
        Me.grdBotflows.Location = New System.Drawing.Point(40, 39)
        Me.grdBotflows.MainImageList = Nothing
        Me.grdBotflows.MaxNoteLines = 3
        Me.grdBotflows.MultiSelect = False
        Me.grdBotflows.Name = "grdBotflows"
        Me.grdBotflows.NoRowsToDisplayText = "No items."
        Me.grdBotflows.Redraw = True
        Me.grdBotflows.RowCount = 0
        Me.grdBotflows.RowPadding = 8
        Me.grdBotflows.ShowCheckAllCheckboxes = False
        Me.grdBotflows.ShowCheckboxes = False
        Me.grdBotflows.ShowGridlines = True
        Me.grdBotflows.ShowHeaders = True
        Me.grdBotflows.ShowNotes = False
        Me.grdBotflows.Size = New System.Drawing.Size(739, 375)
        Me.grdBotflows.SortedColumnIndex = 0
        Me.grdBotflows.SortOrder = FOXEnum.genmSortOrder.Sort_Ascending
        Me.grdBotflows.TabIndex = 0
        Me.grdBotflows.Theme = Nothing
        Me.grdBotflows.VerticalLargeChange = 100
        Me.grdBotflows.VerticalScrollbarOrientation = ValleMex.ccScrollbar.menmScrollbarMode.Auto_Collapse_Mode
        '
        'frmBotflows
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.grdBotflows)
        Me.Name = "frmBotflows"
        Me.Text = "frmBotflows"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grdBotflows As ValleMex.ucGrid
End Class
