' Declares the delegate signatures and a progress record used by the control, and handles events
' raised by its grid. The grid handlers cover delete, the cell info button and selection changes.
' Each handler follows the same error pattern: on failure it captures the error number and
' description, writes a red trace entry when diagnostics tracing is on, and always prints the
' error.
Imports FOXEnum
Imports DraroRa

Partial Public Class ucRunningView_FTMgr
    Inherits System.Windows.Forms.UserControl

#Region "Private Declarations"

    ''' <summary>
    ''' The sender is passed ByRef, so a handler can replace the caller's control reference.
    ''' </summary>
    Public Delegate Sub ButtonClickedClickEventHandler(ByRef objSender As ucRunningView_FTMgr, strButtonName As String, blnRight As Boolean)

    ''' <summary>
    ''' Keeps counts, estimate, bots and issues as display strings, next to the enum run state and
    ''' job type for one queue item.
    ''' </summary>
    Private Structure structQueueItemProgress
        Dim strProgress As String
        Dim strQueueItemID As String
        Dim strTotalRecords As String
        Dim strUnMarkedRecords As String
        Dim strMarkedRecords As String
        Dim strName As String
        Dim strEstimate As String
        Dim venmQueueItemRunState As genmMgrQueueItemRunState
        Dim venmQueueItemJobType As genmMgrJobType
        Dim strSourceIconKey As String
        Dim strBots As String
        Dim strIssues As String
    End Structure

    Public Delegate Sub ShowBotViewQueueItemEventHandler(intQueueItemID As Integer)

    ''' <summary>
    ''' Carries the mouse location and the current view with two flags, so whoever shows the menu
    ''' can pick its items.
    ''' </summary>
    Public Delegate Sub ShowContextMenuEventHandler(pntMouseLoc As Point, venmCurrentView As genmMgrView, blnTrigger As Boolean, blnSchedule As Boolean)

#End Region

#Region "Communicate via events with other tools"
    Private Sub ucGrid1_DeleteButtonClicked() Handles ucGrid1.DeleteClicked
        On Error GoTo ErrorHandler

        ' Deletion is left to DoCmd_DeleteSelectedQueueItem, which works from the grid's current
        ' selection.
        DoCmd_DeleteSelectedQueueItem()

        On Error Resume Next

        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        ' Resumes at the statement after the one that failed, which here reaches the Exit Sub path
        ' instead of running the handler body again.
        Resume Next
    End Sub

    Private Sub ucGrid1_InfoButtonClicked(objSender As Object, e As EventArgs, intRow As Integer, intCol As Integer) Handles ucGrid1.CellInfoButtonClicked
        Dim objQueueItem As CQueueItem = Nothing

        On Error GoTo ErrorHandler

        Dim intErrNumber As Integer
        Dim strErrDescription As String

        With ucGrid1
            ' The row tag holds the CQueueItem for that row, and it is passed on with the row
            ' index.
            objQueueItem = .GetRowTag(intRow)
            Me.HandleQueueItemStatusChange(objQueueItem, True, intRow)
        End With

        On Error Resume Next
        Exit Sub
ErrorHandler:
        intErrNumber = Err.Number
        strErrDescription = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next
    End Sub

    Private Sub ucGrid1_SelectionChanged() Handles ucGrid1.SelectionChanged
        On Error GoTo ErrorHandler

        ' If the first selected row cannot be read, or its tag is not a CQueueItem, the handler
        ' catches the error and the stored ID keeps its previous value.
        mintLastSelectedQueueItemID = CType(ucGrid1.GetRowTag(ucGrid1.SelectedRows(0)), CQueueItem).QueueItemID

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next
    End Sub

    Private Sub ucGrid1_SelectionChangedByDoubleClick(intRowNumber As Integer) Handles ucGrid1.SelectionChangedByDoubleClick
        On Error GoTo ErrorHandler

        Dim blnEnabled = Me.Enabled

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        ' This handler only prints the error and adds no trace entry.
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next
    End Sub


#End Region


End Class
