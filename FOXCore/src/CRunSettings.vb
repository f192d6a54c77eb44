Imports FOXEnum

''' <summary>
''' The state of the current run: mode, run state, repeat and break flags, and the action error
''' (Error_Action) that the targets set and the run loop reads.
''' </summary>
Public Class CRunSettings
    ''' <summary>
    ''' One object serves the whole run. ClearError resets it rather than replacing it, so anyone
    ''' holding the reference sees each new error.
    ''' </summary>
    Private mobjError_Action As New CError_Action
    Private mobjCore As CCore
    Private menmRunState As genmRunState
    Private menmMode As genmMode
    Private menmRepeatOption As genmRunRepeatOpt
    Private menmAbortCondition As genmAbortCondition
    Private mblnBreakButtonClicked As Boolean
    Private mblnIsRunningSoloJob As Boolean
    Private mblnPausedByMgr As Boolean
    Private mblnRepeat As Boolean
    Private mblnIgnoreBreakpoints As Boolean
    Private mstrExecutionStatus As String = ""

    Public ReadOnly Property Error_Action As CError_Action
        Get
            Return mobjError_Action
        End Get
    End Property

    Public Property Core As CCore
        Get
            Return mobjCore
        End Get
        Set(ByVal value As CCore)
            mobjCore = value
        End Set
    End Property

    Public Property RunState As genmRunState
        Get
            Return menmRunState
        End Get
        Set(ByVal value As genmRunState)
            ' Set directly by callers, and also set to aborting by AbortRunningProject.
            menmRunState = value
        End Set
    End Property

    Public Property Mode As genmMode
        Get
            Return menmMode
        End Get
        Set(ByVal value As genmMode)
            menmMode = value
        End Set
    End Property

    Public Property RepeatOption As genmRunRepeatOpt
        Get
            Return menmRepeatOption
        End Get
        Set(ByVal value As genmRunRepeatOpt)
            menmRepeatOption = value
        End Set
    End Property

    Public Property Repeat As Boolean
        Get
            Return mblnRepeat
        End Get
        Set(ByVal value As Boolean)
            mblnRepeat = value
        End Set
    End Property

    Public Property BreakButtonClicked As Boolean
        Get
            Return mblnBreakButtonClicked
        End Get
        Set(ByVal value As Boolean)
            mblnBreakButtonClicked = value
        End Set
    End Property

    Public Property IsRunningSoloJob As Boolean
        Get
            Return mblnIsRunningSoloJob
        End Get
        Set(ByVal value As Boolean)
            mblnIsRunningSoloJob = value
        End Set
    End Property

    Public Property PausedByMgr As Boolean
        Get
            Return mblnPausedByMgr
        End Get
        Set(ByVal value As Boolean)
            mblnPausedByMgr = value
        End Set
    End Property

    Public Property IgnoreBreakpoints As Boolean
        Get
            Return mblnIgnoreBreakpoints
        End Get
        Set(ByVal value As Boolean)
            mblnIgnoreBreakpoints = value
        End Set
    End Property

    ''' <summary>
    ''' The last status text a long job reported (record counts while loading and the like).
    ''' </summary>
    Public ReadOnly Property ExecutionStatus As String
        Get
            Return mstrExecutionStatus
        End Get
    End Property

    Public Sub UpdateExecutionStatus(ByVal strStatus As String)
        ' Overwrites the previous text; ExecutionStatus changes only through here.
        mstrExecutionStatus = strStatus
    End Sub

    ''' <summary>
    ''' Asks the running project to stop: the run loop sees the aborting state and the break flag.
    ''' </summary>
    Public Sub AbortRunningProject(ByVal venmAbortCondition As genmAbortCondition)
        ' One call stores the condition, raises the break flag and sets the state to aborting.
        menmAbortCondition = venmAbortCondition
        mblnBreakButtonClicked = True
        menmRunState = genmRunState.genmRunStateAborting
    End Sub
End Class

''' <summary>
''' The error of the action that is running: set by the code that fails, read and cleared by the
''' run loop.
''' </summary>
Public Class CError_Action
    Private mblnErrorOccurred As Boolean
    Private menmErrorType As genmActionErrorType
    Private mintErrorNum As Integer
    Private mstrErrorDesc As String = ""
    Private mstrExtraErrorInfo As String = ""
    Private mblnShowError As Boolean

    Public Property ErrorOccurred As Boolean
        Get
            Return mblnErrorOccurred
        End Get
        Set(ByVal value As Boolean)
            mblnErrorOccurred = value
        End Set
    End Property

    Public ReadOnly Property ActionErrorType As genmActionErrorType
        Get
            Return menmErrorType
        End Get
    End Property

    Public ReadOnly Property ErrorNum As Integer
        Get
            Return mintErrorNum
        End Get
    End Property

    Public ReadOnly Property ErrorDesc As String
        Get
            Return mstrErrorDesc
        End Get
    End Property

    Public ReadOnly Property ExtraErrorInfo As String
        Get
            Return mstrExtraErrorInfo
        End Get
    End Property

    Public Sub SetError(ByVal venmErrorType As genmActionErrorType, ByVal objMethod As System.Reflection.MethodBase,
                        Optional ByVal strErrorDesc As String = "", Optional ByVal blnShowError As Boolean = True)
        ' ErrorOccurred stays True until ClearError runs or it is set directly.
        mblnErrorOccurred = True
        menmErrorType = venmErrorType
        ' ErrorNum is the enum's integer value, so type and number always agree after this call.
        mintErrorNum = CInt(venmErrorType)
        mstrErrorDesc = strErrorDesc
        mblnShowError = blnShowError
        ' Example: a method Bar declared in CFoo with description "bad input" gives "CFoo.Bar: bad
        ' input". A Nothing method gives ": bad input".
        mstrExtraErrorInfo = MethodText(objMethod) & ": " & strErrorDesc
    End Sub

    Public Sub SetUnexpectedError(ByVal intErrNum As Integer, ByVal strErrDesc As String, ByVal objMethod As System.Reflection.MethodBase)
        mblnErrorOccurred = True
        ' Takes a raw number instead of a type, so ActionErrorType keeps its previous value. The
        ' error is always marked to be shown.
        mintErrorNum = intErrNum
        mstrErrorDesc = strErrDesc
        mblnShowError = True
        ' Example: number 5 with "Invalid call" from CFoo.Bar gives "CFoo.Bar: error 5 Invalid
        ' call".
        mstrExtraErrorInfo = MethodText(objMethod) & ": error " & CStr(intErrNum) & " " & strErrDesc
    End Sub

    Public Sub ClearError()
        mblnErrorOccurred = False
        ' Type and number go back to 0 and the texts to "", so a cleared error reads as none.
        menmErrorType = 0
        mintErrorNum = 0
        mstrErrorDesc = ""
        mstrExtraErrorInfo = ""
    End Sub

    Private Function MethodText(ByVal objMethod As System.Reflection.MethodBase) As String
        If objMethod Is Nothing Then Return ""
        ' A method without a declaring type is named alone, with no type prefix.
        If objMethod.DeclaringType Is Nothing Then Return objMethod.Name
        Return objMethod.DeclaringType.Name & "." & objMethod.Name
    End Function
End Class
