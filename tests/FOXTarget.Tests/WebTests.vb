Imports System.Net
Imports FOXEnum

Public Class WebTests
    <Fact>
    Public Sub REST_GetSavesTheResponseAndStatusToVariables()
        Dim objSession = NewSession()
        Dim intPort As Integer = New Random().Next(20000, 40000)
        Dim strRequest As String = ""
        Using objListener As New HttpListener
            objListener.Prefixes.Add("http://127.0.0.1:" & intPort & "/")
            objListener.Start()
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

            objSession.Target.Target_None.Execute_REST(NewAction("RESTURL", "http://127.0.0.1:" & intPort & "/items/[%Id]",
                "RESTMETHOD", genmRESTMethod.genmRESTMethod_GET, "RESTSAVETO", genmRESTSaveTo.genmRESTSaveTo_Variable, "RESTSAVETOSTRING", "Body",
                "RESTSTATUSCODE", True, "RESTSTATUSCODESTRING", "Status"))
            objServe.Wait(5000)
        End Using

        Assert.Equal("GET /items/7", strRequest)
        Assert.Equal("{""id"":7}", Value(objSession, "Body"))
        Assert.Equal("200: OK", Value(objSession, "Status"))
    End Sub
End Class
