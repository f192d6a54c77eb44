// STAND-IN for the workflow cloud REST API that IxsaZo.CNWCAPI calls. A small HTTP server on 127.0.0.1
// doing the four calls on its own data: list the published designs, read a design's start form, upload a
// file for an instance, start an instance. It knows one access token and a few designs of its own.
// Run: mono WorkflowCloud.exe [port] [token]  (defaults 8931 and "local-token"), then point the code at
// it with IXSAZO_API_URL=http://127.0.0.1:<port>.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Newtonsoft.Json.Linq;

namespace WorkflowCloud
{
    /// <summary>
    /// Requests are served one at a time on a single background thread, which Start launches after
    /// the constructor has registered the listener prefix. Dispose stops the listener, so the
    /// pending GetContext throws and Serve returns. Handle serves stored files under /files/ before
    /// any token check. Every other path needs the bearer token and is routed by one regex, whose
    /// groups separate a design read, a file upload and an instance start. An upload stores its
    /// bytes under a random path and returns a start URL carrying the instance token, which
    /// StartInstance then records on the new CWorkflowInstance.
    /// </summary>
    public class CWorkflowInstance
    {
        public string ID;
        public string DesignID;
        public string InstanceToken;
        public JObject StartData;
    }

    public class CWorkflowCloudServer : IDisposable
    {
        private readonly HttpListener mobjListener = new HttpListener();
        private readonly string mstrToken;
        private readonly Dictionary<string, JObject> mdicDesigns = new Dictionary<string, JObject>();
        private readonly Dictionary<string, byte[]> mdicFiles = new Dictionary<string, byte[]>();
        private Thread mobjThread;

        public readonly List<CWorkflowInstance> Instances = new List<CWorkflowInstance>();
        public string BaseUrl { get; private set; }

        public CWorkflowCloudServer(int intPort, string strToken = "local-token")
        {
            mstrToken = strToken;
            BaseUrl = "http://127.0.0.1:" + intPort;
            AddDesign("wf-onboard", "Onboard customer", new JArray(
                Field("se_name", "Text", "Customer name"), Field("se_start", "DateTime", "Start date"),
                Field("se_contract", "File", "Contract")));
            AddDesign("wf-invoice", "Approve invoice", new JArray(
                Field("se_amount", "Decimal", "Amount"), Field("se_urgent", "Boolean", "Urgent")));
            mobjListener.Prefixes.Add(BaseUrl + "/");
        }

        private static JObject Field(string strName, string strType, string strLabel)
        {
            return new JObject(new JProperty("name", strName), new JProperty("type", strType), new JProperty("label", strLabel));
        }

        private void AddDesign(string strID, string strName, JArray aryStartData)
        {
            mdicDesigns[strID] = new JObject(new JProperty("id", strID), new JProperty("name", strName),
                new JProperty("lastModified", "2026-01-01T00:00:00Z"),
                new JProperty("workflow", new JObject(new JProperty("startData", aryStartData))));
        }

        public void Start()
        {
            mobjListener.Start();
            mobjThread = new Thread(Serve) { IsBackground = true };
            mobjThread.Start();
        }

        public void Dispose()
        {
            try { mobjListener.Stop(); mobjListener.Close(); } catch (Exception) { }
        }

        private void Serve()
        {
            while (mobjListener.IsListening) {
                HttpListenerContext objContext;
                try { objContext = mobjListener.GetContext(); } catch (Exception) { return; }
                try { Handle(objContext); } catch (Exception ex) { Reply(objContext, 500, Message(ex.Message)); }
            }
        }

        private static JObject Message(string strText)
        {
            return new JObject(new JProperty("message", strText));
        }

        private void Handle(HttpListenerContext objContext)
        {
            HttpListenerRequest objRequest = objContext.Request;
            string strPath = objRequest.Url.AbsolutePath.TrimEnd('/');
            string strToken = objRequest.QueryString["instanceToken"];
            if (objRequest.HttpMethod == "GET" && strPath.StartsWith("/files/") && mdicFiles.ContainsKey(strPath)) {
                Reply(objContext, 200, mdicFiles[strPath], "application/octet-stream");
                return;
            }
            if ((objRequest.Headers["Authorization"] ?? "") != "Bearer " + mstrToken) {
                Reply(objContext, 401, Message("Invalid or missing access token."));
                return;
            }
            Match objMatch = Regex.Match(strPath, @"^/workflows/v1/designs/([^/]+)(/instances(/files)?)?$");
            if (objRequest.HttpMethod == "GET" && strPath == "/workflows/v1/designs/published") {
                Reply(objContext, 200, new JObject(new JProperty("workflows", new JArray(mdicDesigns.Values.Select(d =>
                    new JObject(new JProperty("id", d["id"]), new JProperty("name", d["name"]), new JProperty("lastModified", d["lastModified"])))))));
            } else if (!objMatch.Success) {
                Reply(objContext, 404, Message("Not found."));
            } else if (!mdicDesigns.ContainsKey(objMatch.Groups[1].Value)) {
                Reply(objContext, 404, Message("Workflow design '" + objMatch.Groups[1].Value + "' not found."));
            } else if (objRequest.HttpMethod == "GET" && !objMatch.Groups[2].Success) {
                Reply(objContext, 200, mdicDesigns[objMatch.Groups[1].Value]);
            } else if (objRequest.HttpMethod == "POST" && objMatch.Groups[3].Success) {
                UploadFile(objContext, objMatch.Groups[1].Value, strToken);
            } else if (objRequest.HttpMethod == "POST" && objMatch.Groups[2].Success) {
                StartInstance(objContext, objMatch.Groups[1].Value, strToken);
            } else {
                Reply(objContext, 405, Message("Method not allowed."));
            }
        }

