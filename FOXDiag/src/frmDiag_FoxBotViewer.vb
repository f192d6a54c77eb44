Namespace Global.FOXControls

    ''' <summary>
    ''' FoxHub's live view of the queue items its session holds: one row each with the ID, nickname,
    ''' job type and run state. The session, service client and data engine sit above this part, so
    ''' they are held as Object and read through late binding.
    ''' </summary>
    Public Class frmDiag_FoxBotViewer : Inherits Form

        ''' <summary>
        ''' The session is read by late binding. It must expose QueueItems with a Values collection
        ''' whose items carry QueueItemID, Nickname, JobType and QueueItemRunState.
        ''' </summary>
        Private mobjSession As Object
        Private mobjServiceClient As Object
        Private mobjDataEngine As Object
        ''' <summary>
        ''' This is optional. When it is Nothing, an error is only printed through MyPrintErr and
        ''' nothing is added to the trace.
        ''' </summary>
        Private mobjDiag As FOXDiag.CDiag
        Private mlvwProjects As New ListView

        ''' <summary>
        ''' The columns are added in the same order as the row array built in
        ''' PopulateGridWithRunningProjects, and each row value lands in the column at its position.
        ''' </summary>
        Public Sub New(ByVal objSession As Object, ByVal objServiceClient As Object)
            MyBase.New()
            mobjSession = objSession
            mobjServiceClient = objServiceClient
            Me.Text = "Diagnostics - Running Projects"
            Me.Size = New Size(700, 400)
            With mlvwProjects
                .Dock = DockStyle.Fill
                .View = View.Details
                .FullRowSelect = True
                .Columns.Add("Queue Item ID", 100)
                .Columns.Add("Nickname", 240)
                .Columns.Add("Job Type", 140)
                .Columns.Add("Run State", 180)
            End With
            Me.Controls.Add(mlvwProjects)
        End Sub

        ''' <summary>
        ''' The data engine is stored and returned but is not read anywhere in this form.
        ''' </summary>
        Public Property DataEngine As Object
            Get
                Return mobjDataEngine
            End Get
            Set(ByVal value As Object)
                mobjDataEngine = value
            End Set
        End Property

        Public Property Diag As FOXDiag.CDiag
            Get
                Return mobjDiag
            End Get
            Set(ByVal value As FOXDiag.CDiag)
                mobjDiag = value
            End Set
        End Property

        ''' <summary>
        ''' Each call clears and rebuilds every row from the session's current queue items.
        ''' </summary>
        Public Sub PopulateGridWithRunningProjects()

            ' The handler ends in Resume Next, so a failing statement is reported and execution
            ' carries on after it. If one queue item's row cannot be built, that item gets no row
            ' and the loop goes on to the next.
            On Error GoTo ErrorHandler

            mlvwProjects.BeginUpdate()
            mlvwProjects.Items.Clear()
            ' AndAlso short-circuits, so QueueItems is never read on a Nothing session.
            If mobjSession IsNot Nothing AndAlso mobjSession.QueueItems IsNot Nothing Then
                For Each objQueueItem As Object In mobjSession.QueueItems.Values
                    mlvwProjects.Items.Add(New ListViewItem(New String() {CStr(objQueueItem.QueueItemID), CStr(objQueueItem.Nickname), objQueueItem.JobType.ToString, objQueueItem.QueueItemRunState.ToString}))
                Next
            End If
            mlvwProjects.EndUpdate()
            Exit Sub

ErrorHandler:
            ' Err is copied into locals first, so both the trace entry and the printed line report
            ' the same number and text.
            Dim intErrNum As Integer = Err.Number
            Dim strErrDesc As String = Err.Description
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
            FOXDiag.modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
            Resume Next

        End Sub

    End Class

End Namespace
