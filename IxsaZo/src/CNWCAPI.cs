using FOXDiag;
using FOXEnum;
using System;
using System.IO;
using RestSharp;
using System.Reflection;
using System.Threading;
using Newtonsoft.Json.Linq;

namespace IxsaZo
{
    public class CNWCAPI : IDisposable
    {
        // The base URL comes from the environment variable IXSAZO_API_URL when it is set.
        private static   string strAPIURL { get { string strSetting = Environment.GetEnvironmentVariable("IXSAZO_API_URL"); return String.IsNullOrEmpty(strSetting) ? "https://us.nintex.io" : strSetting.TrimEnd('/'); } }
        private          CDiag  mobjDiag;
        /// <summary>
        /// Client, request and last response are shared by every call and replaced by each new one,
        /// so after a call they hold that call's objects until the next call or Dispose.
        /// </summary>
        private          RestClient mobjClient;
        private          RestRequest mobjRequest;
        private          IRestResponse mobjResponse;

        /// <summary>
        /// Optional tracer; every method checks it for null and IsTraceOn before writing, so
        /// leaving it unset only silences tracing.
        /// </summary>
        public CDiag Diag { get => mobjDiag; set => mobjDiag = value; }

        public CNWCAPI()
        {
            try {
                // ServicePointManager is process-wide, so creating one instance forces TLS 1.2 for
                // all later ServicePointManager-based connections in the process.
                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12;
            } catch (Exception ex) {
                if (mobjDiag != null && mobjDiag.IsTraceOn) {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, -1);
                }
            }
        }

        /// <summary>
        /// Guards Dispose(bool) so the cleanup and its trace lines run once even if Dispose is
        /// called again or the finalizer runs later.
        /// </summary>
        private bool mblnDisposedValue;