        private void StartInstance(HttpListenerContext objContext, string strDesignID, string strToken)
        {
            JObject objBody;
            using (StreamReader objReader = new StreamReader(objContext.Request.InputStream, Encoding.UTF8)) {
                try { objBody = JObject.Parse(objReader.ReadToEnd()); } catch (Exception) { objBody = null; }
            }
            if (objBody == null) {
                Reply(objContext, 400, Message("The start data is not a JSON object."));
                return;
            }
            foreach (JToken objField in mdicDesigns[strDesignID]["workflow"]["startData"]) {
                if (objBody[(string)objField["name"]] == null && (objBody["startData"] as JObject)?[(string)objField["name"]] == null) {
                    Reply(objContext, 400, Message("Start data field '" + objField["name"] + "' is missing."));
                    return;
                }
            }
            CWorkflowInstance objInstance = new CWorkflowInstance { ID = Guid.NewGuid().ToString(), DesignID = strDesignID, InstanceToken = strToken, StartData = objBody };
            lock (Instances) Instances.Add(objInstance);
            Reply(objContext, 201, new JObject(new JProperty("id", objInstance.ID)));
        }

        private void UploadFile(HttpListenerContext objContext, string strDesignID, string strToken)
        {
            byte[] aryBody;
            using (MemoryStream objStream = new MemoryStream()) {
                objContext.Request.InputStream.CopyTo(objStream);
                aryBody = objStream.ToArray();
            }
            string strName;
            byte[] aryFile;
            if (!ReadMultipart(aryBody, out strName, out aryFile)) {
                Reply(objContext, 400, Message("No file part named 'File' in the request."));
                return;
            }
            if (String.IsNullOrEmpty(strToken)) strToken = Guid.NewGuid().ToString("N");
            string strFilePath = "/files/" + Guid.NewGuid().ToString("N") + "/" + Uri.EscapeDataString(strName);
            lock (mdicFiles) mdicFiles[strFilePath] = aryFile;
            Reply(objContext, 200, new JObject(new JProperty("urls", new JObject(
                new JProperty("fileUrl", BaseUrl + strFilePath),
                new JProperty("startUrl", BaseUrl + "/workflows/v1/designs/" + strDesignID + "/instances?instanceToken=" + strToken)))));
        }

        /// <summary>Finds the form field File-Name and the file part File; the boundary is the body's first line.</summary>
        private static bool ReadMultipart(byte[] aryBody, out string strName, out byte[] aryFile)
        {
            strName = null;
            aryFile = null;
            string strBody = Encoding.GetEncoding(28591).GetString(aryBody);
            int intEnd = strBody.IndexOf("\r\n", StringComparison.Ordinal);
            if (!strBody.StartsWith("--") || intEnd < 0) return false;
            string strBoundary = strBody.Substring(0, intEnd);
            foreach (string strPart in strBody.Split(new[] { strBoundary }, StringSplitOptions.RemoveEmptyEntries)) {
                int intHeadEnd = strPart.IndexOf("\r\n\r\n", StringComparison.Ordinal);
                if (intHeadEnd < 0) continue;
                string strHead = strPart.Substring(0, intHeadEnd);
                string strValue = strPart.Substring(intHeadEnd + 4);
                if (strValue.EndsWith("\r\n")) strValue = strValue.Substring(0, strValue.Length - 2);
                Match objName = Regex.Match(strHead, "name=\"([^\"]*)\"");
                if (!objName.Success) continue;
                if (objName.Groups[1].Value == "File") {
                    aryFile = Encoding.GetEncoding(28591).GetBytes(strValue);
                    Match objFileName = Regex.Match(strHead, "filename=\"([^\"]*)\"");
                    if (strName == null && objFileName.Success) strName = objFileName.Groups[1].Value;
                } else if (objName.Groups[1].Value == "File-Name") {
                    strName = Encoding.UTF8.GetString(Encoding.GetEncoding(28591).GetBytes(strValue));
                }
            }
            if (strName == null) strName = "file";
            return aryFile != null;
        }

        private static void Reply(HttpListenerContext objContext, int intStatus, JObject objBody)
        {
            Reply(objContext, intStatus, Encoding.UTF8.GetBytes(objBody.ToString()), "application/json");
        }

        private static void Reply(HttpListenerContext objContext, int intStatus, byte[] aryBody, string strType)
        {
            objContext.Response.StatusCode = intStatus;
            objContext.Response.ContentType = strType;
            objContext.Response.ContentLength64 = aryBody.Length;
            objContext.Response.OutputStream.Write(aryBody, 0, aryBody.Length);
            objContext.Response.OutputStream.Close();
        }

        public static void Main(string[] args)
        {
            int intPort = args.Length > 0 ? int.Parse(args[0]) : 8931;
            using (CWorkflowCloudServer objServer = new CWorkflowCloudServer(intPort, args.Length > 1 ? args[1] : "local-token")) {
                objServer.Start();
                Console.WriteLine("Workflow cloud stand-in on " + objServer.BaseUrl);
                Thread.Sleep(Timeout.Infinite);
            }
        }
    }
}
