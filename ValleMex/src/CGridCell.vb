''' <summary>
''' One cell of a ucGrid: its text, icons, progress bar or status button.
''' </summary>
Public Class CGridCell
    ''' <summary>
    ''' Members take consecutive values from None = 0 upward (Ok = 1, Complete = 2 and so on), so
    ''' inserting a member shifts every value after it.
    ''' </summary>
    Public Enum menmInfoButtonType
        None = 0
        Ok
        Complete
        infoButtonType_Completed
        [Error]
        ErrorInfo
        infoButtonType_Error
        Cancel
        Stopping
        infoButtonType_Stop
        infoButtonType_Interrupted
        Pause
        infoButtonType_Pause
        genmInfoButtonTypePaused
        genmInfoButtonTypePausing
        genmInfoButtonTypeQueued
        genmInfoButtonTypeUndoing
        RUN_START
        RUN_WAIT
        infoButtonType_Run
        HistoryPlay
    End Enum

    Public Property Text As String = String.Empty
    Public Property MainIconKey As String = String.Empty
    ''' <summary>
    ''' Defaults to None, so a new cell starts with no status button type.
    ''' </summary>
    Public Property InfoButtonType As menmInfoButtonType = menmInfoButtonType.None
    Public Property HasProgressBar As Boolean
    Public Property ProgressValue As Integer
    Public Property ProgressColorMode As ccProgressBar.genmColorMode
    ''' <summary>
    ''' Created with each cell; AddIcon appends in call order and keeps duplicates.
    ''' </summary>
    Public ReadOnly Property Icons As New List(Of String)

    Public Sub AddIcon(strIconKey As String)
        Icons.Add(strIconKey)
    End Sub
End Class
