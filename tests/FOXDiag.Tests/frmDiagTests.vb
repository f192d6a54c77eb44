Imports System.Reflection
Imports FOXDiag

Public Class frmDiagTests

    ' What FoxHub hands the windows: its session (with Diag and QueueItems) and queue items.
    Public Class CSessionData
        Public Property Diag As CDiag
        Public Property QueueItems As New Dictionary(Of Integer, CQueueItemData)
    End Class

    Public Class CQueueItemData
        Public Property QueueItemID As Integer
        Public Property Nickname As String
        Public Property JobType As String
        Public Property QueueItemRunState As String
    End Class

    <Fact>
    Public Sub TheLogViewerShowsTheSessionsTraceLines()
        Dim objDiag As New CDiag()
        objDiag.StartTrace(True)
        objDiag.AddTraceErr(MethodBase.GetCurrentMethod, 5, "bad value")

        Using frmViewer As New frmDiag_LogViewer
            frmViewer.ControlCore = New CSessionData With {.Diag = objDiag}
            frmViewer.Show()
            Dim lvwTrace As ListView = frmViewer.Controls.OfType(Of ListView).Single
            Assert.Equal(1, lvwTrace.Items.Count)
            Assert.Equal("ERROR 5: bad value", lvwTrace.Items(0).SubItems(5).Text)
            Assert.Equal(Color.Red, lvwTrace.Items(0).ForeColor)
        End Using
    End Sub

    <Fact>
    Public Sub TheFoxBotViewerListsTheSessionsQueueItems()
        Dim objSession As New CSessionData
        objSession.QueueItems.Add(7, New CQueueItemData With {.QueueItemID = 7, .Nickname = "Nightly", .JobType = "Scheduled", .QueueItemRunState = "Running"})

        Using frmViewer As New FOXControls.frmDiag_FoxBotViewer(objSession, Nothing)
            frmViewer.Show()
            frmViewer.PopulateGridWithRunningProjects()
            Dim lvwProjects As ListView = frmViewer.Controls.OfType(Of ListView).Single
            Assert.Equal({"7", "Nightly", "Scheduled", "Running"}, lvwProjects.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(o) o.Text))
        End Using
    End Sub

    <Fact>
    Public Sub FoxtrotsDiagnosticsWindowsOpen()
        For Each frmWindow As Form In New Form() {New frmDiag_View, New frmDiag_EmulatorDictionary, New frmDiag_Stack, New frmDiag_LoopTrackers, New frmDiag_History, New frmDiag_UnlockerStatus}
            frmWindow.Show()
            Assert.True(frmWindow.Visible)
            Assert.StartsWith("Diagnostics - ", frmWindow.Text)
            frmWindow.Close()
        Next
    End Sub

End Class
