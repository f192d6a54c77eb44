/*
 * Runs the bot service and the hub-side client on this machine. The first test compiles a small
 * program as FoxBot.exe into the test folder and starts FoxService.exe from that folder under
 * mono-service. It then checks through CServiceClient that the service answers alive and starts
 * the bot with hub and port arguments. The other tests host a CServiceListener in this process and
 * check the bot's online state, a domain scan and a check of the bot's user. Test parallelisation
 * is turned off for the assembly because each test reaches a service by this machine's name.
 */
using System;
using System.CodeDom.Compiler;
using System.Diagnostics;
using System.IO;
using System.Threading;
using DraroRa;
using FOXEnum;
using Microsoft.CSharp;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DraroRa.Tests
{
    public class ServiceTests
    {
        // Stands in for FoxBot.exe: notes its arguments, then listens on the port it was given.
        private const string mstrFAKE_BOT = @"class P { static void Main(string[] a) {
            System.IO.File.WriteAllText(System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, ""FoxBot.args""), string.Join("" "", a));
            var l = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, int.Parse(a[1].Substring(6))); l.Start();
            System.Threading.Thread.Sleep(5000); } }";

        /// <summary>
        /// The compiled program writes its arguments, joined by spaces, to FoxBot.args beside
        /// itself. It then listens on loopback for five seconds, on the port taken from its second
        /// argument after six characters: "/PORT=12700" gives 12700.
        /// </summary>
        [Fact]
        public void ServiceUnderMonoServiceAnswersAliveAndStartsTheBot()
        {
            string strDir = AppDomain.CurrentDomain.BaseDirectory;
            // The lock path is unique for each run. The finally block reads a process ID from this
            // file to stop the service.
            string strLock = Path.Combine(Path.GetTempPath(), "FoxService" + Guid.NewGuid().ToString("N") + ".lock");
            string strArgs = Path.Combine(strDir, "FoxBot.args");
            // Removing any old args file means the final comparison can only read what this run's
            // bot wrote.
            File.Delete(strArgs);
            var objOptions = new CompilerParameters { GenerateExecutable = true, OutputAssembly = Path.Combine(strDir, "FoxBot.exe") };
            objOptions.ReferencedAssemblies.Add("System.dll");
            // The executable is compiled into the same folder that is passed to mono-service with
            // -d.
            Assert.False(new CSharpCodeProvider().CompileAssemblyFromSource(objOptions, mstrFAKE_BOT).Errors.HasErrors);

            // WaitForExit here waits only for the mono-service launcher. The loop below polls
            // until the service itself answers.
            Process.Start("mono-service", "-l:" + strLock + " -d:" + strDir + " FoxService.exe").WaitForExit();
            var objClient = new CServiceClient();
            object objReply = null;
            try
            {
                // The loop polls up to 50 times at 200 ms, about ten seconds, until a message gets
                // through. A reply of true then means the service is alive.
                for (int i = 0; i < 50 && !objClient.SendMsgToSvc(Environment.MachineName, genmServiceTransactionEventType.ClientRequest_CheckServiceAlive, ref objReply, null); i++)
                    Thread.Sleep(200);
                Assert.Equal(true, objReply);

                // Of these six values, only the first (hub) and the last (port) show up on the
                // bot's command line, as the args assertion below shows.
                string[] aryParams = { "HUBPC", "", "user", "", "0", "12700" };
                Assert.True(objClient.SendMsgToSvc(Environment.MachineName, genmServiceTransactionEventType.StartBot, ref objReply, aryParams));
                // For StartBot the reply is an array: element 1 is checked for true, and element 2
                // is read as the bot's run state.
                object[] aryReply = (object[])objReply;
                Assert.Equal(true, aryReply[1]);
                Assert.Equal(genmBotRunState.Ready, (genmBotRunState)aryReply[2]);
                Assert.Equal("/HUB=HUBPC /PORT=12700", File.ReadAllText(strArgs));
            }
            finally
            {
                // The lock file exists only if the service got far enough to write it.
                if (File.Exists(strLock))
                {
                    Process objService = Process.GetProcessById(int.Parse(File.ReadAllText(strLock).Trim()));
                    // The kill command sends its default TERM signal. The test then waits up to
                    // ten seconds for the service to exit.
                    Process.Start("kill", objService.Id.ToString()).WaitForExit();
                    objService.WaitForExit(10000);
                    File.Delete(strLock);
                    // Not a child of this process: it is gone when its port no longer answers.
                    for (int i = 0; i < 50 && objClient.SendMsgToSvc(Environment.MachineName, genmServiceTransactionEventType.ClientRequest_CheckServiceAlive, ref objReply, null); i++)
                        Thread.Sleep(200);
                }
                // The compiled executable is removed whether the test passed or failed.
                File.Delete(Path.Combine(strDir, "FoxBot.exe"));
            }
        }

        [Fact]
        public void TheHubSeesThisMachinesServiceAsOnlineAndFindsItInAScan()
        {
            // Bot 1 names this machine. With no listener running yet, the status update marks it
            // Offline.
            var objBots = new CBots();
            objBots.AddBot(new CBot(Environment.MachineName, 1));
            var objClient = new CServiceClient { Bots = objBots };
            objClient.UpdateBotServiceStatus(1);
            Assert.Equal(genmBotRunState.Offline, objBots[1].BotRunState);

            using (var objService = new CServiceListener())
            {
                // Once Initialize has run, the same status update finds the listener and marks the
                // bot Online.
                objService.Initialize();
                objClient.UpdateBotServiceStatus(1);
                Assert.Equal(genmBotRunState.Online, objBots[1].BotRunState);

                string strFound = null;
                var objDone = new ManualResetEvent(false);
                var objScan = new CScanBotsThread();
                objScan.ScansComplete += (s, e) => objDone.Set();
                objClient.NotifyRPABotClientAdded += (s, strName) => strFound = strName;
                string strDomain = "";
                int intError = 0;
                // strFound is asserted before waiting on ScansComplete, so the test relies on
                // NotifyRPABotClientAdded being raised before ScanDomain returns.
                Assert.True(objClient.ScanDomain(objScan, ref strDomain, ref intError, null, true));
                Assert.Equal(Environment.MachineName, strFound);
                Assert.True(objDone.WaitOne(5000));

                // After StopScan, a further ScanDomain call returns false.
                objClient.StopScan();
                Assert.False(objClient.ScanDomain(objScan, ref strDomain, ref intError, null, true));
            }
        }

        [Fact]
        public void TheServiceAnswersWhetherTheBotsUserIsOneOfItsMachinesUsers()
        {
            var objClient = new CServiceClient();
            // "root" is expected to be a user on this machine. The second name is expected to
            // match none, so the same bot then tests Invalid.
            var objBot = new CBot(Environment.MachineName, 1) { WindowsUsername = "root" };
            using (var objService = new CServiceListener())
            {
                objService.Initialize();
                Assert.Equal(genmBotStatusForSpecificUser.Valid, objClient.TestBotUserIsValid(objBot));
                objBot.WindowsUsername = "nosuchfoxbotuser";
                Assert.Equal(genmBotStatusForSpecificUser.Invalid, objClient.TestBotUserIsValid(objBot));
            }
        }
    }
}
