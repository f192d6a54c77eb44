Imports FOXDiag.modDiag
Imports DraroRa

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucJobView_FTMgr
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(disposing As Boolean)
        On Error GoTo Error_Handler

        If mobjBrush IsNot Nothing Then
            mobjBrush.Dispose()
            mobjBrush = Nothing
        End If

        mrectAddButtonHotspot = Nothing

        mobjMainImageList = Nothing
        mobjTheme = Nothing
        mobjSession = Nothing
        mobjMgrConfig = Nothing
        mobjBots = Nothing
        mobjQueueItems = Nothing

        If mlstbuttonHotSpots IsNot Nothing Then
            mlstbuttonHotSpots.Clear()
            mlstbuttonHotSpots = Nothing
        End If

        If mdicButtonNames IsNot Nothing Then
            mdicButtonNames.Clear()
            mdicButtonNames = Nothing
        End If

        If mobjStringFormat_HeaderText IsNot Nothing Then
            mobjStringFormat_HeaderText.Dispose()
            mobjStringFormat_HeaderText = Nothing
        End If

        If mobjRunJobThread IsNot Nothing Then
            mobjRunJobThread.Abort()

            mobjRunJobThread = Nothing
        End If
        If mlstJobsToBeRun IsNot Nothing Then
            If mlstJobsToBeRun.Count > 0 Then
                Dim objJob As CJob
                For Each objJob In mlstJobsToBeRun
                    objJob.Dispose()
                    objJob = Nothing
                Next
            End If

            mlstJobsToBeRun.Clear()
            mlstJobsToBeRun = Nothing
        End If

        mlstQueueItemsLoading = Nothing

        Me.mobjDiag = Nothing

        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If

        MyBase.Dispose(disposing)

        On Error Resume Next
        Exit Sub
Error_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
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
        Me.ucGrid1.HeaderHeight = 29
        Me.ucGrid1.HorizontalLargeChange = 100
        Me.ucGrid1.IsComboboxGrid = False
        Me.ucGrid1.LanguageEngine = Nothing
        Me.ucGrid1.Location = New System.Drawing.Point(10, 16)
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
        Me.ucGrid1.Size = New System.Drawing.Size(128, 133)
        Me.ucGrid1.SortedColumnIndex = 0
        Me.ucGrid1.SortOrder = FOXEnum.genmSortOrder.Ascending
        Me.ucGrid1.TabIndex = 0
        Me.ucGrid1.Theme = Nothing
        Me.ucGrid1.VerticalLargeChange = 100
        Me.ucGrid1.VerticalScrollbarOrientation = ValleMex.ccScrollbar.menmScrollbarMode.Left
        '
        'ucJobView_FTMgr
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ucGrid1)
        Me.Name = "ucJobView_FTMgr"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ucGrid1 As ValleMex.ucGrid
End Class
