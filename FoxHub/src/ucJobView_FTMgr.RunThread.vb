Imports DraroRa
Imports FOXDiag.modDiag

Partial Public Class ucJobView_FTMgr

    ''' <summary>
    ''' The run thread: queues each job of mlstJobsToBeRun on the control's thread, in the order
    ''' DoCmd_RunJob gave them (also those added while it runs). A job whose project file is missing
    ''' (or does not open) is reported through InvalidJobProject instead. Ends with LoadingQueueItems(False).
    ''' </summary>
    Private Sub ThreadWorker_RunJobs()
        Dim objJob As CJob
        Try
            Do
                SyncLock mlstJobsToBeRun
                    If mlstJobsToBeRun.Count = 0 Then Exit Do
                    objJob = mlstJobsToBeRun(0)
                    mlstJobsToBeRun.RemoveAt(0)
                End SyncLock
                Dim objQueuedJob As CJob = objJob
                Me.Invoke(Sub()
                              ' Each run gets its own botflow, opened from the job's file as the scheduler and
                              ' the triggers do (a job read from FTManager.mdb has none, a dialog's is closed);
                              ' a data job's database is opened the same way when its engine is not open.
                              Dim objProject As New FOXProject.CProject With {.SessionSettings = mobjSession.SessionSettings}
                              If Not IO.File.Exists(objQueuedJob.FullProjectPath) OrElse Not objProject.OpenProject(objQueuedJob.FullProjectPath, False) Then
                                  RaiseEvent InvalidJobProject(objQueuedJob)
                              Else
                                  If objQueuedJob.JobType = FOXEnum.genmMgrJobType.Data AndAlso (objQueuedJob.DataEng Is Nothing OrElse Not objQueuedJob.DataEng.IsOpen) Then objQueuedJob.DataEng = GetDatabase(objQueuedJob.FullDatabasePath, objQueuedJob.SourceDatabaseType)
                                  AddQueueItem(objQueuedJob, objQueuedJob.DataEng, objProject)
                              End If
                              If mlstQueueItemsLoading IsNot Nothing Then mlstQueueItemsLoading.Remove(objQueuedJob.JobName)
                          End Sub)
            Loop
            Me.Invoke(Sub() RaiseEvent LoadingQueueItems(False))
        Catch ex As Exception
            MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, ex.Message)
        End Try
    End Sub

End Class
