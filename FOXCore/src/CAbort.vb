Imports FOXEnum

''' <summary>
''' Whether the running project has been told to stop, and why. The run loop reads IsAborted and
''' AbortCondition; ResetAbort clears them before the next run.
''' </summary>
Public Class CAbort
    Private mblnIsAborted As Boolean
    Private menmAbortCondition As genmAbortCondition
    Private mblnShowMessage As Boolean

    Public ReadOnly Property IsAborted As Boolean
        Get
            Return mblnIsAborted
        End Get
    End Property

    Public Property AbortCondition As genmAbortCondition
        Get
            Return menmAbortCondition
        End Get
        Set(ByVal value As genmAbortCondition)
            menmAbortCondition = value
        End Set
    End Property

    ''' <summary>
    ''' Asks the run to stop for venmCondition; blnShowMessage tells the run to say why.
    ''' </summary>
    Public Sub AbortScript(ByVal venmCondition As genmAbortCondition, Optional ByVal blnShowMessage As Boolean = True)
        menmAbortCondition = venmCondition
        mblnShowMessage = blnShowMessage
        mblnIsAborted = True
    End Sub

    ''' <summary>
    ''' Clears the stop request (blnClearCondition also forgets its reason).
    ''' </summary>
    Public Sub ResetAbort(Optional ByVal blnClearCondition As Boolean = True, Optional ByVal blnShowMessage As Boolean = False)
        mblnIsAborted = False
        mblnShowMessage = blnShowMessage
        If blnClearCondition Then menmAbortCondition = genmAbortCondition.Success
    End Sub
End Class
