Imports System.Runtime.InteropServices
Imports FOXDiag.modDiag
Imports FOXEnum.modTrace
Imports FOXConstants.modFOXAllConstants
Imports FOXDiag

''' <summary>
''' Exposed to COM by the ComClass attribute. Caches the details of the last user read successfully,
''' and LicActivation must be assigned before ReadUserInfo or RefreshUserInfo is called.
''' </summary>
<Microsoft.VisualBasic.ComClass()> Public Class CLicenseUser
    Implements IDisposable


    ' Local instance variable to hold property value
    Private mobjDiag As FOXDiag.CDiag


    '__________________________________________________________________________________
    ' Properties of the class
    '__________________________________________________________________________________
    Private mobjLicActivation As CLicense       ' The License object holding the CLient License could have information about the logged in user.

    ''' <summary>
    ''' Replaced only when QueryUserInfo succeeds, so it keeps the previous user's details after a
    ''' failed read.
    ''' </summary>
    Private mobjUserInfo As modLicenseConstants.UserInfo

    Private mstrUserName As String

    Private mblnDisposedValue As Boolean            ' To detect redundant calls

    '------------------------------------------------------------------------------
    ' Interface: Properties
    '------------------------------------------------------------------------------

    Public Overloads Property Diag() As FOXDiag.CDiag ' This function returns the instance of the mobjDiag variable
        Get
            Diag = mobjDiag
        End Get

        Set(ByVal Value As FOXDiag.CDiag) ' This function sets a new value to the instance of the objDiag variable
            mobjDiag = Value
        End Set
    End Property
    ' _______________________________________________________________________________________
    Public ReadOnly Property UserInfo() As modLicenseConstants.UserInfo

        Get
            UserInfo = mobjUserInfo
        End Get

    End Property


    ' _______________________________________________________________
    Public Property UserName() As String

        Get
            UserName = mstrUserName
        End Get

        Set(ByVal value As String)
            mstrUserName = value
        End Set

    End Property


    ' _______________________________________________________________
    Public WriteOnly Property LicActivation() As CLicense
        Set(ByVal value As CLicense)
            mobjLicActivation = value
        End Set
    End Property

    ' _______________________________________________________________
    ' Method: Dispose: This method is responsible to release each reference the COM could have on the client.
    '                  This is the functionality of the COM Dispose and releases references on the COM object.
    ' _______________________________________________________________________________________
    Protected Overridable Overloads Sub Dispose(ByVal blnDisposing As Boolean) ' The Dispose function can be explicitely called by the consumer application or it is
        ' called automatically (via the overriden Finalize function which is called automatically at
        ' garbage collection and termination).
        On Error GoTo expected_error

        ' Makes a second call to Dispose do nothing.
        If mblnDisposedValue = False Then

            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceEnter(System.Reflection.MethodInfo.GetCurrentMethod(), GEN_TRACE_NONE, GEN_TRACE_COLOR_UNSPECIFIED)
                    If blnDisposing Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "blnDisposing = True -> Explicitly called programmatically")
                    Else
                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "blnDisposing = False -> Called by Garbage Collection via Finalize() method")
                    End If
                End If
            End If


            ' Release COM object references
            mobjLicActivation = Nothing

            If Not (mobjDiag Is Nothing) Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceExit(System.Reflection.MethodInfo.GetCurrentMethod, GEN_TRACE_NONE, GEN_TRACE_COLOR_UNSPECIFIED)
                End If
            End If
            ' Cleared only after the exit trace, which still needs it.
            mobjDiag = Nothing

        End If
        ' Set on every call, so all later calls skip the release block.
        mblnDisposedValue = True
        On Error Resume Next
        Exit Sub

expected_error:
        ' Err is copied first because the trace and print calls below may reset it.
        Dim strError As String = Err.Description
        Dim lngError As Integer = Err.Number
        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then
                Call mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngError, strError, GEN_TRACE_NONE, GEN_TRACE_LINE_COLOR_RED)
            End If
        End If

        Call MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngError, strError)
        ' After logging, execution resumes at the statement following the failing one, so no error
        ' reaches the caller.
        Resume Next
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose ' Do NOT change this code. Put cleanup code in Dispose(ByVal blnDisposing As Boolean) above.
        Call Dispose(True)
        ' Release is complete, so the finalizer need not run.
        GC.SuppressFinalize(Me)
    End Sub

    ' _______________________________________________________________________________________
    Public Overloads Function ReadUserInfo(ByVal strUserName As String) As Boolean

        On Error GoTo expected_error

        ' Filled locally, so a failed query leaves mobjUserInfo and mstrUserName unchanged.
        Dim objUserInfo As New modLicenseConstants.UserInfo

        ' Returned as is when the server is unreachable or the query fails.
        ReadUserInfo = False

        ' If LicActivation was never set, this raises an error that goes to the handler below.
        If mobjLicActivation.IsActivationServerReachable Then
            If mobjLicActivation.QueryUserInfo(objUserInfo, strUserName) Then
                mobjUserInfo = objUserInfo
                mstrUserName = strUserName
                ReadUserInfo = True
            End If
        Else
            ' The modal box blocks until the user dismisses it, and the function still returns
            ' False.
            MsgBox("Failed to ping the Activation Server:" + vbNewLine + vbNewLine + mobjLicActivation.GetFullAspUrl, MsgBoxStyle.Critical, "Error")
        End If


        On Error Resume Next
        Exit Function

expected_error:
        Dim strError As String = Err.Description
        Dim lngError As Integer = Err.Number
        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then
                Call mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngError, strError, GEN_TRACE_NONE, GEN_TRACE_LINE_COLOR_RED)
            End If
        End If

        Call MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngError, strError)
        Resume Next
    End Function

    ' _______________________________________________________________________________________
    Public Function RefreshUserInfo() As Boolean

        On Error GoTo expected_error

        ' Re-reads the name stored by the last successful read or by the UserName setter. Before
        ' either, mstrUserName is Nothing.
        RefreshUserInfo = ReadUserInfo(mstrUserName)

        On Error Resume Next
        Exit Function

expected_error:
        Dim strError As String = Err.Description
        Dim lngError As Integer = Err.Number
        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then
                Call mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngError, strError, GEN_TRACE_NONE, GEN_TRACE_LINE_COLOR_RED)
            End If
        End If

        Call MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngError, strError)
        Resume Next
    End Function

End Class
