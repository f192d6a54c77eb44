' Runs two no-target script actions: suspending the machine, and posting a text body over HTTP to
' a URL and storing the reply. Both read their settings from the action's ExtProp bag and report
' problems through the trace object, the debug pane and, for the HTTP action, the run settings'
' action error, instead of raising to the caller. The HTTP action loads and token-translates its
' properties, checks the URL, destination and status variable, builds and sends the request, then
' saves the response body or an error line to a file or a variable. Two private helpers turn a
' response into status text and into the encoding for its body, and they serve both the normal
' response and the error response carried by a web exception.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Windows.Forms
Imports FOXConstants.modConstants_ProductInfo
Imports FOXEnum
Imports FOXTokens
Imports FOXDiag.modDiag

Partial Public Class CTarget_NoTarget
    Implements IDisposable

    ''' <summary>
    ''' Returns the result of the suspend call, or False when the machine is not suspended because
    ''' ONLYIFRUNNING is set and the run state is not Running; in that case the user only gets a
    ''' message.
    ''' </summary>
    Public Function Execute_Sleep(ByRef objAction As FOXProject.CAction) As Boolean

        ' Passed to the enter and exit trace calls; the error trace below passes -1 instead.
        Dim intThreadId As Integer = Threading.Thread.CurrentThread.ManagedThreadId
        Dim blnForce As Boolean = False
        Dim blnIsRunning As Boolean = False
        Dim strMsg As String = String.Empty

        'set error trap
        On Error GoTo PROC_ERR

        'trace if required
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.genmTraceLineColorDefault, intThreadId)
            End If
        End If

        ' Read before the return value is set. A failure here goes to PROC_ERR, which resumes at
        ' the next line, so blnForce stays False and the method carries on.
        blnForce = CBool(objAction.ExtProp.Value("FORCE"))

        Execute_Sleep = False

        With objAction.ExtProp
            ' When ONLYIFRUNNING is False the suspend happens in any run state. When it is True,
            ' only genmRunStateRunning counts as running.
            If CBool(objAction.ExtProp.Value("ONLYIFRUNNING")) Then
                If mobjRunSettings.RunState = genmRunState.genmRunStateRunning Then
                    blnIsRunning = True
                Else
                    blnIsRunning = False
                End If
            Else
                blnIsRunning = True
            End If
        End With

        'design mode then exit function
        If blnIsRunning = False Then
            strMsg = mobjLanguage.Lang("ACTIONFORM_SLEEP_WOULDHAVEIFRUNNING", genmLanguage.genmLanguageDefault)
            ' The message box caption is the action's display name, looked up from its action
            ' type.
            MsgBox(strMsg, MsgBoxStyle.Information, mobjActionDefs.RetrieveActionNameFromActionType(objAction.ActionType))
        Else

            ' Application.SetSuspendState with PowerState.Suspend; the force flag comes from the
            ' FORCE property, and wake events are not disabled. The abort and the warning below
            ' run only after this call returns.
            Execute_Sleep = SetSuspendState(PowerState.Suspend, blnForce, False)

            'abort the current script, this will bring focus back to Foxtrot
            mobjAbort.AbortScript(genmAbortCondition.genmAbortConditionNoTargetSleep, False)

            'tell user the script will end upon resume
            MsgBox(mobjLanguage.Lang("TARGET_NONE_SLEEP_WARNING_SCRIPTSTOPPED", genmLanguage.genmLanguageDefault), MsgBoxStyle.Information, gstrPRODUCT_NAME_FOXTROT)

        End If

        'clear any error we generated above to prevent app from hanging
        On Error Resume Next

        'trace if required
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.genmTraceLineColorDefault, intThreadId)
            End If
        End If

        ' Keeps a normal run from falling into the error handler below.
        Exit Function

PROC_ERR:
        ' Err is copied at once because the trace and print calls that follow could change it.
        Dim lngErr As Integer = Err.Number()
        Dim strErr As String = Err.Description()

        'does tracing
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr, 0, genmTraceLineColor.genmTraceLineColorRed, -1)
            End If
        End If

        'always error notice to debug pane for any Err with this class or CVariables
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)

        'don't raise back to caller b/c will interfere with run
        'of testplan/businessflow, just resume next
        Resume Next

    End Function

    'description: Executes 'SOAP' custom action
    Public Sub Execute_SOAP(ByRef objAction As FOXProject.CAction)

        ' Works in stages: load and translate properties, reject bad input with an action error,
        ' then inside the inner Try build, send and read the request. A failure in that stage
        ' writes an error line to the destination. Other failures fall to the outer Catch.
        Dim strSOAPURL As String = String.Empty
        Dim strSOAPProtocol As String = String.Empty
        Dim strSOAPRequest As String = String.Empty
        ' Initialising an enum with Nothing gives its zero value, and a Boolean gets False, so an
        ' absent property leaves these at those defaults rather than at a chosen option.
        Dim enumSOAPContentType As genmSOAPContentType = Nothing
        Dim strSOAPContentTypeCustom As String = String.Empty
        Dim enumSOAPAccept As genmSOAPAccept = Nothing
        Dim strSOAPAcceptCustom As String = String.Empty
        Dim enumSOAPSaveTo As FOXEnum.genmSOAPSaveTo = Nothing
        Dim strSOAPSaveToString As String = String.Empty
        ' False unless SOAPSTATUSCODE is present and true; only then is a status variable checked
        ' and written.
        Dim blnSOAPStatusCode As Boolean = Nothing
        Dim strSOAPStatusCodeString As String = String.Empty
        Dim blnSOAPAuthentication As Boolean = Nothing
        Dim enumSOAPAuthentication As genmSOAPAuthentication = Nothing
        Dim strSOAPAuthenticationCredential As String = String.Empty
        Dim objCredential As FOXCore.CCredential = Nothing
        Dim objRequest As HttpWebRequest = Nothing
        Dim objEncoding As System.Text.Encoding = Nothing
        Dim sOutput As String = String.Empty
        Dim objResponse As HttpWebResponse = Nothing
        Dim sStatusCode As String = String.Empty
        Dim fileExtension As String = String.Empty
        ' Without SOAPENCODING the body goes out through the ASCII branch below, which sends each
        ' character above U+007F as '?'.
        Dim enumSOAPEncoding As genmSOAPEncoding = genmSOAPEncoding.genmSOAPEncodingASCII
        Dim strSOAPEncodeCustom As String = String.Empty
        ' ORs TLS 1.0, 1.1 and 1.2 into the process-wide protocol setting, keeping any flags
        ' already present; the change then affects every later HttpWebRequest in the process, not
        ' only this one.
        System.Net.ServicePointManager.SecurityProtocol = System.Net.ServicePointManager.SecurityProtocol Or
            SecurityProtocolType.Tls Or
            SecurityProtocolType.Tls11 Or
            SecurityProtocolType.Tls12

        Try
            'load values into local
            With objAction.ExtProp
                ' URL, request body, custom Accept, custom content type and custom encoding are
                ' token-translated as they are loaded. The destination name is translated later,
                ' after trimming. The credential name is never translated, so it must match a
                ' project credential exactly.
                If .PropertyExists("SOAPURL") Then
                    strSOAPURL = CStr(.Value("SOAPURL"))
                    strSOAPURL = mobjEngine_Tokens.TranslateEntireString(strSOAPURL, False, False)
                End If
                If .PropertyExists("SOAPREQUEST") Then
                    strSOAPRequest = CStr(.Value("SOAPREQUEST"))
                    strSOAPRequest = mobjEngine_Tokens.TranslateEntireString(strSOAPRequest, False, False)
                End If
                If .PropertyExists("SOAPSAVETO") Then
                    ' DirectCast needs the stored value to already be of the enum type; a stored
                    ' value of any other type throws and is handled by the outer Catch.
                    enumSOAPSaveTo = DirectCast(.Value("SOAPSAVETO"), FOXEnum.genmSOAPSaveTo)
                End If
                If .PropertyExists("SOAPSAVETOSTRING") Then
                    strSOAPSaveToString = CStr(.Value("SOAPSAVETOSTRING"))
                End If
                If .PropertyExists("SOAPSTATUSCODE") Then
                    blnSOAPStatusCode = CBool(.Value("SOAPSTATUSCODE"))
                End If
                If .PropertyExists("SOAPSTATUSCODESTRING") Then
                    strSOAPStatusCodeString = CStr(.Value("SOAPSTATUSCODESTRING"))
                End If
                If .PropertyExists("SOAPAUTHENTICATION") Then
                    blnSOAPAuthentication = CBool(.Value("SOAPAUTHENTICATION"))
                End If
                If .PropertyExists("SOAPAUTHENTICATIONTYPE") Then
                    enumSOAPAuthentication = DirectCast(.Value("SOAPAUTHENTICATIONTYPE"), FOXEnum.genmSOAPAuthentication)
                End If
                If .PropertyExists("SOAPCREDENTIAL") Then
                    strSOAPAuthenticationCredential = CStr(.Value("SOAPCREDENTIAL"))
                End If
                If .PropertyExists("SOAPCONTENTTYPE") Then
                    enumSOAPContentType = DirectCast(.Value("SOAPCONTENTTYPE"), FOXEnum.genmSOAPContentType)
                End If
                If .PropertyExists("SOAPCONTENTTYPECUSTOM") Then
                    strSOAPContentTypeCustom = CStr(.Value("SOAPCONTENTTYPECUSTOM"))
                    strSOAPContentTypeCustom = mobjEngine_Tokens.TranslateEntireString(strSOAPContentTypeCustom, False, False)
                End If
                If .PropertyExists("SOAPACCEPT") Then
                    enumSOAPAccept = DirectCast(.Value("SOAPACCEPT"), FOXEnum.genmSOAPAccept)
                End If
                If .PropertyExists("SOAPACCEPTCUSTOM") Then
                    strSOAPAcceptCustom = CStr(.Value("SOAPACCEPTCUSTOM"))
                    strSOAPAcceptCustom = mobjEngine_Tokens.TranslateEntireString(strSOAPAcceptCustom, False, False)
                End If
                If .PropertyExists("SOAPENCODING") Then
                    enumSOAPEncoding = DirectCast(.Value("SOAPENCODING"), FOXEnum.genmSOAPEncoding)
                End If
                If .PropertyExists("SOAPENCODINGCUSTOM") Then
                    strSOAPEncodeCustom = CStr(.Value("SOAPENCODINGCUSTOM"))
                    strSOAPEncodeCustom = mobjEngine_Tokens.TranslateEntireString(strSOAPEncodeCustom, False, False)
                End If
            End With

            'input checks
            If strSOAPURL = "" Then
                'trace if required
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The URL field is empty.", 0, genmTraceLineColor.genmTraceLineColorRed, -1)
                    End If
                End If
                ' The check runs after token translation, so a URL made only of tokens that
                ' resolve to nothing is also rejected here, before any network call.
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorTypeRunTime, System.Reflection.MethodBase.GetCurrentMethod,
                                                      mobjLanguage.Lang("ERRMSG_SOAP_URL", genmLanguage.genmLanguageDefault), False)

                Exit Sub
            End If

            ' Trimmed before translation, not after, so spaces produced by a token are kept.
            strSOAPSaveToString = mobjEngine_Tokens.TranslateEntireString(strSOAPSaveToString.Trim, False, False)

            ' Only the file option is checked as a path. Every other SOAPSAVETO value, including
            ' an absent one, goes through the variable-name checks in the Else branch.
            If enumSOAPSaveTo = genmSOAPSaveTo.genmSOAPSaveToFile Then
                If strSOAPSaveToString = String.Empty Then

                    'trace if required
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The file name field is empty.", 0, genmTraceLineColor.genmTraceLineColorRed, -1)
                        End If
                    End If
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorTypeRunTime, System.Reflection.MethodBase.GetCurrentMethod,
                                                          mobjLanguage.Lang("ERRMSG_SOAP_FILE", genmLanguage.genmLanguageDefault), False)

                    Exit Sub
                ElseIf mobjWin32Helper.IsValidPath(strSOAPSaveToString, "", "", False) = False Then

                    'trace if required
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The file name has an invalid path.", 0, genmTraceLineColor.genmTraceLineColorRed, -1)
                        End If
                    End If

                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorTypeRunTime, System.Reflection.MethodBase.GetCurrentMethod,
                                                          mobjLanguage.Lang("ERRMSG_SOAP_INVALIDPATH", genmLanguage.genmLanguageDefault), False)

                    Exit Sub
                End If

                ' FileInfo.Extension keeps the leading dot, and the value is trimmed and
                ' upper-cased, so "C:\out\Resp.Json" gives ".JSON" and passes the check below.
                fileExtension = Microsoft.VisualBasic.FileIO.FileSystem.GetFileInfo(strSOAPSaveToString).Extension.Trim.ToUpper

                If fileExtension <> ".TXT" AndAlso fileExtension <> ".XML" AndAlso fileExtension <> ".JSON" Then

                    'trace if required
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The file name must have an extension of either '.txt', '.xml', or '.json'.", 0, genmTraceLineColor.genmTraceLineColorRed, -1)
                        End If
                    End If

                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorTypeRunTime, System.Reflection.MethodBase.GetCurrentMethod,
                                                          mobjLanguage.Lang("ERRMSG_SOAP_INVALIDEXTENSION", genmLanguage.genmLanguageDefault), False)

                    Exit Sub
                End If

            Else
                If strSOAPSaveToString = String.Empty Then
                    'trace if required
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The variable name field is empty.", 0, genmTraceLineColor.genmTraceLineColorRed, -1)
                        End If
                    End If

                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorTypeRunTime, System.Reflection.MethodBase.GetCurrentMethod,
                                                          mobjLanguage.Lang("ERRMSG_SOAP_VARIABLE", genmLanguage.genmLanguageDefault), False)

                    Exit Sub
                ElseIf Not mobjVariables.VariableExists(strSOAPSaveToString) Then

                    ' For a missing variable the variable name itself is passed as the error text.
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorTypeVariableNotFound, System.Reflection.MethodBase.GetCurrentMethod, strSOAPSaveToString, False)

                    Exit Sub
                End If
            End If

            ' The status variable is checked before anything is sent, so a bad name stops the
            ' action without a request going out.
            If blnSOAPStatusCode Then
                ' Translated through the core object instead of the token engine used for the
                ' other fields, and trimmed after translation.
                strSOAPStatusCodeString = mobjCore.TranslateEntireString(strSOAPStatusCodeString).Trim
                If mobjVariables.VariableExists(strSOAPStatusCodeString) = False Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorTypeVariableNotFound, System.Reflection.MethodBase.GetCurrentMethod, strSOAPStatusCodeString, False)

                    Exit Sub
                End If
            End If

            ' Any exception from here through reading the response body is handled by the inner
            ' Catch. That Catch writes an error line to the destination and ends the action
            ' without raising an action error.
            Try 'Request
                'trace if required
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef -> Parsing URL", 1, 0, False, genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                    End If
                End If
                'Assign protocol
                If Not strSOAPURL.ToString.StartsWith("http") Then
                    strSOAPProtocol = "http://"
                Else
                    strSOAPProtocol = strSOAPURL.Substring(0, strSOAPURL.IndexOf("//")) & "//"
                    strSOAPURL = strSOAPURL.Substring(strSOAPProtocol.Length)
                End If
                'trace if required
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft -> Parsing URL", 1, 0, False, genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                    End If
                End If

                'trace if required
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef -> Testing encoding", 1, 0, False, genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                    End If
                End If
                'Check if encoding is set
                If strSOAPURL.ToString.Contains("{UriEscapeDataString*}") AndAlso strSOAPURL.ToString.Contains("{*UriEscapeDataString}") Then
                    ' The bound is the count of "{" characters: the URL split on "{" gives one
                    ' more piece than there are braces. Each token pair holds two braces, so there
                    ' are at least as many passes as pairs. Each pass escapes only the first pair
                    ' still present, and later passes that find none do nothing.
                    For EncodingCount As Integer = 1 To strSOAPURL.Split("{"c).Length - 1

                        Dim uriStartString As String = "{UriEscapeDataString*}"
                        Dim uriEndString As String = "{*UriEscapeDataString}"
                        Dim uriStartStringPosition As Integer = strSOAPURL.ToString.IndexOf(uriStartString)
                        Dim uriEndStringPosition As Integer = strSOAPURL.ToString.IndexOf(uriEndString)
                        Dim urlString As String = String.Empty
                        Dim escapedString As String = String.Empty

                        If uriStartStringPosition > -1 AndAlso uriEndStringPosition > -1 Then 'Make sure both start and end token can be found

                            ' Mid is 1-based while IndexOf is 0-based, hence the +1. With the
                            ' start token at index 10, its length 22 and the end token at 35, the
                            ' text taken is the 3 characters at 0-based 32 to 34.
                            urlString = Mid(strSOAPURL, uriStartStringPosition + uriStartString.Length + 1, uriEndStringPosition - uriStartStringPosition - uriStartString.Length)
                            ' Uri.EscapeDataString percent-encodes reserved characters, so "a b&c"
                            ' becomes "a%20b%26c".
                            escapedString = Uri.EscapeDataString(urlString)

                            ' Replace removes the marker tokens along with the text; an identical
                            ' wrapped span anywhere else in the URL is replaced in the same pass.
                            strSOAPURL = strSOAPURL.Replace("{UriEscapeDataString*}" & urlString & "{*UriEscapeDataString}", escapedString)

                        End If

                        uriStartString = Nothing
                        uriEndString = Nothing
                        uriStartStringPosition = Nothing
                        uriEndStringPosition = Nothing
                        urlString = Nothing
                        escapedString = Nothing
                    Next

                End If

                'trace if required
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft -> Testing encoding", 1, 0, False, genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                    End If
                End If


                'trace if required
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef -> Starting Request", 1, 0, False, genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                    End If
                End If
                'Create Request
                objRequest = TryCast(HttpWebRequest.Create(strSOAPProtocol & strSOAPURL), HttpWebRequest)
                ' KeepAlive False asks for the connection to be closed after this exchange instead
                ' of being pooled.
                objRequest.KeepAlive = False
                ' The method is POST for every request; there is no option for other verbs.
                objRequest.Method = "POST"
                'trace if required
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft -> Starting Request", 1, 0, False, genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                    End If
                End If


                'trace if required
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef -> Setting Accept", 1, 0, False, genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                    End If
                End If
                ' None and Omitted both leave the Accept header unset. The request object already
                ' exists at this point, but nothing has been sent, so the Exit Sub for an empty
                ' custom value sends nothing.
                Select Case enumSOAPAccept
                    Case genmSOAPAccept.genmSOAPAcceptJSON
                        'JSON
                        objRequest.Accept = "application/json"
                    Case genmSOAPAccept.genmSOAPAcceptXML
                        'XML
                        objRequest.Accept = "application/xml"
                    Case genmSOAPAccept.genmSOAPAcceptHTML
                        'HTML
                        objRequest.Accept = "text/html"
                    Case genmSOAPAccept.genmSOAPAcceptTextXML
                        'Text XML
                        objRequest.Accept = "text/xml"
                    Case genmSOAPAccept.genmSOAPAcceptCustom
                        'Custom
                        If strSOAPAcceptCustom = "" Then
                            'trace if required
                            If Not mobjDiag Is Nothing Then
                                If mobjDiag.IsTraceOn Then
                                    mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The custom accept field is empty.", 0, genmTraceLineColor.genmTraceLineColorRed, -1)
                                End If
                            End If
                            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorTypeRunTime, System.Reflection.MethodBase.GetCurrentMethod,
                                                                  mobjLanguage.Lang("ERRMSG_SOAP_ACCEPT", genmLanguage.genmLanguageDefault), False)

                            ' Exit Sub inside the Try still runs the outer Finally, and this path
                            ' does not enter the inner Catch, so no error line is written to the
                            ' destination.
                            Exit Sub
                        Else
                            objRequest.Accept = strSOAPAcceptCustom
                        End If
                    Case genmSOAPAccept.genmSOAPAcceptNone
                        'None - Do nothing
                    Case genmSOAPAccept.genmSOAPAcceptOmitted
                        'Omitted - Do nothing
                End Select
                'trace if required
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft -> Setting Accept", 1, 0, False, genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                    End If
                End If


                'trace if required
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef -> Setting Content Type", 1, 0, False, genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                    End If
                End If
                ' Same pattern as Accept: fixed media types, a token-translated custom value that
                ' must not be empty, and no header for None or Omitted.
                Select Case enumSOAPContentType
                    Case genmSOAPContentType.genmSOAPContentTypeJSON
                        'JSON
                        objRequest.ContentType = "application/json"
                    Case genmSOAPContentType.genmSOAPContentTypeXML
                        'XML
                        objRequest.ContentType = "application/xml"
                    Case genmSOAPContentType.genmSOAPContentTypeHTML
                        'HTML
                        objRequest.ContentType = "text/html"
                    Case genmSOAPContentType.genmSOAPContentTypeTextXML
                        'Text XML
                        objRequest.ContentType = "text/xml"
                    Case genmSOAPContentType.genmSOAPContentTypeCustom
                        'Custom
                        If strSOAPContentTypeCustom = "" Then
                            'trace if required
                            If Not mobjDiag Is Nothing Then
                                If mobjDiag.IsTraceOn Then
                                    mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The custom content type field is empty.", 0, genmTraceLineColor.genmTraceLineColorRed, -1)
                                End If
                            End If
                            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorTypeRunTime, System.Reflection.MethodBase.GetCurrentMethod,
                                                                  mobjLanguage.Lang("ERRMSG_SOAP_CONTENTTYPE", genmLanguage.genmLanguageDefault), False)

                            Exit Sub
                        Else
                            objRequest.ContentType = strSOAPContentTypeCustom
                        End If
                    Case genmSOAPContentType.genmSOAPContentTypeNone
                        'None - Do nothing
                    Case genmSOAPContentType.genmSOAPContentTypeOmitted
                        'Omitted - Do nothing
                End Select
                'trace if required
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft -> Setting Content Type", 1, 0, False, genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                    End If
                End If


                'Set Authentication
                'trace if required
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef -> Testing credentials", 1, 0, False, genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                    End If
                End If
                ' Authentication applies only when SOAPAUTHENTICATION is true. A credential name
                ' not found in the project ends the action with an error before the body is built.
                If blnSOAPAuthentication = True Then
                    If mobjProject.Credentials.ExistsByName(strSOAPAuthenticationCredential) = True Then
                        'load the object from the collection
                        objCredential = mobjProject.Credentials.CredentialByName(strSOAPAuthenticationCredential)
                        Dim CredUsername As String = objCredential.Username
                        CredUsername = mobjEngine_Tokens.TranslateEntireString(CredUsername, False, False)
                        ' The stored password is decrypted first and then token-translated, so a
                        ' password can hold tokens that resolve at run time.
                        Dim CredPassword As String = mobjCore.Encryption.Decrypt(objCredential.Password)
                        CredPassword = mobjEngine_Tokens.TranslateEntireString(CredPassword, False, False)

                        If enumSOAPAuthentication = genmSOAPAuthentication.genmSOAPAuthenticationBasic Then
                            'Add Header Authentication Credential
                            objRequest.Headers("Authorization") = "Basic " & Convert.ToBase64String(System.Text.Encoding.Default.GetBytes(CredUsername & ":" & CredPassword))
                        End If
                        If enumSOAPAuthentication = genmSOAPAuthentication.genmSOAPAuthenticationOauth Then
                            'Add Oauth (Bearer Authentication) Credential
                            objRequest.Headers("Authorization") = "Bearer " & CredPassword
                        End If
                        'replace token for username and/or password
                        If strSOAPRequest <> "" Then
                            If strSOAPRequest.Contains("{*RequestUsername*}") Then
                                strSOAPRequest = strSOAPRequest.Replace("{*RequestUsername*}", CredUsername)
                            End If
                            If strSOAPRequest.Contains("{*RequestPassword*}") Then
                                strSOAPRequest = strSOAPRequest.Replace("{*RequestPassword*}", CredPassword)
                            End If
                        End If
                        CredUsername = Nothing
                        CredPassword = Nothing
                    Else
                        'trace if required
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then
                                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The credential was not found.", 0, genmTraceLineColor.genmTraceLineColorRed, -1)
                            End If
                        End If

                        mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorTypeRunTime, System.Reflection.MethodBase.GetCurrentMethod,
                                                              mobjLanguage.Lang("ERRMSG_SOAP_CREDENTIAL", genmLanguage.genmLanguageDefault), False)

                        Exit Sub
                    End If
                End If

                'trace if required
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft -> Testing credentials", 1, 0, False, genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                    End If
                End If

                'trace if required
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef -> Getting request body", 1, 0, False, genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                    End If
                End If
                'Add body to request
                If strSOAPRequest.Contains("{EncodeBase64*}") AndAlso strSOAPRequest.Contains("{*EncodeBase64}") Then
                    ' Runs after the credential placeholders are replaced. Like the URL loop, each
                    ' pass swaps only the first start and end pair, and the bound is the number of
                    ' "{" characters.
                    For EncodingCount As Integer = 1 To strSOAPRequest.Split("{"c).Length - 1

                        Dim base64StartString As String = "{EncodeBase64*}"
                        Dim base64EndString As String = "{*EncodeBase64}"
                        Dim base64StartStringPosition As Integer = strSOAPRequest.ToString.IndexOf(base64StartString)
                        Dim base64EndStringPosition As Integer = strSOAPRequest.ToString.IndexOf(base64EndString)
                        Dim filePath As String = String.Empty
                        Dim fileBase64String As String = String.Empty

                        If base64StartStringPosition > -1 AndAlso base64EndStringPosition > -1 Then 'Make sure both start and end token can be found

                            ' The text between the markers is used as a file path as written, with
                            ' the same 1-based Mid offset as in the URL loop.
                            filePath = Mid(strSOAPRequest, base64StartStringPosition + base64StartString.Length + 1, base64EndStringPosition - base64StartStringPosition - base64StartString.Length)
                            ' File.ReadAllBytes throws if the file cannot be read. The inner Catch
                            ' then writes the error line to the destination and nothing is sent.
                            fileBase64String = Convert.ToBase64String(File.ReadAllBytes(filePath))

                            strSOAPRequest = strSOAPRequest.Replace("{EncodeBase64*}" & filePath & "{*EncodeBase64}", fileBase64String)

                        End If

                        base64StartString = Nothing
                        base64EndString = Nothing
                        base64StartStringPosition = Nothing
                        base64EndStringPosition = Nothing
                        filePath = Nothing
                        fileBase64String = Nothing
                    Next

                End If

                Dim objBodyEncoding As System.Text.Encoding
                objBodyEncoding = Nothing
                ' A numeric custom value is used as a code page number, for example "65001" for
                ' UTF-8. Any other value is used as an encoding name such as "utf-8". An unknown
                ' number or name throws into the inner Catch.
                Select Case enumSOAPEncoding
                    Case genmSOAPEncoding.genmSOAPEncodingDefault
                        'System Default
                        objBodyEncoding = System.Text.Encoding.Default
                    Case genmSOAPEncoding.genmSOAPEncodingASCII
                        'ASCII
                        objBodyEncoding = System.Text.Encoding.ASCII
                    Case genmSOAPEncoding.genmSOAPEncodingUnicode
                        'Unicode
                        objBodyEncoding = System.Text.Encoding.Unicode
                    Case genmSOAPEncoding.genmSOAPEncodingUTF7
                        'UTF7
                        objBodyEncoding = System.Text.Encoding.UTF7
                    Case genmSOAPEncoding.genmSOAPEncodingUTF8
                        'UTF8
                        objBodyEncoding = System.Text.Encoding.UTF8
                    Case genmSOAPEncoding.genmSOAPEncodingUTF32
                        'UTF32
                        objBodyEncoding = System.Text.Encoding.UTF32
                    Case genmSOAPEncoding.genmSOAPEncodingCustom
                        'Custom
                        If strSOAPEncodeCustom = "" Then
                            'trace if required
                            If Not mobjDiag Is Nothing Then
                                If mobjDiag.IsTraceOn Then
                                    mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The custom encoding field is empty.", 0, genmTraceLineColor.genmTraceLineColorRed, -1)
                                End If
                            End If

                            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorTypeRunTime, System.Reflection.MethodBase.GetCurrentMethod,
                                                                  "The custom encoding field is empty.", False)

                            Exit Sub
                        Else
                            If IsNumeric(strSOAPEncodeCustom) Then
                                objBodyEncoding = System.Text.Encoding.GetEncoding(CInt(strSOAPEncodeCustom))
                            Else
                                objBodyEncoding = System.Text.Encoding.GetEncoding(strSOAPEncodeCustom)
                            End If
                        End If
                End Select

                ' ContentLength is the byte count, not the character count. "é" is one character
                ' but two bytes in UTF-8 and one in code page 1252, so it must be set from
                ' bytRequest. HttpWebRequest also requires it to be set before GetRequestStream.
                Dim bytRequest = objBodyEncoding.GetBytes(strSOAPRequest)
                objRequest.ContentLength = bytRequest.Length
                Dim myStream = objRequest.GetRequestStream()
                myStream.Write(bytRequest, 0, bytRequest.Length)
                ' Closing the stream ends the body. GetResponse then throws a WebException for 4xx
                ' and 5xx statuses, so those land in the inner Catch, which reads the status from
                ' the error response and leaves the response body unread.
                myStream.Close()

                objBodyEncoding = Nothing
                bytRequest = Nothing

                ' Reached only for statuses that do not throw; the body decoding then depends on
                ' the declared charset through ResponseEncoding.
                objResponse = TryCast(objRequest.GetResponse(), HttpWebResponse)

                'Status Description Required?
                sStatusCode = ResponseStatusText(objResponse)

                'Add Output to Request
                objEncoding = ResponseEncoding(objResponse)
                ' The whole body is read into memory as one string before anything is saved.
                Dim objStreamReader As New StreamReader(objResponse.GetResponseStream, objEncoding)
                sOutput = objStreamReader.ReadToEnd
                objStreamReader.Close()
                objResponse.Close()

                'trace if required
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft -> Getting request body", 1, 0, False, genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                    End If
                End If
            Catch ex As Exception
                ' Inside a VB Catch, Err reflects the caught exception, and its number and
                ' description form the error line saved below.
                Dim intErrNumber As Integer = Err.Number()
                Dim strErrDes As String = Err.Description()
                ' A 4xx or 5xx answer comes as a WebException whose response holds the status; it
                ' is read and the response closed.
                Dim objErrResponse As HttpWebResponse = TryCast(TryCast(ex, WebException)?.Response, HttpWebResponse)
                If objErrResponse IsNot Nothing Then
                    sStatusCode = ResponseStatusText(objErrResponse)
                    objErrResponse.Close()
                End If
                'trace if required
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "err nbr = " & intErrNumber & " err desc = " & strErrDes, 0, genmTraceLineColor.genmTraceLineColorRed, -1)
                    End If
                End If

                ' The error line goes to the same place a response would: appended to the file, or
                ' set as the variable's value.
                If enumSOAPSaveTo = genmSOAPSaveTo.genmSOAPSaveToFile Then
                    'save response in file
                    Dim objFile_error As StreamWriter
                    ' If opening or writing this file throws, the exception leaves the inner Catch
                    ' and is handled by the outer Catch as a run-time action error.
                    objFile_error = My.Computer.FileSystem.OpenTextFileWriter(strSOAPSaveToString, True)
                    objFile_error.WriteLine("err nbr = " & intErrNumber & " err desc = " & strErrDes)
                    objFile_error.Close()
                ElseIf enumSOAPSaveTo = genmSOAPSaveTo.genmSOAPSaveToVariable Then
                    'save response in variable
                    mobjVariables.SetVariableValue(strSOAPSaveToString, "err nbr = " & intErrNumber & " err desc = " & strErrDes, True)
                End If

                ' The status variable is written from here when Err.Number is 5 or a status was
                ' read, from the response or from the error response.
                If intErrNumber = 5 OrElse sStatusCode <> "" Then
                    If blnSOAPStatusCode Then
                        mobjVariables.SetVariableValue(strSOAPStatusCodeString, sStatusCode, True)
                    End If
                End If

                ' Skips the normal save below. The outer Finally still runs.
                Exit Sub
            End Try
            ' The status is written before the body is saved, so the status variable is set even
            ' if the save below fails.
            If blnSOAPStatusCode Then
                mobjVariables.SetVariableValue(strSOAPStatusCodeString, sStatusCode, True)
            End If

            If enumSOAPSaveTo = genmSOAPSaveTo.genmSOAPSaveToFile Then
                'save response in file
                Dim objFile As StreamWriter
                ' The second argument True appends to an existing file instead of overwriting it,
                ' and WriteLine adds a line break after the body, so repeated runs add to the same
                ' file.
                objFile = My.Computer.FileSystem.OpenTextFileWriter(strSOAPSaveToString, True)
                objFile.WriteLine(sOutput)
                objFile.Close()
            ElseIf enumSOAPSaveTo = genmSOAPSaveTo.genmSOAPSaveToVariable Then
                'save response in variable
                mobjVariables.SetVariableValue(strSOAPSaveToString, sOutput, True)
            End If

        Catch ex As Exception
            ' Reached by failures outside the request block, such as a bad property cast or a
            ' failed file write. The error is traced, sent to the debug pane and set as the
            ' action error.
            Dim lngErr As Integer = Err.Number()
            Dim strErr As String = Err.Description()

            'does tracing
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr, 0, genmTraceLineColor.genmTraceLineColorRed, -1)
                End If
            End If

            'always error notice to debug pane for any Err with this class or CVariables
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)

            ' The exception description itself becomes the action error text, and the run
            ' continues without an exception reaching the caller.
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorTypeRunTime, System.Reflection.MethodBase.GetCurrentMethod,
                                                  strErr, False)

            'don't raise back to caller b/c will interfere with run
            'of testplan/businessflow
            Exit Sub

        Finally
            ' Runs on every exit from the outer Try, including each early Exit Sub after a failed
            ' input check.
            objCredential = Nothing
            objRequest = Nothing
            objEncoding = Nothing
            objResponse = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' The status of a SOAP or REST response as text, e.g. "200: OK". Converting the status enum
    ''' to text yields its number, not its name, so a blank description gives just "200".
    ''' </summary>
    Private Function ResponseStatusText(ByVal objResponse As HttpWebResponse) As String
        ' A 404 with description "Not Found" gives "404: Not Found"; the text form is used both on
        ' success and for the error response in the inner Catch.
        If objResponse.StatusDescription <> "" Then Return objResponse.StatusCode & ": " & objResponse.StatusDescription
        Return CStr(objResponse.StatusCode)
    End Function

    ''' <summary>
    ''' The encoding for a SOAP or REST response body: the charset the response declares, or code
    ''' page 1252 when none is declared or it is not recognised.
    ''' </summary>
    Private Function ResponseEncoding(ByVal objResponse As HttpWebResponse) As Encoding
        ' A charset is used only when the Content-Type header mentions "charset" in any letter
        ' case and the parsed CharacterSet is not empty. "text/xml; charset=utf-8" gives UTF-8.
        If objResponse.ContentType IsNot Nothing AndAlso objResponse.ContentType.ToLower.Contains("charset") AndAlso objResponse.CharacterSet <> "" Then
            Try
                ' GetEncoding throws ArgumentException for a name it does not know. The empty
                ' Catch then lets the method fall through to the fallback below instead of failing
                ' the request.
                Return Encoding.GetEncoding(objResponse.CharacterSet)
            Catch exCharset As ArgumentException
            End Try
        End If
        Return Encoding.GetEncoding(1252)
    End Function

End Class
