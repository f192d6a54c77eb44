<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDiag_Details_FTMgr
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        On Error GoTo [Catch]

        Me.mobjTheme = Nothing
        Me.mobjMainImageList = Nothing

        Me.mobjSession = Nothing

        If mobjScreenInfo IsNot Nothing Then
            mobjScreenInfo.Dispose()
            mobjScreenInfo = Nothing
        End If

        Me.mobjDiag = Nothing

        If disposing AndAlso Me.components IsNot Nothing Then
            Me.components.Dispose()
        End If

        MyBase.Dispose(disposing)
GoTo Continue_
[Catch]:
        Dim intERRNum As Integer = Err.Number
        Dim strERRDesc As String = Err.Description

        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intERRNum, strERRDesc, 0, 1, -1)
            End If
        End If

        FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intERRNum, strERRDesc)
        Resume Next
Continue_:
        On Error Resume Next
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.grdMain = New ValleMex.ucGrid()
        Me.tbrMain = New ValleMex.ccToolbar()
        Me.SuspendLayout()
        '
        'grdMain
        '
        Me.grdMain.ActiveRow = 0
        Me.grdMain.AllowNaturalSort = False
        Me.grdMain.BackColor = System.Drawing.Color.LightGray
        Me.grdMain.BlackedOut = False
        Me.grdMain.BorderThickness = 1
        Me.grdMain.CheckboxesDefaultToFalse = False
        Me.grdMain.ColumnCount = 0
        Me.grdMain.FontFamily = "Segoe UI"
        Me.grdMain.FontSize = 9
        Me.grdMain.FontStyle = System.Drawing.FontStyle.Regular
        Me.grdMain.FontVerticalOffset = 0
        Me.grdMain.HeaderHeight = 29
        Me.grdMain.IsComboboxGrid = False
        Me.grdMain.Location = New System.Drawing.Point(15, 58)
        Me.grdMain.MainImageList = Nothing
        Me.grdMain.MaxNoteLines = 3
        Me.grdMain.MultiSelect = False
        Me.grdMain.Name = "grdMain"
        Me.grdMain.NoRowsToDisplayText = "No items."
        Me.grdMain.Redraw = True
        Me.grdMain.RowCount = 0
        Me.grdMain.RowPadding = 8
        Me.grdMain.ShowCheckboxes = False
        Me.grdMain.ShowGridlines = True
        Me.grdMain.ShowHeaders = True
        Me.grdMain.ShowNotes = False
        Me.grdMain.Size = New System.Drawing.Size(576, 311)
        Me.grdMain.SortOrder = FOXEnum.genmSortOrder.TopToBottom
        Me.grdMain.TabIndex = 0
        Me.grdMain.Theme = Nothing
        Me.grdMain.VerticalScrollbarOrientation = ValleMex.ccScrollbar.menmScrollbarMode.Auto_2
        '
        'tbrMain
        '
        Me.tbrMain.BackcolorExpanded = System.Drawing.Color.White
        Me.tbrMain.BackcolorHovered = System.Drawing.Color.DarkBlue
        Me.tbrMain.BlackedOut = False
        Me.tbrMain.BlackOutColor = System.Drawing.Color.FromArgb(CType(CType(200, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.tbrMain.ColorStyle = ValleMex.ccToolbar.genmToolbarColorStyle.LightBackground_1
        Me.tbrMain.ControlCore = Nothing
        Me.tbrMain.ForecolorExpanded = System.Drawing.Color.Black
        Me.tbrMain.ForecolorHovered = System.Drawing.Color.White
        Me.tbrMain.LabelDimmedForecolor = System.Drawing.Color.Gray
        Me.tbrMain.LabelForecolor = System.Drawing.Color.Gray
        Me.tbrMain.LineColor = System.Drawing.Color.Gray
        Me.tbrMain.Location = New System.Drawing.Point(20, 10)
        Me.tbrMain.MenuBackcolor = System.Drawing.Color.Gray
        Me.tbrMain.MenuBackcolorHovered = System.Drawing.Color.Blue
        Me.tbrMain.MenuForecolor = System.Drawing.Color.Black
        Me.tbrMain.MenuForecolorHovered = System.Drawing.Color.Black
        Me.tbrMain.MenuLineColor = System.Drawing.Color.Black
        Me.tbrMain.Name = "tbrMain"
        Me.tbrMain.Redraw = True
        Me.tbrMain.Size = New System.Drawing.Size(570, 33)
        Me.tbrMain.TabIndex = 1
        Me.tbrMain.Text = "CcToolbar1"
        '
        'frmDiag_Details_FTMgr
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(596, 393)
        Me.Controls.Add(Me.tbrMain)
        Me.Controls.Add(Me.grdMain)
        Me.Name = "frmDiag_Details_FTMgr"
        Me.Text = "frmDiag_Details_FTMgr"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents grdMain As ValleMex.ucGrid
    Friend WithEvents tbrMain As ValleMex.ccToolbar
End Class
