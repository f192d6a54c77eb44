/*
 * These tests drive the application's main form through its non-public members: Set writes private
 * fields or properties, Call invokes private methods by name and argument count, Session reads the
 * session, and Find searches the control tree. Most tests build the form with NewFormWithSession,
 * which injects its dependencies, creates a session with a signed-in user, then builds the
 * toolbars, in that order. The bot listener tests open a CBotListener on a port of their own and
 * query it through CBotClient, pumping the form's messages while the reply is awaited. The
 * assembly attribute runs the tests one at a time, so no two tests use forms, ports or Application
 * state at once.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using DraroRa;
using FOXControls;
using FOXProject;
using FOXSession;
using ValleMex;
using FOXEnum;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Foxtrot.Tests
{
    public partial class MainFormTests
    {
        /// <summary>
        /// Depth-first search in Controls order: each child is tested before its own descendants,
        /// and a child's whole subtree is searched before the next sibling. A null fnMatch accepts
        /// any control of type T. Returns null when nothing matches, so callers that dereference
        /// the result fail with a NullReferenceException rather than an assertion.
        /// </summary>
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
            // Only non-public instance members are searched. A property takes precedence over a
            // field with the same name, and a name that is neither makes GetField return null and
            // the SetValue call throw.
            const BindingFlags venmFlags = BindingFlags.NonPublic | BindingFlags.Instance;
            PropertyInfo objProperty = typeof(frmMain).GetProperty(strName, venmFlags);
            if (objProperty != null) objProperty.SetValue(frm, objValue);
            else typeof(frmMain).GetField(strName, venmFlags).SetValue(frm, objValue);
        }

        /// <summary>
        /// A bare frmMain has no injected session, so showing it stops at the licence check: the
        /// startup message is present and pnlMain stays hidden.
        /// </summary>
        [Fact]
        public void StartRefusesWithTheLicenceMessage()
        {
            using (var frm = new frmMain())
            {
                frm.Show();
                // Processes messages queued by Show before the control tree is inspected.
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
                // Reading Handle creates the window handle without showing the form, so the
                // listener has a UI thread to invoke onto.
                IntPtr hwnd = frm.Handle;
                // Sets the state directly so the reply can be checked against Ready and None.
                Set(frm, "mobjBotRunState", new CBotRunState { BotRunState = genmBotRunState.Ready, BotRunState_Detail = genmBotRunState_Detail.None });
                // Each listener test uses its own port, 12791 to 12794.
                var objListener = new CBotListener { Port = 12791 };
                Set(frm, "mobjBotListener", objListener);
                objListener.Initialize();
                try
                {
                    object objReply = null;
                    var objClient = new CBotClient { UseCustomPort = true, CustomPort = "12791" };
                    // The reply is [version, state, detail], so index 1 holds the run state and
                    // index 2 holds the detail.
                    Assert.True(objClient.SendMsgToBot(Environment.MachineName, genmBotTransactionEventType.GetBotRunState, ref objReply, new object[] { "1.0.0.0" }));
                    object[] aryReply = (object[])objReply;
                    Assert.Equal(3, aryReply.Length);
                    Assert.Equal(genmBotRunState.Ready, (genmBotRunState)aryReply[1]);
                    Assert.Equal(genmBotRunState_Detail.None, (genmBotRunState_Detail)aryReply[2]);
                }
                finally
                {
                    // Disposing in finally releases the port even when an assertion fails.
                    objListener.Dispose();
                }
            }
        }

        private static object Call(frmMain frm, string strMethod, params object[] aryArgs)
        {
            // Picks the first non-public instance method whose name and parameter count match, so
            // same-length overloads cannot be told apart. First throws when nothing matches.
            // Value-type arguments are boxed, and exceptions thrown by the target arrive wrapped
            // in TargetInvocationException.
            return typeof(frmMain).GetMethods(BindingFlags.NonPublic | BindingFlags.Instance).First(o => o.Name == strMethod && o.GetParameters().Length == aryArgs.Length).Invoke(frm, aryArgs);
        }

        /// <summary>
        /// Behind the licence check, with a session of its own: a new project is made and opened,
        /// Ctrl+S saves it through the project menu, and the recent list's Open reopens it.
        /// </summary>
        [Fact]
        public void ProjectMenuNewSaveAndReopen()
        {
            // The "N" format gives 32 hex digits with no hyphens, which keeps each run's file name
            // unique in the temp folder.
            string strPath = Path.Combine(Path.GetTempPath(), "FoxtrotTest_" + Guid.NewGuid().ToString("N") + ".fsp");
            using (var frm = NewFormWithSession())
            {
                Assert.True((bool)Call(frm, "NewProject", strPath));
                Assert.True(File.Exists(strPath));
                // The form's title begins with the project's file name without its extension, and
                // the title is used here as the sign that a project is open.
                Assert.StartsWith(Path.GetFileNameWithoutExtension(strPath), frm.Text);
                var tbrMain = Find<ccToolbar>(frm, o => o.Name == "tbrMain");
                // HandleHotkeys returns true only when the toolbar handled the key; here Ctrl+S
                // saves over strPath.
                Assert.True(tbrMain.HandleHotkeys(Keys.Control | Keys.S));
                Call(frm, "CloseProject", true);
                // Reopens through the same handler the recent-items menu uses, with the path
                // passed as the item's value.
                Call(frm, "tbrMain_MenuItemClicked", "mnuPopupRecentItemOpen", strPath, false);
                Assert.StartsWith(Path.GetFileNameWithoutExtension(strPath), frm.Text);
            }
            // Runs after the form is disposed.
            File.Delete(strPath);
        }

        /// <summary>Edit menu on the task editor's selection: disable and paste go through the project's commands and undo.</summary>
        [Fact]
        public void EditMenuDisablesAndPastesTheSelectedActionsWithUndo()
        {
            WithTask((frm, objTask) =>
            {
                Call(frm, "tbrMain_MenuItemClicked", "mnuEditDisable", "", false);
                // Actions are numbered from 1; both selected actions are disabled in one command.
                Assert.True(objTask.get_Action(1).Disabled && objTask.get_Action(2).Disabled);
                // Undo goes through the toolbar's button handler, as a click would, and restores
                // action 1.
                Call(frm, "tbrMain_ItemClicked", ccToolbar.genmToolbarItemType.Button, "btnUndo", default(System.Drawing.Rectangle));
                Assert.False(objTask.get_Action(1).Disabled);
                Call(frm, "tbrMain_MenuItemClicked", "mnuEditCopy", "", false);
                Call(frm, "tbrMain_MenuItemClicked", "mnuEditPaste", "", false);
                // Copying and pasting the two selected actions takes the count from 2 to 4, and
                // one undo removes the pasted pair, giving 2 again.
                Assert.Equal(4, objTask.ActionCount);
                Call(frm, "tbrMain_ItemClicked", ccToolbar.genmToolbarItemType.Button, "btnUndo", default(System.Drawing.Rectangle));
                Assert.Equal(2, objTask.ActionCount);
            }, 2, 1, 2);
        }

        /// <summary>Quick edit moves the selected SQL action to the connection letter the user gives, and undo moves it back.</summary>
        [Fact]
        public void QuickEditMovesTheSelectedActionToAnotherConnectionWithUndo()
        {
            WithTask((frm, objTask) =>
            {
                CAction objAction = objTask.get_Action(1);
                // Makes the action an SQL action on connection letter A, which the quick-edit
                // command then acts on.
                objAction.TargetTechnology = genmTechnology.gentSQL;
                objAction.ExtProp.SetValue("SQL_LETTER", "A", true);
                // Supplies "B" to the prompt's txtValue field before the menu command opens the
                // prompt.
                AnswerDialog(frmPrompt => frmPrompt.Controls.Find("txtValue", true)[0].Text = "B");
                Call(frm, "tbrMain_MenuItemClicked", "mnuEditQuickEditSQLConnection", "", false);
                Assert.Equal("B", objAction.ExtProp.Value("SQL_LETTER"));
                Call(frm, "tbrMain_ItemClicked", ccToolbar.genmToolbarItemType.Button, "btnUndo", default(System.Drawing.Rectangle));
                Assert.Equal("A", objAction.ExtProp.Value("SQL_LETTER"));
            }, 1, 1);
        }

        /// <summary>The tasks popup acts on the items view's selected task, not the task being edited.</summary>
        [Fact]
        public void TasksPopupActsOnTheItemsViewsSelectedTask()
        {
            WithTask((frm, objTask) =>
            {
                // Adds and selects a second task in the items view while the first task stays the
                // project's current task.
                CProject objProject = Session(frm).Project;
                var objSecond = new CTask { TaskName = "Second" };
                Assert.True(objProject.AddTaskObj(objSecond, "", false, "", false));
                Find<ucItemsView>(frm).SelectedItem = objSecond;
                Call(frm, "tbrMain_MenuItemClicked", "mnuPopupTasksRunOnError", "", false);
                Assert.True(objSecond.IsErrorTask);
                // Only the task selected in the items view became the error task.
                Assert.False(objProject.CurrentTask.IsErrorTask);
            });
        }

        /// <summary>The home screen's recent list shows a saved project and a double click opens it.</summary>
        [Fact]
        public void HomeScreenRecentListOpensTheProject()
        {
            string strPath = Path.Combine(Path.GetTempPath(), "FoxtrotRecent_" + Guid.NewGuid().ToString("N") + ".fsp");
            using (var frm = NewFormWithSession())
            {
                Assert.True((bool)Call(frm, "NewProject", strPath));
                Call(frm, "CloseProject", true);
                // Searches only inside the home screen, so a list elsewhere with the same name is
                // not picked.
                var lstRecent = Find<ListBox>(Find<ucHomeScreen>(frm), o => o.Name == "lstRecent");
                lstRecent.SelectedItem = strPath;
                // OnDoubleClick is protected, so reflection raises the double click as the list
                // would on a real one.
                typeof(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(lstRecent, new object[] { EventArgs.Empty });
                Assert.StartsWith(Path.GetFileNameWithoutExtension(strPath), frm.Text);
            }
            File.Delete(strPath);
        }

        /// <summary>The form behind the licence check: its handle, a session of its own with a signed-in user, and its menus.</summary>
        private static frmMain NewFormWithSession()
        {
            // The form is never shown; only the fields the tests rely on are set.
            var frm = new frmMain();
            Set(frm, "mobjDiag", new FOXDiag.CDiag(false));
            Set(frm, "mobjTheme", new FOXThemes.CTheme());
            Set(frm, "mobjBuildDef", new FOXCore.CBuildDef());
            Set(frm, "mobjBotRunState", new CBotRunState { BotRunState = genmBotRunState.Ready, BotRunState_Detail = genmBotRunState_Detail.None });
            // CreateSession runs after the fields above are set. The session is read only after
            // CreateSession, and the user is signed in before the toolbars are built.
            Call(frm, "CreateSession");
            Session(frm).CurrentUser = new FOXCore.CUser { UserName = "tester" };
            Call(frm, "InitializeToolbars");
            return frm;
        }

        private static CSession Session(frmMain frm)
        {
            // Reads mobjSession as a non-public property; it throws if the form holds it in some
            // other way.
            return (CSession)typeof(frmMain).GetProperty("mobjSession", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(frm);
        }

        /// <summary>Sends a hub command from another thread while this one runs the form's messages (the listener invokes onto it).</summary>
        private static object[] SendToBot(int intPort, genmBotTransactionEventType venmType, object[] aryParams)
        {
            object objReply = null;
            bool blnSent = false;
            // The client runs on a worker thread because it blocks until the reply arrives, while
            // the listener needs this thread to answer.
            var objThread = new Thread(() => blnSent = new CBotClient { UseCustomPort = true, CustomPort = intPort.ToString() }.SendMsgToBot(Environment.MachineName, venmType, ref objReply, aryParams));
            objThread.Start();
            while (!objThread.Join(20)) Application.DoEvents();
            Assert.True(blnSent);
            return (object[])objReply;
        }

        /// <summary>
        /// A hub sends a project by value, then closes it: the bot opens it under the hub's ID and
        /// answers [version, ok, error, text, domain, user], then [version, state, detail].
        /// </summary>
        [Fact]
        public void BotListenerReceivesAndClosesTheHubsProject()
        {
            var objHubProject = new CProject();
            // A one-task project; the test later checks that "Main" arrives at the bot.
            objHubProject.AddTask("Main", genmTaskType.taskNormal, "", "", "", false, false, false, false, false);
            using (var frm = NewFormWithSession())
            {
                var objListener = new CBotListener { Port = 12792 };
                Set(frm, "mobjBotListener", objListener);
                objListener.Initialize();
                try
                {
                    // Parameters are version, the project wrapped for transfer, the hub's project
                    // ID "P-7" and the project name. The reply is [version, ok, error, text,
                    // domain, user].
                    object[] aryReply = SendToBot(12792, genmBotTransactionEventType.ReceiveProject, new object[] { "1.0.0.0", new CRemotableProjectCore(objHubProject), "P-7", "HubProject" });
                    Assert.Equal(6, aryReply.Length);
                    Assert.Equal(true, aryReply[1]);
                    Assert.Equal(Environment.UserName, aryReply[5]);
                    var objSession = Session(frm);
                    Assert.Equal("P-7", objSession.Project.RemoteProjectID);
                    Assert.True(objSession.Project.TaskExists("Main"));

                    // Closing leaves a project object whose FullPath is empty, and the reply's
                    // detail is NoProject.
                    aryReply = SendToBot(12792, genmBotTransactionEventType.CloseProject, new object[] { "1.0.0.0" });
                    Assert.Equal(3, aryReply.Length);
                    Assert.Equal(genmBotRunState_Detail.NoProject, (genmBotRunState_Detail)aryReply[2]);
                    Assert.Equal("", objSession.Project.FullPath);
                }
                finally
                {
                    objListener.Dispose();
                }
            }
        }

        [Fact]
        public void DataMenuTurnsTheRecordsOnAndOffAndClosesTheData()
        {
            string strFolder = Path.Combine(Path.GetTempPath(), "FoxtrotData_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(strFolder);
            string strPath = Path.Combine(strFolder, "people.csv");
            // One header row and two data rows, so the run bar's tooltip ends with "(2 records)".
            File.WriteAllText(strPath, "NAME,CITY\r\nAnn,Oslo\r\nBob,Rome\r\n");
            using (var frm = NewFormWithSession())
            {
                var objSession = Session(frm);
                Call(frm, "OpenData", strPath);
                Assert.True(objSession.DataEng.IsOpen);
                var objToolTip = (ToolTip)typeof(frmMain).GetProperty("ToolTip1", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(frm);
                Assert.EndsWith("(2 records)", objToolTip.GetToolTip(Find<ucRunBar>(frm)));
                Call(frm, "tbrMain_MenuItemClicked", "mnuDataTurnOffAllRecords", "", false);
                // Turning off all records marks both of them, and turning them on again clears the
                // marks, giving 0.
                Assert.Equal(2, objSession.DataEng.MarkedRecords());
                Call(frm, "tbrMain_MenuItemClicked", "mnuDataTurnOnAllRecords", "", false);
                Assert.Equal(0, objSession.DataEng.MarkedRecords());
                Call(frm, "tbrMain_MenuItemClicked", "mnuDataCloseData", "", false);
                Assert.False(objSession.DataEng.IsOpen);
            }
            // The recursive delete removes the CSV together with its folder.
            Directory.Delete(strFolder, true);
        }

        [Fact]
        public void TasksReportIsWrittenAsPdf()
        {
            string strPath = Path.Combine(Path.GetTempPath(), "FoxtrotReport_" + Guid.NewGuid().ToString("N") + ".pdf");
            using (var frm = NewFormWithSession())
            {
                // Creates a project beside the report path, with the same name and an .fsp
                // extension, for the report to describe.
                Assert.True((bool)Call(frm, "NewProject", Path.ChangeExtension(strPath, ".fsp")));
                Call(frm, "CreateProjectReport", genmReportType.gintREPORTTYPE_TASK, strPath);
                Assert.True(File.Exists(strPath));
                // A PDF file begins with the characters "%PDF".
                Assert.Equal("%PDF", File.ReadAllText(strPath).Substring(0, 4));
            }
            File.Delete(strPath);
            File.Delete(Path.ChangeExtension(strPath, ".fsp"));
        }

        [Fact]
        public void ViewMenuKeepsTheWindowOnTop()
        {
            using (var frm = NewFormWithSession())
            {
                // The same menu item toggles TopMost: the first call sets it and the second clears
                // it.
                Call(frm, "tbrMain_MenuItemClicked", "mnuViewStayOnTop", "", false);
                Assert.True(frm.TopMost);
                Call(frm, "tbrMain_MenuItemClicked", "mnuViewStayOnTop", "", false);
                Assert.False(frm.TopMost);
            }
        }

        [Fact]
        public void DiagnosticsToolbarOpensTheStackWindow()
        {
            using (var frm = NewFormWithSession())
            {
                Call(frm, "tbrDiag_MenuItemClicked", "mnuToolsStack", "", false);
                // The stack window is looked up among Application.OpenForms because it opens as a
                // separate form.
                Assert.Contains(Application.OpenForms.Cast<Form>(), o => o is FOXDiag.frmDiag_Stack && o.Visible);
            }
        }

        /// <summary>
        /// With tracing on, a paused record run still answers the hub with the record layout
        /// [version, record, state, detail].
        /// </summary>
        [Fact]
        public void BotListenerAnswersPauseWhileTracing()
        {
            using (var frm = NewFormWithSession())
            {
                // A CDiag built with true replaces the one NewFormWithSession set, so the pause
                // request is answered while tracing is on.
                var objDiag = new FOXDiag.CDiag(true);
                Set(frm, "mobjDiag", objDiag);
                var objListener = new CBotListener { Port = 12793 };
                Set(frm, "mobjBotListener", objListener);
                objListener.Initialize();
                try
                {
                    object[] aryReply = SendToBot(12793, genmBotTransactionEventType.PauseBot, new object[] { "1.0.0.0" });
                    // The tracing reply has four items, [version, record, state, detail], rather
                    // than the three of a plain state reply.
                    Assert.Equal(4, aryReply.Length);
                }
                finally
                {
                    objListener.Dispose();
                }
            }
        }

        /// <summary>The hub the bot belongs to closes it; the reply is [version, port, -].</summary>
        [Fact]
        public void BotListenerClosesTheBotForItsHub()
        {
            // Not in a using block, because CloseBot disposes the form itself.
            var frm = NewFormWithSession();
            Session(frm).SessionSettings.ControlledByHub = true;
            // The request's first parameter must match this hub name for the bot to accept the
            // close.
            Session(frm).SessionSettings.HubMachineName = "HUBPC";
            // The reply's second item is taken from mintBotPort, so it is set to the listener's
            // port.
            Set(frm, "mintBotPort", 12794);
            var objListener = new CBotListener { Port = 12794 };
            Set(frm, "mobjBotListener", objListener);
            objListener.Initialize();
            try
            {
                object[] aryReply = SendToBot(12794, genmBotTransactionEventType.CloseBot, new object[] { "HUBPC" });
                Assert.Equal(12794, aryReply[1]);
                Assert.True(frm.IsDisposed);
            }
            finally
            {
                objListener.Dispose();
            }
        }

        /// <summary>F5 runs the project; the run's statistics reach the info panel.</summary>
        [Fact]
        public void RunHotkeyRunsTheProjectAndShowsItsStatistics()
        {
            WithTask((frm, objTask) =>
            {
                Assert.True(Find<ccToolbar>(frm, o => o.Name == "tbrMain").HandleHotkeys(Keys.F5));
                // Elapsed time is shown as two digits each for hours, minutes and seconds.
                Assert.Matches(@"^\d\d:\d\d:\d\d$", Find<ccInfoPanel>(frm).TimeElapsed);
                // The run has already stopped when HandleHotkeys returns, so F5 runs the whole
                // project within the call.
                Assert.Equal(genmRunState.Stopped, Session(frm).Run.RunState);
            });
        }

        /// <summary>The step hotkey runs the next action only and pauses before the one after it.</summary>
        [Fact]
        public void StepHotkeyRunsOneActionAndPauses()
        {
            WithTask((frm, objTask) =>
            {
                var objToolbar = Find<ccToolbar>(frm, o => o.Name == "tbrMain");
                // Each F8 runs one action and leaves the top stack item pointing at the next one:
                // the first press runs action 1 and leaves pointer 2, and the second runs action 2
                // and leaves pointer 3.
                for (int intNext = 2; intNext <= 3; intNext++)
                {
                    Assert.True(objToolbar.HandleHotkeys(Keys.F8));
                    Assert.Equal(intNext, Session(frm).Run.Stack.GetTopStackItem().ActionPointer);
                }
            }, 3);
        }

        /// <summary>Sign out from the account panel closes the project and asks for a login again.</summary>
        [Fact]
        public void AccountPanelSignOutShowsTheLogin()
        {
            using (var frm = NewFormWithSession())
            {
                // Shows the main window first, so the later check can see signing out bring the
                // splash back to the front.
                Call(frm, "ShowMainWindow");
                Call(frm, "ShowAccountPanel");
                Call(frm, "mobjAccountPanel_SignOutClicked");
                Assert.NotNull(Find<ucStartupMsg_Login>(frm));
                // Child index 0 is the front of the z-order, so the splash panel covers the main
                // panel.
                Assert.Equal(0, frm.Controls.GetChildIndex(Find<Panel>(frm, o => o.Name == "pnlSplash")));
            }
        }

        /// <summary>
        /// Behind the licence check the login lets the user in; a user without an experience level
        /// picks one, then the main window comes to the front.
        /// </summary>
        [Fact]
        public void LoginAndExperienceLevelOpenTheMainWindow()
        {
            using (var frm = NewFormWithSession())
            {
                // The session starter holds the user list, which gives the profile ID to the login
                // handler.
                var objStarter = (CSessionStarter)typeof(frmMain).GetProperty("mobjSessionStarter", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(frm);
                // Calls the login handler as a successful logon would; the user has no experience
                // level, so the selector is shown next.
                Call(frm, "mobjStartupMsg_Login_UserLogon", true, "default user", objStarter.Users.CurrentUser.ProfileID);
                Assert.NotNull(Find<ucStartupMsg_SelectExperienceLevel>(frm));
                Call(frm, "mobjStartupMsg_SelectExperienceLevel_ExperienceLevelSelected", genmExperienceLevel.Beginner);
                Assert.Equal(0, frm.Controls.GetChildIndex(Find<Panel>(frm, o => o.Name == "pnlMain")));
                // The chosen level is stored in the user's preferences as its integer value.
                Assert.Equal((int)genmExperienceLevel.Beginner, Convert.ToInt32(Session(frm).CurrentUser.FTOPrefVal(genmFTO.System_ExperienceLevel)));
            }
        }
    }
}
