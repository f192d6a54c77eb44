Imports System.Net
Imports FOXEnum

Public Class WebTests
    <Fact>
    Public Sub REST_GetSavesTheResponseAndStatusToVariables()
        Dim objSession = NewSession()
        ' Picks a port from 20000 to 39999 for a local listener that answers the single request
        ' made below.
        Dim intPort As Integer = New Random().Next(20000, 40000)
        Dim strRequest As String = ""
        Using objListener As New HttpListener
            objListener.Prefixes.Add("http://127.0.0.1:" & intPort & "/")
            objListener.Start()
            ' Serves one request on a worker task: records the method and path, then replies with
            ' a small JSON body, while Execute_REST runs on the test thread.
            Dim objServe = Threading.Tasks.Task.Run(Sub()
                                                        Dim objContext = objListener.GetContext()
                                                        strRequest = objContext.Request.HttpMethod & " " & objContext.Request.Url.PathAndQuery
                                                        Dim abytBody = Text.Encoding.ASCII.GetBytes("{""id"":7}")
                                                        objContext.Response.ContentType = "application/json"
                                                        objContext.Response.OutputStream.Write(abytBody, 0, abytBody.Length)
                                                        objContext.Response.Close()
                                                    End Sub)
            AddVariable(objSession, "Id", "7")
            AddVariable(objSession, "Body")
            AddVariable(objSession, "Status")

            ' The Id token makes the path /items/7; the response body goes to Body and the status,
            ' as code and description, to Status.
            objSession.Target.Target_None.Execute_REST(NewAction("RESTURL", "http://127.0.0.1:" & intPort & "/items/[%Id]",
                "RESTMETHOD", genmRESTMethod.genmRESTMethod_GET, "RESTSAVETO", genmRESTSaveTo.genmRESTSaveTo_Variable, "RESTSAVETOSTRING", "Body",
                "RESTSTATUSCODE", True, "RESTSTATUSCODESTRING", "Status"))
            ' Waits at most 5 seconds for the server task before the listener is disposed, so a
            ' request that never arrives cannot hang the test.
            objServe.Wait(5000)
        End Using

        Assert.Equal("GET /items/7", strRequest)
        Assert.Equal("{""id"":7}", Value(objSession, "Body"))
        Assert.Equal("200: OK", Value(objSession, "Status"))
    End Sub

    <Fact>
    Public Sub SOAP_AndREST_ARefusedRequestSavesItsStatus_ASchemeInTheQueryStays()
        Dim objSession = NewSession()
        AddVariable(objSession, "Body")
        AddVariable(objSession, "Status")
        Dim lstStatus As New List(Of String)

        ' Both requests get a 404; the query holds a full URL with its own scheme, which must
        ' reach the server unchanged.
        Dim lstUrls = Serve(404, "text/plain", "missing", Sub(strRoot)
                                                              objSession.Target.Target_None.Execute_SOAP(SOAPAction(strRoot & "items?back=http://host/"))
                                                              lstStatus.Add(Value(objSession, "Status"))
                                                              objSession.Target.Target_None.Execute_REST(RESTAction(strRoot & "items?back=http://host/"))
                                                              lstStatus.Add(Value(objSession, "Status"))
                                                          End Sub)

        Assert.Equal({"/items?back=http://host/", "/items?back=http://host/"}, lstUrls)
        ' A refused request still saves its status as "404: Not Found" for both SOAP and REST.
        Assert.Equal({"404: Not Found", "404: Not Found"}, lstStatus)
    End Sub

    <Fact>
    Public Sub SOAP_AndREST_DecodeTheResponseInItsDeclaredCharset()
        Dim objSession = NewSession()
        AddVariable(objSession, "Body")
        AddVariable(objSession, "Status")
        ' The body holds a non-ASCII character that takes two bytes in UTF-8, so a client that
        ' ignored the declared charset would read a different string.
        Dim strBody As String = "{""name"":""caf" & ChrW(233) & """}"
        Dim lstBodies As New List(Of String)

        Serve(200, "application/json; charset=utf-8", strBody, Sub(strRoot)
                                                                    objSession.Target.Target_None.Execute_SOAP(SOAPAction(strRoot & "items"))
                                                                    lstBodies.Add(Value(objSession, "Body"))
                                                                    objSession.Target.Target_None.Execute_REST(RESTAction(strRoot & "items"))
                                                                    lstBodies.Add(Value(objSession, "Body"))
                                                                End Sub)

        Assert.Equal({strBody, strBody}, lstBodies)
    End Sub

    <Fact>
    Public Sub SOAP_AndREST_SendTheBodyInTheChosenEncoding()
        Dim objSession = NewSession()
        AddVariable(objSession, "Body")
        AddVariable(objSession, "Status")
        Dim strBody As String = "name=caf" & ChrW(233)
        ' Both actions start from the shared helpers and then get a request body and UTF-8
        ' encoding; their URLs are filled in only once Serve has chosen a port.
        Dim objSOAP = SOAPAction("")
        objSOAP.ExtProp.SetValue("SOAPREQUEST", strBody)
        objSOAP.ExtProp.SetValue("SOAPENCODING", genmSOAPEncoding.genmSOAPEncodingUTF8)
        ' FOXEnum names only GET; any other method value sends the body.
        Dim objREST = RESTAction("")
        objREST.ExtProp.SetValue("RESTMETHOD", CType(1, genmRESTMethod))
        objREST.ExtProp.SetValue("RESTBODY", strBody)
        objREST.ExtProp.SetValue("RESTENCODING", genmRESTEncoding.genmRESTEncoding_UTF8)

        Serve(200, "text/plain", "ok", Sub(strRoot)
                                           objSOAP.ExtProp.SetValue("SOAPURL", strRoot & "items")
                                           objSession.Target.Target_None.Execute_SOAP(objSOAP)
                                           objREST.ExtProp.SetValue("RESTURL", strRoot & "items")
                                           objSession.Target.Target_None.Execute_REST(objREST)
                                       End Sub)

        ' The server reads each body as UTF-8, so the non-ASCII character survives only if both
        ' clients encoded with UTF-8; the SOAP body comes first because it is sent first.
        Assert.Equal({strBody, strBody}, mlstRequestBodies)
    End Sub

    ''' <summary>
    ''' Filled by the server task in Serve, in request order, and read by the tests once Serve has
    ''' returned.
    ''' </summary>
    Private ReadOnly mlstRequestBodies As New List(Of String)

    ''' <summary>Answers the two requests that objRun makes below the root URL it is given; returns their raw URLs and keeps their bodies, read as UTF-8, in mlstRequestBodies.</summary>
    Private Function Serve(intStatus As Integer, strContentType As String, strBody As String, objRun As Action(Of String)) As List(Of String)
        Dim lstUrls As New List(Of String)
        ' The root URL ends in a slash, so callers append relative paths such as items.
        Dim strRoot As String = "http://127.0.0.1:" & New Random().Next(20000, 40000) & "/"
        Using objListener As New HttpListener
            objListener.Prefixes.Add(strRoot)
            objListener.Start()
            Dim objServe = Threading.Tasks.Task.Run(Sub()
                                                        ' Exactly two requests are answered, matching the
                                                        ' SOAP-then-REST pair each test makes through
                                                        ' objRun.
                                                        For intCnt As Integer = 1 To 2
                                                            Dim objContext = objListener.GetContext()
                                                            ' RawUrl keeps the path and query as sent, which the
                                                            ' scheme-in-query test compares.
                                                            lstUrls.Add(objContext.Request.RawUrl)
                                                            mlstRequestBodies.Add(New IO.StreamReader(objContext.Request.InputStream, Text.Encoding.UTF8).ReadToEnd)
                                                            Dim abytBody = Text.Encoding.UTF8.GetBytes(strBody)
                                                            objContext.Response.StatusCode = intStatus
                                                            objContext.Response.ContentType = strContentType
                                                            objContext.Response.OutputStream.Write(abytBody, 0, abytBody.Length)
                                                            objContext.Response.Close()
                                                        Next
                                                    End Sub)
            ' objRun makes its requests while the server task waits on GetContext; the wait below
            ' gives that task up to 5 seconds to finish.
            objRun(strRoot)
            objServe.Wait(5000)
        End Using
        Return lstUrls
    End Function

    Private Function SOAPAction(strUrl As String) As FOXProject.CAction
        ' Sends JSON and asks for JSON back, saving the body to Body and the status to Status.
        Return NewAction("SOAPURL", strUrl, "SOAPSAVETO", genmSOAPSaveTo.genmSOAPSaveToVariable, "SOAPSAVETOSTRING", "Body",
            "SOAPSTATUSCODE", True, "SOAPSTATUSCODESTRING", "Status", "SOAPACCEPT", genmSOAPAccept.genmSOAPAcceptJSON,
            "SOAPCONTENTTYPE", genmSOAPContentType.genmSOAPContentTypeJSON)
    End Function

    Private Function RESTAction(strUrl As String) As FOXProject.CAction
        ' A GET that saves to the same Body and Status variables as the SOAP helper, so each test
        ' reads them after either call.
        Return NewAction("RESTURL", strUrl, "RESTMETHOD", genmRESTMethod.genmRESTMethod_GET, "RESTSAVETO", genmRESTSaveTo.genmRESTSaveTo_Variable,
            "RESTSAVETOSTRING", "Body", "RESTSTATUSCODE", True, "RESTSTATUSCODESTRING", "Status")
    End Function
End Class
