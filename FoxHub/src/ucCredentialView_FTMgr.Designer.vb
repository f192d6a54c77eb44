Imports System.Reflection
Imports FOXDiag

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucCredentialView_FTMgr
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        On Error GoTo ErrorHandler

        If mobjBrush IsNot Nothing Then
            mobjBrush.Dispose()
            mobjBrush = Nothing
        End If

        mrectAddButtonHotspot = Nothing

        mobjMainImageList = Nothing

        mobjTheme = Nothing

        mobjSession = Nothing

        If mlstbuttonHotSpots IsNot Nothing Then
            mlstbuttonHotSpots.Clear()
            mlstbuttonHotSpots = Nothing
        End If

        If mobjStringFormat_HeaderText IsNot Nothing Then
            mobjStringFormat_HeaderText.Dispose()
            mobjStringFormat_HeaderText = Nothing
        End If

        mobjDiag = Nothing

        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
        GoTo Cleanup
ErrorHandler:
        Dim lintERR_NUMBER As Integer = Err.Number
        Dim lstrERR_DESCRIPTION As String = Err.Description
        MyPrintErr(MethodBase.GetCurrentMethod(), lintERR_NUMBER, lstrERR_DESCRIPTION)
        Resume Next
Cleanup:
        On Error Resume Next
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ucGrid1 = New ValleMex.ucGrid()
        Me.SuspendLayout()
        '
        'ucGrid1
        '
        Me.ucGrid1.ActiveRow = 0
        Me.ucGrid1.AllowNaturalSort = False
        Me.ucGrid1.BackColor = System.Drawing.Color.LightGray
        Me.ucGrid1.BlackedOut = False
        Me.ucGrid1.BorderThickness = 1
        Me.ucGrid1.CheckboxesDefaultToFalse = False
        Me.ucGrid1.ColumnCount = 0
        Me.ucGrid1.FontFamily = "Segoe UI"
        Me.ucGrid1.FontSize = 9
        Me.ucGrid1.FontStyle = System.Drawing.FontStyle.Regular
        Me.ucGrid1.FontVerticalOffset = 0
        Me.ucGrid1.GridMode = ValleMex.ucGrid.menmGridMode.gridmDataGrid
        Me.ucGrid1.HeaderHeight = 29
        Me.ucGrid1.HorizontalLargeChange = 100
        Me.ucGrid1.IsComboboxGrid = False
        Me.ucGrid1.LanguageEngine = Nothing
        Me.ucGrid1.Location = New System.Drawing.Point(9, 40)
        Me.ucGrid1.MainImageList = Nothing
        Me.ucGrid1.MaxNoteLines = 3
        Me.ucGrid1.MultiSelect = False
        Me.ucGrid1.Name = "ucGrid1"
        Me.ucGrid1.NoRowsToDisplayText = "No items."
        Me.ucGrid1.Redraw = True
        Me.ucGrid1.RowCount = 0
        Me.ucGrid1.RowPadding = 8
        Me.ucGrid1.ShowCheckboxes = False
        Me.ucGrid1.ShowGridlines = True
        Me.ucGrid1.ShowHeaders = True
        Me.ucGrid1.ShowNotes = False
        Me.ucGrid1.Size = New System.Drawing.Size(131, 94)
        Me.ucGrid1.SortedColumnIndex = 0
        Me.ucGrid1.SortOrder = FOXEnum.genmSortOrder.AscendingOrder
        Me.ucGrid1.TabIndex = 0
        Me.ucGrid1.Theme = Nothing
        Me.ucGrid1.VerticalLargeChange = 100
        Me.ucGrid1.VerticalScrollbarOrientation = ValleMex.ccScrollbar.menmScrollbarMode.gripper
        '
        'ucCredentialView_FTMgr
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Controls.Add(Me.ucGrid1)
        Me.Name = "ucCredentialView_FTMgr"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ucGrid1 As ValleMex.ucGrid
End Class
