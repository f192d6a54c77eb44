using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using DraroRa;
using FOXControls;
using FOXSession;
using ValleMex;
using FOXEnum;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Foxtrot.Tests
{
    public class MainFormTests
    {
        private static T Find<T>(Control ctlParent, Func<T, bool> fnMatch = null) where T : Control
        {
            foreach (Control ctlChild in ctlParent.Controls)
            {
                if (ctlChild is T objFound && (fnMatch == null || fnMatch(objFound))) return objFound;
                T objInner = Find(ctlChild, fnMatch);
                if (objInner != null) return objInner;
            }
            return null;
        }

        /// <summary>Sets a private field or property of the form, as its own code does.</summary>
        private static void Set(frmMain frm, string strName, object objValue)
        {
            const BindingFlags venmFlags = BindingFlags.NonPublic | BindingFlags.Instance;
            PropertyInfo objProperty = typeof(frmMain).GetProperty(strName, venmFlags);
            if (objProperty != null) objProperty.SetValue(frm, objValue);
            else typeof(frmMain).GetField(strName, venmFlags).SetValue(frm, objValue);
        }

        [Fact]
        public void StartRefusesWithTheLicenceMessage()
        {
            using (var frm = new frmMain())
            {
                frm.Show();
                Application.DoEvents();
                var objMsg = Find<ucStartupMsg_MsgWithClose>(frm);
                Assert.NotNull(objMsg);
                Assert.Contains("Invalid Licensing Library", objMsg.Message);
                Assert.False(Find<Panel>(frm, o => o.Name == "pnlMain").Visible);
            }
        }

        /// <summary>
        /// Behind the licence check: the form's bot listener answers a hub's run-state request with
        /// [version, state, detail].
        /// </summary>
        [Fact]
        public void BotListenerAnswersTheRunStateRequest()
        {
            using (var frm = new frmMain())
            {
                IntPtr hwnd = frm.Handle;
                Set(frm, "mobjBotRunState", new CBotRunState { BotRunState = genmBotRunState.Ready, BotRunState_Detail = genmBotRunState_Detail.None });
                var objListener = new CBotListener { Port = 12791 };
                Set(frm, "mobjBotListener", objListener);
                objListener.Initialize();
                try
                {
                    object objReply = null;
                    var objClient = new CBotClient { UseCustomPort = true, CustomPort = "12791" };
                    Assert.True(objClient.SendMsgToBot(Environment.MachineName, genmBotTransactionEventType.GetBotRunState, ref objReply, new object[] { "1.0.0.0" }));
                    object[] aryReply = (object[])objReply;
                    Assert.Equal(3, aryReply.Length);
                    Assert.Equal(genmBotRunState.Ready, (genmBotRunState)aryReply[1]);
                    Assert.Equal(genmBotRunState_Detail.None, (genmBotRunState_Detail)aryReply[2]);
                }
                finally
                {
                    objListener.Dispose();
                }
            }
        }

        private static object Call(frmMain frm, string strMethod, params object[] aryArgs)
        {
            return typeof(frmMain).GetMethods(BindingFlags.NonPublic | BindingFlags.Instance).First(o => o.Name == strMethod && o.GetParameters().Length == aryArgs.Length).Invoke(frm, aryArgs);
        }

        /// <summary>
        /// Behind the licence check, with a session of its own: a new project is made and opened,
        /// Ctrl+S saves it through the project menu, and the recent list's Open reopens it.
        /// </summary>
        [Fact]
        public void ProjectMenuNewSaveAndReopen()
        {
            string strPath = Path.Combine(Path.GetTempPath(), "FoxtrotTest_" + Guid.NewGuid().ToString("N") + ".fsp");
            using (var frm = new frmMain())
            {
                IntPtr hwnd = frm.Handle;
                Set(frm, "mobjSession", new CSession());
                Call(frm, "InitializeToolbars");
                Assert.True((bool)Call(frm, "NewProject", strPath));
                Assert.True(File.Exists(strPath));
                Assert.StartsWith(Path.GetFileNameWithoutExtension(strPath), frm.Text);
                var tbrMain = Find<ccToolbar>(frm, o => o.Name == "tbrMain");
                Assert.True(tbrMain.HandleHotkeys(Keys.Control | Keys.S));
                Call(frm, "CloseProject", true);
                Call(frm, "tbrMain_MenuItemClicked", "mnuPopupRecentItemOpen", strPath, false);
                Assert.StartsWith(Path.GetFileNameWithoutExtension(strPath), frm.Text);
            }
            File.Delete(strPath);
        }
    }
}
