' Holds the state of one tracked loop as settable properties: start position, increment, current
' and total iterations, hit count, stack level, an identifier string, an EmailLetter string and an
' infinite-loop flag. Setting Iteration or TotalIterations raises ChangeLoopTracker with the
' tracker itself, so subscribers can follow progress. Setting any other property raises nothing.
' Diag is optional. When it is set and tracing is on, Dispose writes enter and exit trace entries.
' Dispose releases only the diag reference.
Option Explicit On
Option Infer Off
Option Strict On

Imports FOXDiag
Imports FOXCore
Imports FOXEnum

Public Class CLoopTracker : Implements IDisposable

    ''' <summary>
    ''' Handlers receive the tracker itself, so one handler can serve many trackers and read each
    ''' one's current values.
    ''' </summary>
    Public Delegate Sub ChangeLoopTrackerHandler(ByVal objLoopTracker As CLoopTracker)

    Private mobjDiag As CDiag
    Private mblnIsInfiniteLoop As Boolean
    ''' <summary>
    ''' Raised only by the Iteration and TotalIterations setters, each time after the new value has
    ''' been stored.
    ''' </summary>
    Public Event ChangeLoopTracker As ChangeLoopTrackerHandler
    Private mintHitCount As Integer
    Private mintIteration As Integer
    Private mintIncrement As Integer
    Private mintStackLevel As Integer
    Private mintStart As Integer
    Private mintTotalIterations As Integer
    Private mstrGUID As String
    Private mblnDisposedValue As Boolean = False   ' To detect redundant calls
    Private mstrEmailLetter As String = String.Empty

    Public Sub New()
        MyBase.New()
        Try
            ' Start is not assigned here, but as an Integer field it still begins at zero, which
            ' matches its documented default.
            mblnIsInfiniteLoop = False
            mintHitCount = 0
            mintIncrement = 0
            mintIteration = 0
            mintStackLevel = 0
            mintTotalIterations = 0
            mstrGUID = String.Empty
            mstrEmailLetter = String.Empty
        Catch ex As Exception

        End Try
    End Sub

    Protected Overridable Overloads Sub Dispose(ByVal blnDisposing As Boolean)
        On Error GoTo Err_Handler

        ' A second call to Dispose skips all tracing because of this guard, while the flag below
        ' is set again harmlessly.
        If Not mblnDisposedValue Then
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceEnter(Reflection.MethodBase.GetCurrentMethod)
                    If blnDisposing Then
                        mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "blnDisposing = True -> Explicitly called programmatically")
                    Else
                        mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "blnDisposing = False -> Called by Garbage Collection via Finalize() method")
                    End If
                End If
            End If

            ' The exit trace is written before mobjDiag is cleared, because clearing it first
            ' would leave nothing to trace to.
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceExit(Reflection.MethodBase.GetCurrentMethod)
                End If
            End If
            mobjDiag = Nothing
        End If
        ' This is set outside the guard, so the object is marked disposed even when the steps
        ' above were resumed past an error.
        mblnDisposedValue = True

        ' Exit_Handler:
        On Error Resume Next

        Exit Sub
' An error here is traced only while a diag is still held, and nothing else reports it. Resume
' Next then continues with the statement after the failing one.
Err_Handler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDescription)
            End If
        End If
        Resume Next
    End Sub

#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(ByVal blnDisposing As Boolean) above.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Passing True marks the call as explicit, which the trace message in the overload above
        ' records. SuppressFinalize then keeps the runtime from running a finalizer for this
        ' object.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


    Public Property Diag() As CDiag
        Get
            Return Me.mobjDiag
        End Get
        Set(ByVal Value As CDiag)
            mobjDiag = Value
        End Set
    End Property

    Public Property EmailLetter() As String
        Get
            Return Me.mstrEmailLetter
        End Get
        Set(ByVal Value As String)
            mstrEmailLetter = Value
        End Set
    End Property

    Public Property GUID() As String
        Get
            Return Me.mstrGUID
        End Get
        Set(ByVal Value As String)
            mstrGUID = Value
        End Set
    End Property

    Public Property Increment() As Integer
        Get
            Return Me.mintIncrement
        End Get
        Set(ByVal Value As Integer)
            mintIncrement = Value
        End Set
    End Property

    ''' <summary>
    ''' If true, this is an infinite loop.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' Might stop loop tracking should an infinite loop be found.
    ''' </remarks>
    Public Property IsInfinite() As Boolean
        Get
            Return mblnIsInfiniteLoop
        End Get
        Set(ByVal Value As Boolean)
            mblnIsInfiniteLoop = Value
        End Set
    End Property


    Public Property Iteration() As Integer
        Get
            Return Me.mintIteration
        End Get
        Set(ByVal Value As Integer)
            mintIteration = Value
            ' The event fires after the store, so handlers that read Iteration see the new value.
            ' It fires even when the value is unchanged.
            RaiseEvent ChangeLoopTracker(Me)
        End Set
    End Property

    Public Property LoopHitCount() As Integer
        Get
            Return Me.mintHitCount
        End Get
        Set(ByVal Value As Integer)
            ' Unlike Iteration, changing the hit count raises no event, so subscribers only learn
            ' of it on the next Iteration or TotalIterations change.
            mintHitCount = Value
        End Set
    End Property

    Public Property StackLevel() As Integer
        Get
            Return Me.mintStackLevel
        End Get
        Set(ByVal Value As Integer)
            mintStackLevel = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns/sets a loop's starting collection positional value.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' Default is zero.
    ''' </remarks>
    Public Property Start() As Integer
        Get
            Return Me.mintStart
        End Get
        Set(ByVal Value As Integer)
            mintStart = Value
        End Set
    End Property

    Public Property TotalIterations() As Integer
        Get
            Return Me.mintTotalIterations
        End Get
        Set(ByVal Value As Integer)
            mintTotalIterations = Value
            ' As with Iteration, the event follows the store and fires on every set, even when the
            ' value is the same.
            RaiseEvent ChangeLoopTracker(Me)
        End Set
    End Property
End Class
