' Bundles the services a control needs (diagnostics, main image list, theme and language engine)
' into one object that can be built implicitly from a CSession. Callers read these services
' through properties. The language methods forward to the held CLanguage when one is set, and any
' runtime error becomes a trace entry plus a MyPrintErr call rather than an exception reaching the
' caller. Dispose releases the image list, theme and diagnostics references once, tracing entry
' and exit while diagnostics is still attached.
Imports FOXConstants
Imports FOXCore
Imports FOXDiag
Imports FOXEnum
Imports FOXThemes
Imports FOXLanguage
Imports FOXWin32


Public Class CControlCore
    Implements IControlCore
    Implements IDisposable
#Region " Private Members "

    ''' <summary>
    ''' Used only when it is not Nothing and IsTraceOn is true; every error handler and Dispose
    ''' check both before writing a trace entry.
    ''' </summary>
    Private mobjDiag As CDiag
    Private mobjDLLChecker As CDLLChecker
    Private mobjTheme As CTheme
    Private mobjMainImageList As System.Windows.Forms.ImageList
    Private mobjLanguage As CLanguage

    ''' <summary>
    ''' Set to True by the first Dispose call, so later calls skip the cleanup block.
    ''' </summary>
    Private mblnDisposedValue As Boolean ' To detect redundant calls 
#End Region


    ''' <summary>
    ''' One field backs both the Diag and Diagnostics interface members, so a value set through
    ''' either one is what the other returns.
    ''' </summary>
    Public Property Diagnostics As CDiag Implements IControlCore.Diag, IControlCore.Diagnostics
        Get
            Return mobjDiag
        End Get
        Set(value As CDiag)
            mobjDiag = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only from outside, and the widening conversion from CSession does not fill it.
    ''' </summary>
    Public ReadOnly Property DLLChecker As CDLLChecker
        Get
            Return mobjDLLChecker
        End Get
    End Property

    Public Property MainImageList As System.Windows.Forms.ImageList Implements IControlCore.MainImageList
        Get
            Return mobjMainImageList
        End Get
        Set(value As System.Windows.Forms.ImageList)
            mobjMainImageList = value
        End Set
    End Property

    Public Property LanguageEngine As CLanguage Implements IControlCore.LanguageEngine
        Get
            Return mobjLanguage
        End Get
        Set(value As CLanguage)
            mobjLanguage = value
        End Set
    End Property

    Public Property Theme As CTheme Implements IControlCore.Theme
        Get
            Return mobjTheme
        End Get
        Set(value As CTheme)
            mobjTheme = value
        End Set
    End Property

    ''' <summary>
    ''' Widening, so a CSession can be passed wherever a CControlCore is expected without an
    ''' explicit cast.
    ''' </summary>
    Public Shared Widening Operator CType(objSession As CSession) As CControlCore
        Dim objControlCoreTmp As New CControlCore
        ' Any exception is swallowed and the partly filled object is returned; for example, if
        ' objSession is Nothing the first assignment throws, and a CControlCore with every service
        ' Nothing comes back.
        Try
            objControlCoreTmp.Diagnostics = objSession.Diag
            objControlCoreTmp.MainImageList = objSession.MainImageList
            objControlCoreTmp.Theme = objSession.Theme
            objControlCoreTmp.LanguageEngine = objSession.LanguageEngine

        Catch ex As Exception

        End Try
        Return objControlCoreTmp
    End Operator

    Public Function GetLanguageName(Optional venmLanguage As genmLanguage = genmLanguage.Default_Lang) As String
        ' On an error the handler logs it and Resume Next carries on after the failing statement.
        ' The caller then gets the function's default String value, Nothing, instead of an
        ' exception, which is also what it gets when no language engine is set.
        On Error GoTo ErrorHandler

        If mobjLanguage IsNot Nothing Then
            GetLanguageName = mobjLanguage.GetLanguageName(venmLanguage)
        End If

        On Error GoTo 0

        Exit Function
ErrorHandler:
        Dim intErr As Integer = Err.Number
        Dim strErr As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            Call mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, intErr, strErr)
        End If

        Call MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intErr, strErr)

        Resume Next
    End Function

    Public Function Lang(strKey As String, Optional enmLanguage As genmLanguage = genmLanguage.Default_Lang) As String
        ' Starts as String.Empty, so the result is an empty string rather than Nothing in two
        ' cases: when no engine is set, and when the lookup raises an error and Resume Next
        ' carries on to the assignment below.
        Dim strLang As String = String.Empty
        On Error GoTo ErrorHandler

        If mobjLanguage IsNot Nothing Then
            strLang = mobjLanguage.Lang(strKey, enmLanguage)
        End If

        On Error GoTo 0
        Lang = strLang

        Exit Function
ErrorHandler:
        Dim intErr As Integer = Err.Number
        Dim strErr As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            Call mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, intErr, strErr)
        End If

        Call MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intErr, strErr)

        Resume Next
    End Function

    Public Sub SetLanguage(venmLanguage As genmLanguage, Optional blnRaiseEvents As Boolean = True) Implements IControlCore.SetLanguage
        On Error GoTo ErrorHandler

        ' Without an engine the request is dropped and only noted in the trace; no error is
        ' raised.
        If mobjLanguage Is Nothing Then

            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                Call mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "mobjLanguage IS NOTHING, cannot change language")
            End If
        Else
            ' blnRaiseEvents is passed through unchanged, so whether events fire is decided by
            ' CLanguage.
            mobjLanguage.SetLanguage(venmLanguage, blnRaiseEvents)
        End If

        On Error GoTo 0

        Exit Sub
ErrorHandler:
        Dim intErr As Integer = Err.Number
        Dim strErr As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            Call mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, intErr, strErr)
        End If

        Call MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intErr, strErr)

        Resume Next
    End Sub

#Region "IDisposable Support"

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(blnDisposing As Boolean)
        On Error GoTo ErrorHandler

        ' Cleanup runs only on the first call, and mblnDisposedValue is set after the block in
        ' either case.
        If Not Me.mblnDisposedValue Then

            'If the Trace tool is attached and the Trace is turned ON, then AddTraceEnter'
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                Call mobjDiag.AddTraceEnter(System.Reflection.MethodInfo.GetCurrentMethod)

                If blnDisposing Then
                    Call mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "blnDisposing = True -> Explicitly called programmatically")
                Else
                    Call mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "blnDisposing = False -> Called by Garbage Collection via Finalize() method")
                End If
            End If


            'Dispose Objects'
            mobjMainImageList = Nothing
            ' Only the references are released here; the image list and theme objects themselves
            ' are not disposed.
            mobjTheme = Nothing

            'If the Trace tool is attached and the Trace is turned ON, then AddTraceExit'
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                ' Exit is traced before mobjDiag is cleared on the next line, because after that
                ' the trace checks would see Nothing and skip.
                Call mobjDiag.AddTraceExit(System.Reflection.MethodInfo.GetCurrentMethod)
            End If
            mobjDiag = Nothing

        End If
        mblnDisposedValue = True

        On Error GoTo 0

        Exit Sub
' Unlike the other handlers, this one only traces and does not call MyPrintErr, then resumes with
' the next cleanup step.
ErrorHandler:
        Dim intErr As Integer = Err.Number
        Dim strErr As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            Call mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, intErr, strErr)
        End If

        Resume Next

    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Tells the garbage collector not to run a finalizer for this instance, since cleanup has
        ' already happened.
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class
