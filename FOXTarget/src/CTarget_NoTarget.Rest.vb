' Carries out two actions: an HTTP request built from an action's extended properties, and a
' Windows service restart. Execute_REST reads and translates its settings, checks the output
' target and status variable, rewrites markers in the URL and body, sends the request through
' HttpWebRequest and stores the response text in a file or project variable. Both methods report
' problems through mobjRunSettings.Error_Action.SetError and write trace entries through mobjDiag
' when tracing is on, using fields shared across the partial class. Execute_RestartService stops
' the named service and, only if that succeeds, starts it again, with a status message shown
' meanwhile.
Imports FOXDiag.modDiag
Imports FOXEnum
Imports System.Reflection

Partial Public Class CTarget_NoTarget
    Implements IDisposable


#Region "PROPERTIES "



#End Region


#Region "EXECUTE REST"


    ''' <summary>
    ''' Execute_REST runs in a fixed order: read properties, validate, build the URL, set headers
    ''' and credentials, write a body for non-GET verbs, read the response, then store the status
    ''' and the response. Any validation failure sets the action error and returns before anything
    ''' is sent. A failure during the request itself is written to the save-to target instead of
    ''' raising the action error.
    ''' </summary>
    Public Sub Execute_REST(ByRef objAction As FOXProject.CAction)


        'DECLARE NEEDED VARIABLES
        Dim mstrURL As String = String.Empty
        ' mstrProtocol holds the scheme with its slashes once the URL is split, so the request
        ' address is rebuilt as protocol plus remainder.
        Dim mstrProtocol As String = String.Empty
        Dim menmRESTMethod As genmRESTMethod
        Dim mstrRESTBody As String = String.Empty
        Dim menmRESTSaveTo As genmRESTSaveTo
        Dim mstrRESTSaveTo As String = String.Empty
        Dim mblnRESTStatusCode As Boolean = False
        Dim mstrRESTStatusCode As String = String.Empty
        Dim mblnRESTAuthentication As Boolean = False
        Dim menmRESTAuthenticationType As genmRESTAuthentication
        Dim mstrRESTCredential As String = String.Empty
        Dim mobjCredential As FOXCore.CCredential = Nothing
        Dim mobjHTTPRequest As System.Net.HttpWebRequest = Nothing
        Dim mobjEncoding As System.Text.Encoding = Nothing
        Dim mstrResponse As String = String.Empty
        Dim mobjHttpWebResponse As System.Net.HttpWebResponse = Nothing
        Dim mstrStatusCode As String = String.Empty
        Dim mstrStatusDescription As String = String.Empty
        Dim menmContentType As genmRESTContentType
        Dim mstrContentTypeCustom As String = String.Empty
        Dim menmAccept As genmRESTAccept
        Dim mstrAcceptCustom As String = String.Empty
        ' The encoding starts as ASCII, so a body is sent as ASCII when no RESTENCODING property
        ' exists.
        Dim menmRESTEncoding As genmRESTEncoding = genmRESTEncoding.genmRESTEncoding_ASCII
        Dim mstrRESTEncodingCustom As String = String.Empty


        'SET REQUIRED PROTOCOLS
        System.Net.ServicePointManager.SecurityProtocol = System.Net.ServicePointManager.SecurityProtocol Or System.Net.SecurityProtocolType.Tls Or System.Net.SecurityProtocolType.Tls11 Or System.Net.SecurityProtocolType.Tls12


        '****************************************************************************************************
        'Code Block:        Main Try
        '****************************************************************************************************
        Try


            '****************************************************************************************************
            'Code Block:        ExtProp Get Block
            '****************************************************************************************************
            With objAction.ExtProp

                ' Each property is read only if present, so an absent one keeps the value set at
                ' its declaration. Enum locals without an initializer stay at zero.
                If .PropertyExists("RESTURL") Then
                    mstrURL = CType(.Value("RESTURL"), String)
                    ' The URL, body, custom content type, custom accept and custom encoding go
                    ' through TranslateEntireString as they are read. The save-to name is
                    ' translated later, after the URL check, and the numbered header fields are
                    ' added without translation.
                    mstrURL = mobjEngine_Tokens.TranslateEntireString(mstrURL, False, False)
                End If
                If .PropertyExists("RESTMETHOD") Then
                    ' A stored value that cannot be unboxed to genmRESTMethod throws here, and the
                    ' outer Catch turns that into a general action error.
                    menmRESTMethod = DirectCast(.Value("RESTMETHOD"), genmRESTMethod)
                End If
                If .PropertyExists("RESTBODY") Then
                    mstrRESTBody = CType(.Value("RESTBODY"), String)
                    mstrRESTBody = mobjEngine_Tokens.TranslateEntireString(mstrRESTBody, False, False)
                End If
                If .PropertyExists("RESTSAVETO") Then
                    menmRESTSaveTo = DirectCast(.Value("RESTSAVETO"), genmRESTSaveTo)
                End If
                If .PropertyExists("RESTSAVETOSTRING") Then
                    mstrRESTSaveTo = CType(.Value("RESTSAVETOSTRING"), String)
                End If
                If .PropertyExists("RESTSTATUSCODE") Then
                    ' CType to Boolean accepts a boxed Boolean or a convertible string such as
                    ' "True". An unconvertible value throws to the outer Catch.
                    mblnRESTStatusCode = CType(.Value("RESTSTATUSCODE"), Boolean)
                End If
                If .PropertyExists("RESTSTATUSCODESTRING") Then
                    mstrRESTStatusCode = CType(.Value("RESTSTATUSCODESTRING"), String)
                End If
                If .PropertyExists("RESTAUTHENTICATION") Then
                    mblnRESTAuthentication = CType(.Value("RESTAUTHENTICATION"), Boolean)
                End If
                If .PropertyExists("RESTAUTHENTICATIONTYPE") Then
                    menmRESTAuthenticationType = DirectCast(.Value("RESTAUTHENTICATIONTYPE"), genmRESTAuthentication)
                End If
                If .PropertyExists("RESTCREDENTIAL") Then
                    mstrRESTCredential = CType(.Value("RESTCREDENTIAL"), String)
                End If
                If .PropertyExists("RESTCONTENTTYPE") Then
                    menmContentType = DirectCast(.Value("RESTCONTENTTYPE"), genmRESTContentType)
                End If
                If .PropertyExists("RESTCONTENTTYPECUSTOM") Then
                    mstrContentTypeCustom = CType(.Value("RESTCONTENTTYPECUSTOM"), String)
                    mstrContentTypeCustom = mobjEngine_Tokens.TranslateEntireString(mstrContentTypeCustom, False, False)
                End If
                If .PropertyExists("RESTACCEPT") Then
                    menmAccept = DirectCast(.Value("RESTACCEPT"), genmRESTAccept)
                End If
                If .PropertyExists("RESTACCEPTCUSTOM") Then
                    mstrAcceptCustom = CType(.Value("RESTACCEPTCUSTOM"), String)
                    mstrAcceptCustom = mobjEngine_Tokens.TranslateEntireString(mstrAcceptCustom, False, False)
                End If
                If .PropertyExists("RESTENCODING") Then
                    menmRESTEncoding = DirectCast(.Value("RESTENCODING"), genmRESTEncoding)
                End If
                If .PropertyExists("RESTENCODINGCUSTOM") Then
                    mstrRESTEncodingCustom = CType(.Value("RESTENCODINGCUSTOM"), String)
                    mstrRESTEncodingCustom = mobjEngine_Tokens.TranslateEntireString(mstrRESTEncodingCustom, False, False)
                End If

            End With
            '****************************************************************************************************
            'End Code Block:    ExtProp Get Block
            '****************************************************************************************************


            'VALIDATE THE URL FIELD
            If mstrURL = "" Then
                ' The check runs after translation, so a URL that translates to an empty string is
                ' also rejected here.
                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The URL field is empty.")
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorType_General, MethodBase.GetCurrentMethod(), mobjLanguage.Lang("ERRMSG_REST_URL"))
                Exit Sub
            End If
            ' The save-to name is trimmed before translation, so spaces around the stored value
            ' never reach the file or variable lookup.
            mstrRESTSaveTo = mobjEngine_Tokens.TranslateEntireString(mstrRESTSaveTo.Trim, False, False)

            'VALIDATE THE RESTSAVETO FIELD
            If menmRESTSaveTo = genmRESTSaveTo.genmRESTSaveTo_FileName Then
                If mstrRESTSaveTo = String.Empty Then
                    If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The file name field is empty.")
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorType_General, MethodBase.GetCurrentMethod(), mobjLanguage.Lang("ERRMSG_REST_FILE"))
                    Exit Sub
                Else
                    'VALIDATE THE FILE NAME VALID PATH AND EXTENSION
                    If Not mobjWin32Helper.IsValidPath(mstrRESTSaveTo) Then
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The file name has an invalid path.")
                        mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorType_General, MethodBase.GetCurrentMethod(), mobjLanguage.Lang("ERRMSG_REST_INVALIDPATH"))
                        Exit Sub
                    End If
                    ' The extension test ignores case through ToUpper, so "out.TXT" passes, while
                    ' "out.log" or a name with no extension is rejected.
                    If Not Microsoft.VisualBasic.FileIO.FileSystem.GetFileInfo(mstrRESTSaveTo).Extension.Trim.ToUpper = ".TXT" Then
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The file name must have an extension of '.txt'.")
                        mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorType_General, MethodBase.GetCurrentMethod(), mobjLanguage.Lang("ERRMSG_REST_INVALIDEXTENSION"))
                        Exit Sub
                    End If
                End If
            Else
                If mstrRESTSaveTo = String.Empty Then
                    If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, 0, "The variable name field is empty.")
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorType_General, MethodBase.GetCurrentMethod(), mobjLanguage.Lang("ERRMSG_REST_VARIABLE"))
                    Exit Sub
                Else
                    ' The variable must already exist, because this action does not create one.
                    ' Its name is passed as the error detail.
                    If mobjVariables.VariableExists(mstrRESTSaveTo) = False Then
                        mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorType_VariableNameNotFound, MethodBase.GetCurrentMethod(), mstrRESTSaveTo)
                        Exit Sub
                    End If
                End If
            End If

            'VALIDATE THE STATUS CODE VARIABLE
            If mblnRESTStatusCode Then
                ' The status variable name is translated with mobjCore.TranslateEntireString
                ' rather than the token engine used elsewhere. It is trimmed after translation,
                ' whereas the save-to name is trimmed before.
                mstrRESTStatusCode = mobjCore.TranslateEntireString(mstrRESTStatusCode).Trim
                If mobjVariables.VariableExists(mstrRESTStatusCode) = False Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorType_VariableNameNotFound, MethodBase.GetCurrentMethod, mstrRESTStatusCode)
                    Exit Sub
                End If
            End If


            ' The inner Try covers only the network work. Any exception from here up to the
            ' response read is handled by writing the error text to the save-to target rather than
            ' by the outer Catch.
            Try

                '****************************************************************************************************
                'Code Block:        Decode URL Block
                '****************************************************************************************************

                'GET URL AND TEST IF HTTP OR HTTPS
                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Bef -> Parsing URL")
                If Not mstrURL.ToString.StartsWith("http") Then
                    mstrProtocol = "http://"
                Else
                    mstrProtocol = mstrURL.Substring(0, mstrURL.IndexOf("//")) & "//"
                    mstrURL = mstrURL.Substring(mstrProtocol.Length)
                End If
                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Aft -> Parsing URL")

                'HANDLE ENCODE
                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Bef -> Testing encoding")
                ' Both the opening and the closing marker must be present before the loop starts;
                ' a lone marker leaves the URL untouched.
                If mstrURL.ToString.Contains("{UriEscapeDataString*}") AndAlso mstrURL.ToString.Contains("{*UriEscapeDataString}") = True Then
                    ' The upper bound is fixed once as the number of "{" characters. That is at
                    ' least the number of marker pairs, since each pair has two braces. Each pass
                    ' handles the first remaining pair, and passes after the last pair find no
                    ' marker and do nothing.
                    For intCount As Integer = 1 To mstrURL.Split({"{"c}).Length - 1
                        Dim mstrStartToken As String = "{UriEscapeDataString*}"
                        Dim mstrEndToken As String = "{*UriEscapeDataString}"
                        Dim mintStartToken As Integer = mstrURL.ToString.IndexOf(mstrStartToken)
                        Dim mintEndToken As Integer = mstrURL.ToString.IndexOf(mstrEndToken)
                        Dim mstrValue As String = String.Empty
                        Dim mstrEncodedValue As String = String.Empty
                        If mintStartToken > -1 AndAlso mintEndToken > -1 Then
                            ' Mid is one-based, hence the +1. For "q={UriEscapeDataString*}a
                            ' b{*UriEscapeDataString}" the start marker is at 2 and is 22
                            ' characters long, and the end marker is at 27. Mid therefore takes 3
                            ' characters from position 25, giving "a b". EscapeDataString turns
                            ' that into "a%20b", and the URL becomes "q=a%20b".
                            mstrValue = Mid(mstrURL, mintStartToken + mstrStartToken.Length + 1, (mintEndToken) - (mintStartToken + mstrStartToken.Length))
                            mstrEncodedValue = System.Uri.EscapeDataString(mstrValue)
                            ' Replace swaps every identical marked span at once, so repeated pairs
                            ' around the same text are all escaped in one pass.
                            mstrURL = mstrURL.Replace("{UriEscapeDataString*}" & mstrValue & "{*UriEscapeDataString}", mstrEncodedValue)
                        End If
                        mstrStartToken = Nothing
                        mstrEndToken = Nothing
                        mintStartToken = 0
                        mintEndToken = 0
                        mstrValue = Nothing
                        mstrEncodedValue = Nothing
                    Next
                End If
                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Aft -> Testing encoding")

                '****************************************************************************************************
                'End Code Block:    Decode URL Block
                '****************************************************************************************************


                '****************************************************************************************************
                'Code Block:        Main Request Block
                '****************************************************************************************************
                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Bef -> Starting Request")
                ' The address is rebuilt from the split parts. A scheme that WebRequest.Create
                ' does not support throws here, and the exception goes to the inner Catch.
                mobjHTTPRequest = TryCast(System.Net.WebRequest.Create(mstrProtocol & mstrURL), System.Net.HttpWebRequest)
                ' KeepAlive False sends the request with a close instruction, so the connection is
                ' not kept for reuse after this response.
                mobjHTTPRequest.KeepAlive = False
                ' The verb sent is the enum member's name without its genmRESTMethod_ prefix, so
                ' renaming a member changes what goes on the wire.
                mobjHTTPRequest.Method = menmRESTMethod.ToString.Replace("genmRESTMethod_", "")
                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Aft -> Starting Request")

                'SET ACCEPT
                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Bef -> Setting Accept")
                ' JSON, XML, HTML and text/xml map to fixed media types. Form-urlencoded and
                ' text/plain, like any unmatched value, leave the Accept header unset.
                Select Case menmAccept

                    Case genmRESTAccept.genmRESTAccept_JSON
                        mobjHTTPRequest.Accept = "application/json"

                    Case genmRESTAccept.genmRESTAccept_XML
                        mobjHTTPRequest.Accept = "application/xml"

                    Case genmRESTAccept.genmRESTAccept_HTML
                        mobjHTTPRequest.Accept = "text/html"

                    Case genmRESTAccept.genmRESTAccept_TEXTXML
                        mobjHTTPRequest.Accept = "text/xml"

                    Case genmRESTAccept.genmRESTAccept_Custom
                        ' An empty custom Accept ends the action before any request is sent, since
                        ' creating the request object has not opened a connection yet.
                        If mstrAcceptCustom = "" Then
                            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The custom accept field is empty.")
                            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorType_General, MethodBase.GetCurrentMethod(), mobjLanguage.Lang("ERRMSG_REST_ACCEPT"))
                            Exit Sub
                        Else
                            mobjHTTPRequest.Accept = mstrAcceptCustom
                        End If

                    Case genmRESTAccept.genmRESTAccept_ApplicationsXWWWFormUrlEncoded
                        'DO NOTHING

                    Case genmRESTAccept.genmRESTAccept_TextPlain
                        'DO NOTHING

                End Select
                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Aft -> Setting Accept")

                'SET CONTENT TYPE
                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Bef -> Setting Content Type")
                ' Same mapping as Accept. Form-urlencoded and text/plain leave ContentType unset
                ' even though a body may still be written below.
                Select Case menmContentType

                    Case genmRESTContentType.genmRESTContentType_JSON
                        mobjHTTPRequest.ContentType = "application/json"

                    Case genmRESTContentType.genmRESTContentType_XML
                        mobjHTTPRequest.ContentType = "application/xml"

                    Case genmRESTContentType.genmRESTContentType_HTML
                        mobjHTTPRequest.ContentType = "text/html"

                    Case genmRESTContentType.genmRESTContentType_TEXTXML
                        mobjHTTPRequest.ContentType = "text/xml"

                    Case genmRESTContentType.genmRESTContentType_Custom
                        If mstrContentTypeCustom = "" Then
                            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The custom content type field is empty.")
                            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorType_General, MethodBase.GetCurrentMethod(), mobjLanguage.Lang("ERRMSG_REST_CONTENTTYPE"))
                            Exit Sub
                        Else
                            mobjHTTPRequest.ContentType = mstrContentTypeCustom
                        End If

                    Case genmRESTContentType.genmRESTContentType_ApplicationsXWWWFormUrlEncoded
                        'DO NOTHING

                    Case genmRESTContentType.genmRESTContentType_TextPlain
                        'DO NOTHING

                End Select
                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Aft -> Setting Content Type")

                'GET CREDENTIALS AND ADD TO REQUEST
                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Bef -> Testing credentials")
                ' The credential is looked up by name in mobjProject.Credentials. When
                ' authentication is on, a name that is not found stops the action with
                ' ERRMSG_REST_CREDENTIAL.
                If mblnRESTAuthentication Then

                    If mobjProject.Credentials.ExistsByName(mstrRESTCredential) Then

                        mobjCredential = mobjProject.Credentials.CredentialByName(mstrRESTCredential)
                        Dim mstrUsername As String = mobjCredential.Username
                        mstrUsername = mobjEngine_Tokens.TranslateEntireString(mstrUsername, False, False)
                        ' The stored password is decrypted through mobjCore.Encryption before
                        ' translation. The plain username and password are used only for the
                        ' header and the body placeholders, then both locals are cleared.
                        Dim mstrPassword As String = mobjCore.Encryption.Decrypt(mobjCredential.Password)
                        mstrPassword = mobjEngine_Tokens.TranslateEntireString(mstrPassword, False, False)

                        'ADD CREDENTIALS TO REQUEST
                        If menmRESTAuthenticationType = genmRESTAuthentication.Basic Then
                            ' Basic sends the Base64 of the "username:password" bytes in the
                            ' system default encoding; for "u" and "p" the header is "Basic dTpw".
                            ' Bearer sends the password alone as the token. Any other type adds no
                            ' Authorization header but still fills the body placeholders.
                            mobjHTTPRequest.Headers("Authorization") = "Basic " + Convert.ToBase64String(System.Text.Encoding.[Default].GetBytes(mstrUsername & ":" & mstrPassword))
                        End If
                        If menmRESTAuthenticationType = genmRESTAuthentication.Bearer Then
                            mobjHTTPRequest.Headers("Authorization") = "Bearer " + mstrPassword
                        End If

                        'UPDATE REQUEST BODY WITH CREDENTIALS
                        If mstrRESTBody <> "" Then
                            If mstrRESTBody.Contains("{*RequestUsername*}") Then
                                mstrRESTBody = mstrRESTBody.Replace("{*RequestUsername*}", mstrUsername)
                            End If
                            If mstrRESTBody.Contains("{*RequestPassword*}") Then
                                mstrRESTBody = mstrRESTBody.Replace("{*RequestPassword*}", mstrPassword)
                            End If
                        End If
                        mstrUsername = Nothing
                        mstrPassword = Nothing
                    Else
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The credential was not found.")
                        mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorType_General, MethodBase.GetCurrentMethod(), mobjLanguage.Lang("ERRMSG_REST_CREDENTIAL"))
                        Exit Sub
                    End If
                End If
                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Aft -> Testing credentials")

                'SET THE HEADER KEYS
                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Bef -> Getting Header keys")
                ' Custom headers are numbered from 1 and read while both RESTFIELDNAMEn and
                ' RESTFIELDVALUEn exist. The first gap ends the list, so with pairs 1, 2 and 4
                ' only 1 and 2 are sent.
                Dim mintCount As Integer = 1
                With objAction.ExtProp
                    Do While .PropertyExists("RESTFIELDNAME" & mintCount) AndAlso .PropertyExists("RESTFIELDVALUE" & mintCount)
                        ' WebHeaderCollection.Add throws ArgumentException for headers that
                        ' HttpWebRequest sets through properties, such as Accept or Content-Type,
                        ' and that exception goes to the inner Catch.
                        mobjHTTPRequest.Headers.Add(.Value("RESTFIELDNAME" & mintCount), .Value("RESTFIELDVALUE" & mintCount))
                        mintCount += 1
                    Loop
                End With
                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Aft -> Getting Header keys")

                'SET THE REQUEST BODY
                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Bef -> Getting request body")
                ' Only GET skips the body. Every other verb writes one, so an empty body is still
                ' sent with ContentLength 0.
                If menmRESTMethod <> genmRESTMethod.genmRESTMethod_GET Then

                    'GET THE BASE64 IMAGE FROM URL FILE
                    If mstrRESTBody.Contains("{EncodeBase64*}") AndAlso mstrRESTBody.Contains("{*EncodeBase64}") = True Then
                        For intCount As Integer = 1 To mstrRESTBody.Split({"{"c}).Length - 1
                            Dim mstrStartToken As String = "{EncodeBase64*}"
                            Dim mstrEndToken As String = "{*EncodeBase64}"
                            Dim mintStartToken As Integer = mstrRESTBody.ToString.IndexOf(mstrStartToken)
                            Dim mintEndToken As Integer = mstrRESTBody.ToString.IndexOf(mstrEndToken)
                            Dim mstrImagePath As String = String.Empty
                            Dim mstrBase64Value As String = String.Empty
                            If mintStartToken > -1 AndAlso mintEndToken > -1 Then
                                ' Same one-based Mid arithmetic as the URL block: the path starts
                                ' one past the end of the 15-character start marker.
                                mstrImagePath = Mid(mstrRESTBody, mintStartToken + mstrStartToken.Length + 1, (mintEndToken) - (mintStartToken + mstrStartToken.Length))
                                mstrBase64Value = Convert.ToBase64String(System.IO.File.ReadAllBytes(mstrImagePath))
                                mstrRESTBody = mstrRESTBody.Replace("{EncodeBase64*}" & mstrImagePath & "{*EncodeBase64}", mstrBase64Value)
                            End If
                            mstrStartToken = Nothing
                            mstrEndToken = Nothing
                            mintStartToken = 0
                            mintEndToken = 0
                            mstrImagePath = Nothing
                            mstrBase64Value = Nothing
                        Next
                    End If

                    'GET THE ENCODING
                    mobjEncoding = Nothing
                    ' This maps the choice to a framework Encoding. An unmatched value leaves
                    ' mobjEncoding as Nothing, so GetBytes below throws into the inner Catch.
                    Select Case menmRESTEncoding
                        Case genmRESTEncoding.genmRESTEncoding_Default : mobjEncoding = System.Text.Encoding.Default
                        Case genmRESTEncoding.genmRESTEncoding_ASCII : mobjEncoding = System.Text.Encoding.ASCII
                        Case genmRESTEncoding.genmRESTEncoding_Unicode : mobjEncoding = System.Text.Encoding.Unicode
                        Case genmRESTEncoding.genmRESTEncoding_UTF7 : mobjEncoding = System.Text.Encoding.UTF7
                        Case genmRESTEncoding.genmRESTEncoding_UTF8 : mobjEncoding = System.Text.Encoding.UTF8
                        Case genmRESTEncoding.genmRESTEncoding_UTF32 : mobjEncoding = System.Text.Encoding.UTF32
                        Case genmRESTEncoding.genmRESTEncoding_Custom
                            If mstrRESTEncodingCustom = "" Then
                                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The custom encoding field is empty.")
                                ' This check passes a fixed English message to SetError rather
                                ' than a mobjLanguage entry.
                                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorType_General, MethodBase.GetCurrentMethod(), "The custom encoding field is empty.")
                                Exit Sub
                            Else
                                ' A numeric custom value such as "65001" is taken as a code page,
                                ' and anything else as an encoding name. An unknown one makes
                                ' GetEncoding throw into the inner Catch.
                                If IsNumeric(mstrRESTEncodingCustom) Then
                                    mobjEncoding = System.Text.Encoding.GetEncoding(CInt(mstrRESTEncodingCustom))
                                Else
                                    mobjEncoding = System.Text.Encoding.GetEncoding(mstrRESTEncodingCustom)
                                End If
                            End If
                    End Select
                    Dim byteData As Byte() = mobjEncoding.GetBytes(mstrRESTBody)
                    ' ContentLength has to be set before GetRequestStream, because HttpWebRequest
                    ' refuses the change once the stream is open. It is the byte count, not the
                    ' character count, so a 10-character body in Unicode (UTF-16) gives 20.
                    mobjHTTPRequest.ContentLength = byteData.Length
                    ' Getting the request stream opens the connection. The bytes are written in
                    ' one call and the stream is closed before GetResponse is called.
                    Dim postStream As System.IO.Stream = mobjHTTPRequest.GetRequestStream()
                    postStream.Write(byteData, 0, byteData.Length)
                    postStream.Close()
                    mobjEncoding = Nothing
                    byteData = Nothing
                End If

                'GET RESPONSE
                mobjHttpWebResponse = TryCast(mobjHTTPRequest.GetResponse, System.Net.HttpWebResponse)
                ' The status text is read before the body. If reading the stream then fails, the
                ' inner Catch finds a non-empty status and still stores it.
                mstrStatusCode = ResponseStatusText(mobjHttpWebResponse)
                mobjEncoding = ResponseEncoding(mobjHttpWebResponse)
                ' The reader uses the encoding from ResponseEncoding, but StreamReader still
                ' honours a byte order mark at the start of the stream. Closing the reader and
                ' then the response releases the connection.
                Dim mobjStreamReaderObject As New System.IO.StreamReader(mobjHttpWebResponse.GetResponseStream, mobjEncoding)
                ' ReadToEnd returns the whole body as one string. An empty body gives an empty
                ' string, which is still written out below.
                mstrResponse = mobjStreamReaderObject.ReadToEnd
                mobjStreamReaderObject.Close()
                mobjHttpWebResponse.Close()
                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Aft -> Getting request body")

                '****************************************************************************************************
                'End Code Block:    Main Request Block
                '****************************************************************************************************


            Catch reqErr As System.Exception
                ' Inside a Catch, VB fills Err from the caught exception, so Number and
                ' Description here describe reqErr.
                Dim mintErrNum As Integer = Err.Number
                Dim mstrErrDesc As String = Err.Description
                ' A 4xx or 5xx answer comes as a WebException whose response holds the status; it
                ' is read and the response closed.
                Dim mobjErrResponse As System.Net.HttpWebResponse = TryCast(TryCast(reqErr, System.Net.WebException)?.Response, System.Net.HttpWebResponse)
                If mobjErrResponse IsNot Nothing Then
                    mstrStatusCode = ResponseStatusText(mobjErrResponse)
                    mobjErrResponse.Close()
                End If
                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "err nbr = " & mintErrNum & " err desc = " & mstrErrDesc)
                If menmRESTSaveTo = genmRESTSaveTo.genmRESTSaveTo_FileName Then
                    Dim mobjTextStream As System.IO.StreamWriter
                    ' The error text is appended as one line to the save-to file, or stored in the
                    ' variable. Any other save-to value stores nothing. A failure while writing
                    ' here escapes to the outer Catch.
                    mobjTextStream = My.Computer.FileSystem.OpenTextFileWriter(mstrRESTSaveTo, True)
                    mobjTextStream.WriteLine("err nbr = " & mintErrNum & " err desc = " & mstrErrDesc)
                    mobjTextStream.Close()
                ElseIf menmRESTSaveTo = genmRESTSaveTo.genmRESTSaveTo_Variable Then
                    mobjVariables.SetVariableValue(mstrRESTSaveTo, "err nbr = " & mintErrNum & " err desc = " & mstrErrDesc)
                End If
                ' The status variable is written when Err.Number is 5 or a status was read, from
                ' the response or from the error response. A request that got no answer writes an
                ' empty status.
                If mintErrNum = 5 OrElse mstrStatusCode <> "" Then
                    If mblnRESTStatusCode Then
                        mobjVariables.SetVariableValue(mstrRESTStatusCode, mstrStatusCode)
                    End If
                End If
                ' Leaving here skips the normal status and response writes below, though Finally
                ' still runs.
                Exit Sub
            End Try


            'SET THE STATUS CODE VARIABLE BEFORE DOING ANY OTHER WORK, THIS IS SO WE CAN LOOP THE STATUS CODE
            If mblnRESTStatusCode Then
                ' The status is stored before the response, so if writing the response fails, the
                ' variable already holds the status.
                mobjVariables.SetVariableValue(mstrRESTStatusCode, mstrStatusCode)
            End If


            'SET THE RESULT RESPONSE
            If menmRESTSaveTo = genmRESTSaveTo.genmRESTSaveTo_FileName Then
                Dim mobjTextStream As System.IO.StreamWriter
                mobjTextStream = My.Computer.FileSystem.OpenTextFileWriter(mstrRESTSaveTo, True)
                mobjTextStream.WriteLine(mstrResponse)
                mobjTextStream.Close()
            ElseIf menmRESTSaveTo = genmRESTSaveTo.genmRESTSaveTo_Variable Then
                mobjVariables.SetVariableValue(mstrRESTSaveTo, mstrResponse)
            End If


            '****************************************************************************************************
            'Code Block:        Main Catch
            '****************************************************************************************************
        Catch ex As System.Exception
            ' This logs, prints and sets the action error.
            Dim mintErrNum As Integer = Err.Number
            Dim mstrErrDesc As String = Err.Description
            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), mintErrNum, mstrErrDesc)
            MyPrintErr(MethodBase.GetCurrentMethod(), mintErrNum, mstrErrDesc)
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorType_General, MethodBase.GetCurrentMethod(), mstrErrDesc)
            '****************************************************************************************************
            'End Code Block:    Main Catch
            '****************************************************************************************************
        Finally


            'DESTROY OBJECTS
            mobjCredential = Nothing
            ' Finally also runs after every early Exit Sub above. It only drops references; on the
            ' normal path the reader and the response were already closed.
            mobjHTTPRequest = Nothing
            mobjEncoding = Nothing
            mobjHttpWebResponse = Nothing


        End Try

    End Sub


#End Region


#Region "EXECUTE RESTART SERVICE"

    ''' <summary>
    ''' Execute_RestartService calls mobjWin32Helper.SetServiceState twice, once for Stopped and
    ''' once for Running, with the same timeout settings for both. A failed stop returns before any
    ''' start is tried.
    ''' </summary>
    Public Sub Execute_RestartService(ByRef objAction As FOXProject.CAction)
        Dim mstrServiceName As String
        Dim mblnEnforceTimeout As Boolean = False
        Dim mstrTimeoutSecs As String = String.Empty
        Dim mintTimeoutSecs As Integer = 0
        Dim mstrError As String = String.Empty
        On Error GoTo ErrHandler

        ' The status message is set first and cleared at ExitHandler, which the success path
        ' reaches by falling through and the failure paths reach by GoTo.
        mobjRunSettings.UpdateExecutionStatus("Restarting service...")

        'GET THE SERVICE NAME
        mstrServiceName = objAction.ExtProp.Value("SERVICE")
        mstrServiceName = mobjEngine_Tokens.TranslateEntireString(mstrServiceName, False, False)
        ' ENFORCETIMEOUT is converted implicitly to Boolean. These properties are read without the
        ' PropertyExists checks that Execute_REST uses.
        mblnEnforceTimeout = objAction.ExtProp.Value("ENFORCETIMEOUT")
        If mblnEnforceTimeout Then
            mstrTimeoutSecs = objAction.ExtProp.Value("TIMEOUTSECS")
            mstrTimeoutSecs = mobjEngine_Tokens.TranslateEntireString(mstrTimeoutSecs, False, False)
            ' In a single-line If, both statements after Else belong to the Else, so a non-numeric
            ' timeout sets the seconds to 0 and turns enforcement off. A numeric string converts
            ' as CInt does, so "1.5" becomes 2 and "2.5" also becomes 2.
            If IsNumeric(mstrTimeoutSecs) Then mintTimeoutSecs = mstrTimeoutSecs Else mintTimeoutSecs = 0 : mblnEnforceTimeout = False
        End If
        If Not mobjWin32Helper.SetServiceState(mstrServiceName, System.ServiceProcess.ServiceControllerStatus.Stopped, mstrError, mblnEnforceTimeout, mintTimeoutSecs) Then
            ' Only the exact text "The service could not be found." is reported as a system error;
            ' every other message from SetServiceState is reported as a general error.
            If mstrError = "The service could not be found." Then
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorType_SystemError, MethodBase.GetCurrentMethod(), mstrError)
            Else
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorType_General, MethodBase.GetCurrentMethod(), mstrError)
            End If
            GoTo ExitHandler
        End If
        If Not mobjWin32Helper.SetServiceState(mstrServiceName, System.ServiceProcess.ServiceControllerStatus.Running, mstrError, mblnEnforceTimeout, mintTimeoutSecs) Then
            If mstrError = "The service could not be found." Then
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorType_SystemError, MethodBase.GetCurrentMethod(), mstrError)
            Else
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmActionErrorType_General, MethodBase.GetCurrentMethod(), mstrError)
            End If
            GoTo ExitHandler
        End If

' On Error Resume Next here keeps a failure while clearing the status from jumping back into
' ErrHandler.
ExitHandler:
        On Error Resume Next
        mobjRunSettings.UpdateExecutionStatus("")
        Exit Sub

ErrHandler:
        ' The handler traces and prints the error, then Resume Next continues with the statement
        ' after the one that failed, so the remaining steps still run.
        Dim mintErrNum As Integer = Err.Number
        Dim mstrErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), mintErrNum, mstrErrDesc)
        MyPrintErr(MethodBase.GetCurrentMethod(), mintErrNum, mstrErrDesc)
        Resume Next
    End Sub
#End Region


End Class