        /// <summary>
        /// The flag says whether the call came from Dispose() (true) or the finalizer (false); both
        /// paths drop the same references, and only the trace text differs.
        /// </summary>
        protected virtual void Dispose(bool blnDisposing)
        {
            int intThreadID = Thread.CurrentThread.ManagedThreadId;
            try {
                if (!mblnDisposedValue) {
                    if (mobjDiag != null && mobjDiag.IsTraceOn) {
                        mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, intThreadID);
                        if (blnDisposing) {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "blnDisposing = True -> Explicitly called programmatically", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                        } else {
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "blnDisposing = False -> Called by Garbage Collection via Finalize() method", 0, 0, false, genmTraceLineColor.Black, true, false, intThreadID);
                        }
                    }
                    // These objects hold no unmanaged handles of their own here, so releasing them
                    // is just dropping the references.
                    mobjClient = null;
                    mobjRequest = null;
                    mobjResponse = null;
                    if (mobjDiag != null && mobjDiag.IsTraceOn) {
                        // The exit trace is written before the tracer reference is cleared,
                        // because after the next line nothing can be traced from this instance.
                        mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, intThreadID);
                    }
                    mobjDiag = null;
                }
                // Set outside the if, so a repeated call leaves it true without repeating the
                // cleanup.
                mblnDisposedValue = true;
            } catch (Exception ex) {
                if (mobjDiag != null && mobjDiag.IsTraceOn) {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadID);
                }
            }
        }

        /// <summary>
        /// Runs the full cleanup and then removes the object from the finalization queue, since the
        /// finalizer would only repeat the same work.
        /// </summary>
        public void Dispose()
        {
            int intThreadID = Thread.CurrentThread.ManagedThreadId;
            try {
                Dispose(true);
                GC.SuppressFinalize(this);
            } catch (Exception ex) {
                if (mobjDiag != null && mobjDiag.IsTraceOn) {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadID);
                }
            }
        }

        /// <summary>
        /// Runs only if Dispose() was never called, because Dispose() suppresses finalization.
        /// </summary>
        ~CNWCAPI()
        {
            int intThreadID = Thread.CurrentThread.ManagedThreadId;
            try {
                Dispose(false);
            } catch (Exception ex) {
                if (mobjDiag != null && mobjDiag.IsTraceOn) {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadID);
                }
            }
        }

        /// <summary>
        /// Returns true with the raw JSON body on a successful status. On a failure status it
        /// re-parses the error body and returns it reformatted by JObject.ToString, with false. If
        /// that body is not JSON, Parse throws, the catch traces it, strResponse keeps its incoming
        /// value and the result is false.
        /// </summary>
        public Boolean GetPublishedWorkflows(String strAccessToken, ref String strResponse)
        {
            int     intThreadID = Thread.CurrentThread.ManagedThreadId;
            Boolean blnReturn = false;
            // One request asks for up to 1000 designs, oldest modification first; no further pages
            // are requested.
            String  strURL = strAPIURL + "/workflows/v1/designs/published?limit=1000&sortBy=lastModified&sortOrder=asc";
            try {
                if (mobjDiag != null && mobjDiag.IsTraceOn) {
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, intThreadID);
                }
                mobjClient = new RestClient(strURL);
                mobjRequest = new RestRequest(Method.GET);
                mobjRequest.AddHeader("accept", "application/json");
                mobjRequest.AddHeader("authorization", "Bearer " + strAccessToken);
                mobjResponse = mobjClient.Execute(mobjRequest);
                if (mobjResponse.IsSuccessful) {
                    blnReturn = true;
                    strResponse = mobjResponse.Content;
                } else {
                    JObject objRootObject = JObject.Parse(mobjResponse.Content);
                    strResponse = objRootObject.ToString();
                }
            } catch (Exception ex) {
                if (mobjDiag != null && mobjDiag.IsTraceOn) {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadID);
                }
            } finally {
                if (mobjDiag != null && mobjDiag.IsTraceOn) {
                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, intThreadID);
                }
            }
            return blnReturn;
        }

        /// <summary>
        /// The same success and failure handling as GetPublishedWorkflows, for a single design
        /// addressed by appending the ID to the designs path.
        /// </summary>
        public Boolean GetWorkflowDesign(String strWorkflowID, String strAccessToken, ref String strResponse)
        {
            int     intThreadID = Thread.CurrentThread.ManagedThreadId;
            Boolean blnReturn = false;
            String  strURL = strAPIURL + "/workflows/v1/designs/";
            try {
                if (mobjDiag != null && mobjDiag.IsTraceOn) {
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, intThreadID);
                }
                // The ID is appended as given, without encoding, so an ID of "abc" gives
                // ".../designs/abc".
                strURL += strWorkflowID;
                mobjClient = new RestClient(strURL);
                mobjRequest = new RestRequest(Method.GET);
                mobjRequest.AddHeader("accept", "application/json");
                mobjRequest.AddHeader("authorization", "Bearer " + strAccessToken);
                mobjResponse = mobjClient.Execute(mobjRequest);
                if (mobjResponse.IsSuccessful) {
                    blnReturn = true;
                    strResponse = mobjResponse.Content;
                } else {
                    JObject objRootObject = JObject.Parse(mobjResponse.Content);
                    strResponse = objRootObject.ToString();
                }
            } catch (Exception ex) {
                if (mobjDiag != null && mobjDiag.IsTraceOn) {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadID);
                }
            } finally {
                if (mobjDiag != null && mobjDiag.IsTraceOn) {
                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, intThreadID);
                }
            }
            return blnReturn;
        }

        /// <summary>
        /// On success strResponse receives only the new instance's "id" from the response JSON; on
        /// a failure status it receives the raw body unchanged.
        /// </summary>
        public Boolean StartWorkflow(
            String strWorkflowID,
            String strAccessToken,
            String strInstanceToken,
            String strStartData,
            ref String strResponse)
        {
            int     intThreadID = Thread.CurrentThread.ManagedThreadId;
            Boolean blnReturn = false;
            String  strURL = strAPIURL + "/workflows/v1/designs/~#1/instances";
            try {
                if (mobjDiag != null && mobjDiag.IsTraceOn) {
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, intThreadID);
                }
                // The "~#1" placeholder marks where the workflow ID goes in the path.
                strURL = strURL.Replace("~#1", strWorkflowID);
                // A token from an earlier UploadFile is passed as a query parameter; a null, empty
                // or blank token omits it.
                if (!String.IsNullOrWhiteSpace(strInstanceToken)) {
                    strURL += "?instanceToken=" + strInstanceToken;
                }
                mobjClient = new RestClient(strURL);
                mobjRequest = new RestRequest(Method.POST);
                mobjRequest.AddHeader("authorization", "Bearer " + strAccessToken);
                mobjRequest.AddHeader("content-type", "application/json");
                // The start data is sent verbatim as the JSON body, so the caller must supply
                // already-serialized JSON.
                mobjRequest.AddParameter("application/json", strStartData, ParameterType.RequestBody);
                mobjResponse = mobjClient.Execute(mobjRequest);
                if (mobjResponse.IsSuccessful) {
                    JObject objRootObject = JObject.Parse(mobjResponse.Content);
                    strResponse = objRootObject["id"].ToString();
                    // Set only after the id has been read, so a body without a readable "id" ends
                    // in the catch with false.
                    blnReturn = true;
                } else {
                    strResponse = mobjResponse.Content;
                }
            } catch (Exception ex) {
                if (mobjDiag != null && mobjDiag.IsTraceOn) {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadID);
                }
            } finally {
                if (mobjDiag != null && mobjDiag.IsTraceOn) {
                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, intThreadID);
                }
            }
            return blnReturn;
        }

        /// <summary>
        /// Sends one local file as multipart form data. On success strResponse receives
        /// urls.fileUrl, and an empty instance token is filled from urls.startUrl so later uploads
        /// and StartWorkflow can target the same instance.
        /// </summary>
        public Boolean UploadFile
            (String strWorkflowID,
            String strAccessToken,
            ref String strInstanceToken,
            String strFilePath,
            ref String strResponse)
        {
            int intThreadID = Thread.CurrentThread.ManagedThreadId;
            Boolean blnReturn = false;
            String strURL = strAPIURL + "/workflows/v1/designs/~#1/instances/files";
            try {
                if (mobjDiag != null && mobjDiag.IsTraceOn) {
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, intThreadID);
                }
                strURL = strURL.Replace("~#1",strWorkflowID);
                if (!String.IsNullOrWhiteSpace(strInstanceToken)) {
                    strURL += "?instanceToken=" + strInstanceToken;
                }
                mobjClient = new RestClient(strURL);
                mobjRequest = new RestRequest(Method.POST);
                mobjRequest.AddHeader("authorization", "Bearer " + strAccessToken);
                mobjRequest.AddHeader("content-type", "multipart/form-data");
                // Only the file name, not the directory, is sent, so "C:\\docs\\a.pdf" gives
                // "a.pdf".
                mobjRequest.AddParameter("File-Name", Path.GetFileName(strFilePath) );
                // The file is read from disk when the request is executed; a missing path surfaces
                // there or here, and either way ends in the catch with false.
                mobjRequest.AddFile("File", strFilePath);
                mobjResponse = mobjClient.Execute(mobjRequest);
                if (mobjResponse.IsSuccessful) {
                    JObject objRootObject = JObject.Parse(mobjResponse.Content);
                    strResponse = objRootObject["urls"]["fileUrl"].ToString();
                    // A token supplied by the caller is kept as is; only an empty one is replaced.
                    if (String.IsNullOrWhiteSpace(strInstanceToken)) {
                        strInstanceToken = objRootObject["urls"]["startUrl"].ToString();
                        strInstanceToken = strInstanceToken.Substring(
                            strInstanceToken.IndexOf("=") + 1);
                    }
                    blnReturn = true;
                } else {
                    strResponse = mobjResponse.Content;
                }
            } catch (Exception ex) {
                if (mobjDiag != null && mobjDiag.IsTraceOn) {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadID);
                }
            } finally {
                if (mobjDiag != null && mobjDiag.IsTraceOn) {
                    mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, intThreadID);
                }
            }
            return blnReturn;
        }

    }
}
