<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmScan
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(disposing As Boolean)

        On Error GoTo ErrorHandler


        'Dispose the local object variables
        mobjTheme = Nothing
        mobjMainImageList = Nothing
        mobjSession = Nothing
        mobjServiceClient = Nothing

        If mobjScanThread IsNot Nothing Then
            mobjScanThread.Abort()
            mobjScanThread = Nothing
        End If

        If mobjScanBotsThread IsNot Nothing Then
            mobjScanBotsThread.Dispose()
            mobjScanBotsThread = Nothing
        End If

        mobjDiag = Nothing
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)

CleanExit:
        On Error Resume Next


        Exit Sub
ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.grdBots = New ValleMex.ucGrid()
        Me.bbrStopOKCancel = New ValleMex.ccButtonBar()
        Me.btnStop = New ValleMex.ccButton()
        Me.SuspendLayout()
        '
        'grdBots
        '
        Me.grdBots.ActiveRow = 0
        Me.grdBots.AllowNaturalSort = False
        Me.grdBots.BackColor = System.Drawing.Color.LightGray
        Me.grdBots.BlackedOut = False
        Me.grdBots.BorderThickness = 1
        Me.grdBots.CheckboxesDefaultToFalse = False
        Me.grdBots.ColumnCount = 0
        Me.grdBots.FontFamily = "Segoe UI"
        Me.grdBots.FontSize = 9
        Me.grdBots.FontStyle = System.Drawing.FontStyle.Regular
        Me.grdBots.FontVerticalOffset = 0
        Me.grdBots.GridMode = ValleMex.ucGrid.menmGridMode.Browse
        Me.grdBots.HeaderHeight = 29
        Me.grdBots.HorizontalLargeChange = 100
        Me.grdBots.IsComboboxGrid = False
        Me.grdBots.LanguageEngine = Nothing
        Me.grdBots.Location = New System.Drawing.Point(3, 0)
        Me.grdBots.MainImageList = Nothing
        Me.grdBots.MaxNoteLines = 3
        Me.grdBots.MultiSelect = False
        Me.grdBots.Name = "grdBots"
        Me.grdBots.NoRowsToDisplayText = "Scannig..."
        Me.grdBots.Redraw = True
        Me.grdBots.RowCount = 0
        Me.grdBots.RowPadding = 8
        Me.grdBots.ShowCheckboxes = False
        Me.grdBots.ShowGridlines = True
        Me.grdBots.ShowHeaders = True
        Me.grdBots.ShowNotes = False
        Me.grdBots.Size = New System.Drawing.Size(281, 183)
        Me.grdBots.SortedColumnIndex = 0
        Me.grdBots.SortOrder = FOXEnum.genmSortOrder.Ascending
        Me.grdBots.TabIndex = 1
        Me.grdBots.Theme = Nothing
        Me.grdBots.VerticalLargeChange = 100
        Me.grdBots.VerticalScrollbarOrientation = ValleMex.ccScrollbar.menmScrollbarMode.SliderLowerRightRoundedRect
        '
        'bbrStopOKCancel
        '
        Me.bbrStopOKCancel.BackcolorExpanded = System.Drawing.Color.White
        Me.bbrStopOKCancel.BackcolorHovered = System.Drawing.Color.DarkBlue
        Me.bbrStopOKCancel.ForecolorExpanded = System.Drawing.Color.Black
        Me.bbrStopOKCancel.ForecolorHovered = System.Drawing.Color.White
        Me.bbrStopOKCancel.LabelForecolor = System.Drawing.Color.Gray
        Me.bbrStopOKCancel.LineColor = System.Drawing.Color.Gray
        Me.bbrStopOKCancel.Location = New System.Drawing.Point(1, 207)
        Me.bbrStopOKCancel.MenuBackcolor = System.Drawing.Color.Gray
        Me.bbrStopOKCancel.MenuBackcolorHovered = System.Drawing.Color.Blue
        Me.bbrStopOKCancel.MenuForecolor = System.Drawing.Color.Black
        Me.bbrStopOKCancel.MenuForecolorHovered = System.Drawing.Color.Black
        Me.bbrStopOKCancel.MenuLineColor = System.Drawing.Color.Black
        Me.bbrStopOKCancel.Name = "bbrStopOKCancel"
        Me.bbrStopOKCancel.Redraw = True
        Me.bbrStopOKCancel.Size = New System.Drawing.Size(282, 53)
        Me.bbrStopOKCancel.TabIndex = 2
        Me.bbrStopOKCancel.Text = "CcButtonBar1"
        '
        'btnStop
        '
        Me.btnStop.BackcolorDown = System.Drawing.Color.Empty
        Me.btnStop.BackcolorHovered = System.Drawing.Color.Empty
        Me.btnStop.BlackedOut = False
        Me.btnStop.BlackOutColor = System.Drawing.Color.Empty
        Me.btnStop.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnStop.CustomBackcolor = System.Drawing.Color.Transparent
        Me.btnStop.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnStop.IconAlignment = ValleMex.ccButton.genmButtonIconAlignment.LeftIcon
        Me.btnStop.IconKey = Nothing
        Me.btnStop.Location = New System.Drawing.Point(1, 224)
        Me.btnStop.MainImageList = Nothing
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Padding = New System.Windows.Forms.Padding(10)
        Me.btnStop.RightIconKey = ""
        Me.btnStop.Size = New System.Drawing.Size(82, 36)
        Me.btnStop.TabIndex = 5
        Me.btnStop.Text = "btnStop"
        Me.btnStop.TextAlignment = ValleMex.ccButton.genmButtonTextAlignment.Middle
        Me.btnStop.UseAcceptButtonColors = False
        Me.btnStop.UseCustomBackColor = False
        '
        'frmScan
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(502, 386)
        Me.Controls.Add(Me.btnStop)
        Me.Controls.Add(Me.bbrStopOKCancel)
        Me.Controls.Add(Me.grdBots)
        Me.Name = "frmScan"
        Me.Text = "frmScan"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents grdBots As ValleMex.ucGrid
    Friend WithEvents bbrStopOKCancel As ValleMex.ccButtonBar
    Friend WithEvents btnStop As ValleMex.ccButton
End Class
