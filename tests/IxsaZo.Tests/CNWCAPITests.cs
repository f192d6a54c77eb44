/*
 * Tests the workflow API client against an in-process workflow cloud server. xUnit builds a new
 * instance of this class for each test, so every test gets its own server on a free loopback port
 * and disposes it afterwards. The server's base URL is published in IXSAZO_API_URL before any
 * client is created. One test walks through design, upload and start; the other sends a wrong
 * token.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using Newtonsoft.Json.Linq;
using WorkflowCloud;
using Xunit;

namespace IxsaZo.Tests
{
    public class CNWCAPITests : IDisposable
    {
        private readonly CWorkflowCloudServer mobjServer;

        public CNWCAPITests()
        {
            // Port 0 makes the OS choose a free port. The listener is stopped straight away so the
            // server can bind that same port.
            TcpListener objFree = new TcpListener(IPAddress.Loopback, 0);
            objFree.Start();
            int intPort = ((IPEndPoint)objFree.LocalEndpoint).Port;
            objFree.Stop();
            // "tok-1" is the token the tests use as valid; the refusal test relies on any other
            // token being rejected.
            mobjServer = new CWorkflowCloudServer(intPort, "tok-1");
            mobjServer.Start();
            Environment.SetEnvironmentVariable("IXSAZO_API_URL", mobjServer.BaseUrl);
        }

        public void Dispose()
        {
            mobjServer.Dispose();
        }

        [Fact]
        public void WorkflowStartsWithAnUploadedFile()
        {
            CNWCAPI objAPI = new CNWCAPI();
            string strDesign = "", strFileUrl = "", strToken = "", strInstance = "";
            Assert.True(objAPI.GetWorkflowDesign("wf-onboard", "tok-1", ref strDesign));
            // The third start field of the design is expected to be the file field.
            Assert.Equal("File", (string)JObject.Parse(strDesign)["workflow"]["startData"][2]["type"]);

            string strFile = Path.Combine(Path.GetTempPath(), "contract.txt");
            File.WriteAllText(strFile, "signed");
            // UploadFile returns both an instance token and the file's URL through its ref
            // arguments; the token is checked again on the started instance.
            Assert.True(objAPI.UploadFile("wf-onboard", "tok-1", ref strToken, strFile, ref strFileUrl));
            Assert.NotEqual("", strToken);
            // Downloading from the returned URL shows that the uploaded content was actually
            // stored.
            Assert.Equal("signed", new WebClient().DownloadString(strFileUrl));

            JObject objStart = new JObject(new JProperty("se_name", "Ann"), new JProperty("se_start", "2026-01-05T00:00:00"), new JProperty("se_contract", strFileUrl));
            Assert.True(objAPI.StartWorkflow("wf-onboard", "tok-1", strToken, objStart.ToString(), ref strInstance));

            // Single also asserts that exactly one instance exists, which holds because each test
            // starts with a fresh server.
            CWorkflowInstance objInstance = mobjServer.Instances.Single();
            Assert.Equal(strInstance, objInstance.ID);
            Assert.Equal(strToken, objInstance.InstanceToken);
            Assert.Equal("Ann", (string)objInstance.StartData["se_name"]);
        }

        [Fact]
        public void RefusedCallReturnsFalseWithTheServersMessage()
        {
            string strResponse = "";
            Assert.False(new CNWCAPI().GetWorkflowDesign("wf-onboard", "wrong", ref strResponse));
            // On refusal the response still carries the server's JSON body, whose message names
            // the access token.
            Assert.Contains("access token", (string)JObject.Parse(strResponse)["message"]);
        }
    }
}
