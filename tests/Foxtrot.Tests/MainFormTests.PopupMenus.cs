/*
 * Tests the main form's menus and popups. Each test calls the form's menu handler with a menu key
 * and detail, and its toolbar handler with a button name, through Call. Dialogs the form opens are
 * modal, so AnswerDialog must be set up before the call that opens one: it fills the first modal
 * form found while the UI is idle, then closes it with OK. WithTask builds a form with a new
 * temporary project whose current task has blank actions and a selection, runs the test, then
 * deletes the project file. SavedLibrary saves a separate project to import or link from. Results
 * are read back from the session's project, task actions, run stack and loop trackers.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using FOXControls;
using FOXEnum;
using FOXProject;
using Xunit;

namespace Foxtrot.Tests
{
    public partial class MainFormTests
    {
        /// <summary>Answers the next modal dialog the form shows: actAnswer fills it, then it closes with OK.</summary>
        private static void AnswerDialog(Action<Form> actAnswer)
        {
            // The handler is declared before it is assigned so that the lambda can remove itself.
            EventHandler hdlIdle = null;
            hdlIdle = (sender, e) =>
            {
                // Idle is raised many times, including before the dialog is shown. Until a modal
                // form exists the handler returns and stays hooked.
                Form frmModal = Application.OpenForms.Cast<Form>().FirstOrDefault(o => o.Modal);
                if (frmModal == null) return;
                // The handler unhooks itself first, so each call answers exactly one dialog; a
                // test expecting two dialogs must call AnswerDialog twice.
                Application.Idle -= hdlIdle;
                actAnswer(frmModal);
                // Setting DialogResult on a modal form closes it, and ShowDialog then returns OK
                // to the form's code.
                frmModal.DialogResult = DialogResult.OK;
            };
            Application.Idle += hdlIdle;
        }

        /// <summary>
        /// Runs actTest on a form with a new project whose task has intCount comment actions, the
        /// ones of arySelected selected; the project file is deleted after.
        /// </summary>
        private static void WithTask(Action<frmMain, CTask> actTest, int intCount = 0, params int[] arySelected)
        {
            // Each run gets its own temporary .fsp path, so tests do not share project files.
            string strPath = TempProject("Foxtrot");
            using (var frm = NewFormWithSession())
            {
                Assert.True((bool)Call(frm, "NewProject", strPath));
                CTask objTask = Session(frm).Project.CurrentTask;
                // Actions are reached afterwards by 1-based position in the order added, as
                // get_Action(1) and get_Action(2) and the selections show.
                for (int intAction = 0; intAction < intCount; intAction++) objTask.AddAction(new CAction(), 0, false);
                // Selection indexes use the same 1-based positions. With no arySelected given, the
                // selection is empty.
                Find<ucTaskEditor>(frm).SelectedActionsIndexes = arySelected.ToList();
                actTest(frm, objTask);
            }
            File.Delete(strPath);
        }

        private static void Menu(frmMain frm, string strKey, string strDetail = "")
        {
            Call(frm, "tbrMain_MenuItemClicked", strKey, strDetail, false);
        }

        private static string TempProject(string strName)
        {
            // A new GUID in the name keeps the temporary project paths distinct across tests and
            // runs.
            return Path.Combine(Path.GetTempPath(), strName + "_" + Guid.NewGuid().ToString("N") + ".fsp");
        }

        /// <summary>The path of a saved project holding tasks of the names given.</summary>
        private static string SavedLibrary(params string[] aryTasks)
        {
            var objLibrary = new CProject { FullPath = TempProject("FoxtrotLib") };
            // Each task is added as a normal task with no group and all flags off.
            foreach (string strTask in aryTasks) objLibrary.AddTask(strTask, genmTaskType.taskNormal, "", "", "", false, false, false, false, false);
            // The library must be saved to disk, because import and linking read it from its path.
            Assert.True(objLibrary.SaveProject());
            return objLibrary.FullPath;
        }

        /// <summary>The Edit menu's note edits the selected action's note as an undoable command.</summary>
        [Fact]
        public void EditNoteChangesTheActionsNoteWithUndo()
        {
            WithTask((frm, objTask) =>
            {
                // The answer is queued before the menu call, because the menu blocks in its dialog
                // until the Idle hook closes it.
                AnswerDialog(frmPrompt => frmPrompt.Controls.Find("txtValue", true)[0].Text = "check totals");
                Menu(frm, "mnuEditNote");
                Assert.Equal("check totals", objTask.get_Action(2).Notes);
                // Undo returns the note to the empty string it had before.
                Call(frm, "tbrMain_ItemClicked", ValleMex.ccToolbar.genmToolbarItemType.Button, "btnUndo", default(System.Drawing.Rectangle));
                Assert.Equal("", objTask.get_Action(2).Notes);
            }, 2, 2);
        }

        /// <summary>Lock toggles the selection's lock; a colour picked from the palette colours it.</summary>
        [Fact]
        public void EditLockAndPaletteColour()
        {
            WithTask((frm, objTask) =>
            {
                // With actions 1 and 2 both selected, Lock applies to both.
                Menu(frm, "mnuEditLock");
                Assert.True(objTask.get_Action(1).Locked && objTask.get_Action(2).Locked);
                // The detail names the colour as the enum member's name.
                Menu(frm, "mnuEditColorPalette", "genmActionColors_DarkRed");
                Assert.Equal(genmActionColors.genmActionColors_DarkRed, objTask.get_Action(2).Color);
            }, 2, 1, 2);
        }

        /// <summary>Details shows the selected action's settings in a message under its action type.</summary>
        [Fact]
        public void EditDetailsShowsTheSelectedAction()
        {
            WithTask((frm, objTask) =>
            {
                objTask.get_Action(1).ExtProp.SetValue("COMMENT", "check totals", true);
                string strCaption = null, strBody = null;
                // The caption is the form's Text. The body is read from the message form's private
                // msgbox_text field by reflection.
                AnswerDialog(frmMsg => { strCaption = frmMsg.Text; strBody = (string)frmMsg.GetType().GetField("msgbox_text", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(frmMsg); });
                Menu(frm, "mnuEditDetails");
                Assert.Equal(objTask.get_Action(1).ActionType.ToString(), strCaption);
                Assert.Equal("check totals", strBody);
            }, 1, 1);
        }

        /// <summary>Go Here points the run at the selected action.</summary>
        [Fact]
        public void GoHereSetsTheRunsNextAction()
        {
            WithTask((frm, objTask) =>
            {
                // With three actions and the third selected, the run's top stack item points at
                // action 3 of the current task.
                Menu(frm, "mnuEditGoHere");
                FOXProject.CStackItem objTop = Session(frm).Run.Stack.GetTopStackItem();
                Assert.Equal(objTask.TaskName, objTop.TaskName);
                Assert.Equal(3, objTop.ActionPointer);
            }, 3, 3);
        }

        /// <summary>Loop navigation moves the run's tracker of the loop around the selected action.</summary>
        [Fact]
        public void LoopNavigationMovesTheLoopsIteration()
        {
            WithTask((frm, objTask) =>
            {
                // Loop and End Loop share LOOPGUID "G1", and the comment between them at position
                // 2 is the selected action.
                foreach (genmAction venmType in new[] { genmAction.actLoop, genmAction.ceActionComment, genmAction.actEnd_Loop })
                {
                    var objAction = new CAction { ActionType = venmType };
                    if (venmType != genmAction.ceActionComment) objAction.ExtProp.SetValue("LOOPGUID", "G1", true);
                    objTask.AddAction(objAction, 0, false);
                }
                Find<ucTaskEditor>(frm).SelectedActionsIndexes = new List<int> { 2 };
                CLoopTracker objTracker = Session(frm).Run.LoopTrackers.AddLoopTracker(objTask.get_Action(1), true, 0, false);
                // Five iterations are set; Next then moves 0 to 1. After Last and then Previous
                // the count is 4. Go To takes the typed number, and Restart goes back to 0.
                objTracker.TotalIterations = 5;
                Menu(frm, "mnuEditLoopNextLoop");
                Assert.Equal(1, objTracker.Iteration);
                Menu(frm, "mnuEditLoopLastLoop");
                Menu(frm, "mnuEditLoopPreviousLoop");
                Assert.Equal(4, objTracker.Iteration);
                AnswerDialog(frmPrompt => frmPrompt.Controls.Find("txtValue", true)[0].Text = "2");
                Menu(frm, "mnuEditLoopGoToLoop");
                Assert.Equal(2, objTracker.Iteration);
                Menu(frm, "mnuEditLoopRestartLoop");
                Assert.Equal(0, objTracker.Iteration);
            });
        }

        /// <summary>The SQL popup adds a connection through its settings dialog, edits it and deletes it, each undoable.</summary>
        [Fact]
        public void ConnectionPopupAddsEditsAndDeletesASqlConnection()
        {
            WithTask((frm, objTask) =>
            {
                CProject objProject = Session(frm).Project;
                // The dialog's PropertyGrid edits a CSQLConnection, and setting it before OK
                // decides what is added.
                AnswerDialog(frmDialog => Settings<LandeZa.CSQLConnection>(frmDialog).Database = "orders");
                Menu(frm, "mnuPopupSQLAdd");
                // Added connections are named by letter: the first is "A", and the duplicate below
                // is "B".
                LandeZa.CSQLConnection objConnection = objProject.SQLConnections["A"];
                Assert.Equal("orders", objConnection.Database);
                Find<ucItemsView>(frm).SelectedItem = objConnection;
                AnswerDialog(frmDialog => Settings<LandeZa.CSQLConnection>(frmDialog).Database = "sales");
                Menu(frm, "mnuPopupSQLEdit");
                Assert.Equal("sales", objProject.SQLConnections["A"].Database);
                // The duplicate copies the selected connection, including its "sales" database.
                Menu(frm, "mnuPopupSQLDuplicate");
                Assert.Equal("sales", objProject.SQLConnections["B"].Database);
                Menu(frm, "mnuPopupSQLDelete");
                Assert.Equal(1, objProject.SQLConnections.Count);
                // Undoing the delete brings the count back to two.
                Call(frm, "tbrMain_ItemClicked", ValleMex.ccToolbar.genmToolbarItemType.Button, "btnUndo", default(System.Drawing.Rectangle));
                Assert.Equal(2, objProject.SQLConnections.Count);
            });
        }

        /// <summary>A session that asks for a project item to be added gets the Add of that item's popup.</summary>
        [Fact]
        public void SessionsPromptToAddAnItemRunsThePopupsAdd()
        {
            WithTask((frm, objTask) =>
            {
                AnswerDialog(frmDialog => Settings<FOXTechSlack.CSlackConnection>(frmDialog).SlackName = "team");
                // Asking for an item of the Slack view runs that popup's Add. Its dialog is
                // answered above, and the new connection is named "A".
                Session(frm).PromptUserToAddProjectItem(genmViewCenterView.genmvwSlackConnections);
                Assert.Equal("team", Session(frm).Project.SlackConnections.get_SlackConnection("A").SlackName);
            });
        }

        /// <summary>Import lists the other project's items in an items view; the ticked task is copied in.</summary>
        [Fact]
        public void ImportCopiesTheTickedTaskFromAnotherProject()
        {
            // The library holds two tasks so that the test can show that only the ticked one is
            // copied.
            string strFrom = SavedLibrary("Shared", "Other");
            WithTask((frm, objTask) =>
            {
                AnswerDialog(frmDialog =>
                {
                    var lstImport = (CheckedListBox)frmDialog.Controls.Find("lstImport", true)[0];
                    // Import entries end with ": Shared", so the task is located by that suffix
                    // rather than by a fixed index.
                    lstImport.SetItemChecked(lstImport.Items.Cast<string>().ToList().FindIndex(o => o.EndsWith(": Shared")), true);
                });
                Call(frm, "ImportFromProject", strFrom);
                Assert.True(Session(frm).Project.TaskExists("Shared"));
                Assert.False(Session(frm).Project.TaskExists("Other"));
            });
            // The library file is deleted only after WithTask has finished with it.
            File.Delete(strFrom);
        }

        /// <summary>Editing a linked project ticks the library's task in; deleting the link takes it out again.</summary>
        [Fact]
        public void LinkedProjectsPopupImportsTheTickedItemsAndDeleteRemovesThem()
        {
            string strFrom = SavedLibrary("Shared");
            WithTask((frm, objTask) =>
            {
                CProject objProject = Session(frm).Project;
                // The link is added with nothing chosen; the Edit dialog then ticks its first
                // entry.
                Assert.True(objProject.LinkedProjects.AddLinkedProjectByName("Lib", strFrom, new Dictionary<genmViewCenterView, Tuple<List<object>, List<bool>>>()));
                Find<ucItemsView>(frm).SelectedItem = objProject.LinkedProjects["Lib"];
                AnswerDialog(frmDialog => ((CheckedListBox)frmDialog.Controls.Find("lstImport", true)[0]).SetItemChecked(0, true));
                Menu(frm, "mnuPopupLinkedProjectsEdit");
                Assert.True(objProject.TaskExists("Shared"));
                Find<ucItemsView>(frm).SelectedItem = objProject.LinkedProjects["Lib"];
                // Deleting the link also removes the task that came in through it.
                Menu(frm, "mnuPopupLinkedProjectsDelete");
                Assert.False(objProject.TaskExists("Shared"));
            });
            File.Delete(strFrom);
        }

        /// <summary>The data popup edits and clears the selected field of the current record.</summary>
        [Fact]
        public void DataPopupEditsAndClearsTheSelectedField()
        {
            string strFolder = Path.Combine(Path.GetTempPath(), "FoxtrotDataEdit_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(strFolder);
            string strPath = Path.Combine(strFolder, "people.csv");
            // The CSV has a header row, NAME,CITY, and one record, Ann,Oslo.
            File.WriteAllText(strPath, "NAME,CITY\r\nAnn,Oslo\r\n");
            using (var frm = NewFormWithSession())
            {
                // The data file is opened on its own, with no project, so WithTask is not used
                // here.
                Call(frm, "OpenData", strPath);
                // In the data view, the selected item is the field's name as a string.
                Find<ucItemsView>(frm).SelectedItem = "CITY";
                AnswerDialog(frmPrompt => frmPrompt.Controls.Find("txtValue", true)[0].Text = "Paris");
                Menu(frm, "mnuPopupDataEdit");
                Assert.Equal("Paris", Session(frm).DataEng.FieldVal("CITY").ToString());
                Menu(frm, "mnuPopupDataClear");
                // Clear leaves the field as an empty string.
                Assert.Equal("", Session(frm).DataEng.FieldVal("CITY", true).ToString());
            }
            // The folder is deleted with its contents.
            Directory.Delete(strFolder, true);
        }

        /// <summary>The buttons popup adds a deployment button through its settings and edits its text, which undo and redo take back and put again; another Add gets its own GUID.</summary>
        [Fact]
        public void ButtonsPopupAddsAndEditsADeploymentButton()
        {
            WithTask((frm, objTask) =>
            {
                CPackage_Buttons colButtons = Session(frm).Project.IntegrationPackage.PackageButtons;
                AnswerDialog(frmDialog => Settings<CPackage_Button>(frmDialog).ButtonText = "Start");
                Menu(frm, "mnuPopupButtonsAdd");
                // Single also checks that Add created exactly one button.
                CPackage_Button objButton = colButtons.Cast<CPackage_Button>().Single();
                Assert.Equal("Start", objButton.ButtonText);
                Find<ucItemsView>(frm).SelectedItem = objButton;
                AnswerDialog(frmDialog => Settings<CPackage_Button>(frmDialog).ButtonText = "Go");
                Menu(frm, "mnuPopupButtonsEdit");
                // Looking the button up by GUID returns the same object that was edited in place,
                // as the later checks on objButton show.
                Assert.Equal("Go", colButtons.ItemByGUID(objButton.GUID).ButtonText);
                Call(frm, "tbrMain_ItemClicked", ValleMex.ccToolbar.genmToolbarItemType.Button, "btnUndo", default(System.Drawing.Rectangle));
                Assert.Equal("Start", objButton.ButtonText);
                Call(frm, "tbrMain_ItemClicked", ValleMex.ccToolbar.genmToolbarItemType.Button, "btnRedo", default(System.Drawing.Rectangle));
                Assert.Equal("Go", objButton.ButtonText);
                // The second dialog is closed unchanged. Its button must still get a GUID
                // different from the first's.
                AnswerDialog(frmDialog => { });
                Menu(frm, "mnuPopupButtonsAdd");
                Assert.Equal(2, colButtons.Cast<CPackage_Button>().Select(o => o.GUID).Distinct().Count());
            });
        }

        /// <summary>A copied mouse move is pasted with a copy of its mouse sequence task.</summary>
        [Fact]
        public void PastedMouseMoveGetsItsOwnSequenceTask()
        {
            WithTask((frm, objTask) =>
            {
                CProject objProject = Session(frm).Project;
                var objSequence = new CTask { TaskName = "Mouse Sequence S1" };
                Assert.True(objProject.AddTaskObj(objSequence, "", false, "", false));
                var objMove = new CAction { ActionType = genmAction.actMouseMove };
                // The mouse move points at the sequence task through SEQGUID set to that task's
                // GUID.
                objMove.ExtProp.SetValue("SEQGUID", objSequence.TaskGUID, true);
                objTask.AddAction(objMove, 0, false);
                Find<ucTaskEditor>(frm).SelectedActionsIndexes = new List<int> { 1 };
                Menu(frm, "mnuEditCopy");
                Menu(frm, "mnuEditPaste");
                // The pasted copy lands at position 2. Its SEQGUID must differ from the original's
                // and still name a task the project can find.
                string strNewGUID = objTask.get_Action(2).ExtProp.Value("SEQGUID").ToString();
                Assert.NotEqual(objSequence.TaskGUID, strNewGUID);
                FOXProject.CTaskGroup objGroup = null;
                Assert.NotNull(objProject.TaskByGUID(strNewGUID, ref objGroup));
            });
        }
        private static T Settings<T>(Form frmDialog)
        {
            // The settings dialog's grid is found at any depth, and its edited object is cast to
            // the caller's type.
            return (T)((PropertyGrid)frmDialog.Controls.Find("grdSettings", true)[0]).SelectedObject;
        }

        /// <summary>The tasks popup renames the selected task and duplicates it.</summary>
        [Fact]
        public void TasksPopupEditsAndDuplicatesTheSelectedTask()
        {
            WithTask((frm, objTask) =>
            {
                CProject objProject = Session(frm).Project;
                // The single task of this project is selected itself in the items view, not one of
                // its actions.
                Find<ucItemsView>(frm).SelectedItem = objTask;
                AnswerDialog(frmPrompt => frmPrompt.Controls.Find("txtValue", true)[0].Text = "Orders");
                Menu(frm, "mnuPopupTasksEdit");
                Assert.True(objProject.TaskExists("Orders"));
                Menu(frm, "mnuPopupTasksDuplicate");
                FOXProject.CTaskGroup objGroup = null;
                // The duplicate is named from the renamed task plus " Copy" and keeps the one
                // action WithTask gave it.
                Assert.Equal(1, objProject.Task("Orders Copy", ref objGroup).ActionCount);
            }, 1);
        }

        /// <summary>The variables popup sets the selected variable's value and deletes it.</summary>
        [Fact]
        public void VariablesPopupEditsAndDeletesTheSelectedVariable()
        {
            WithTask((frm, objTask) =>
            {
                CProject objProject = Session(frm).Project;
                // The variable is created directly on the project, so only Edit and Delete go
                // through the popup.
                objProject.Variables.AddVariableByName("Total", genmVariableDataType.gintVTypeText, genmLanguage.English);
                Find<ucItemsView>(frm).SelectedItem = objProject.Variables.get_VariableByName("Total");
                AnswerDialog(frmPrompt => frmPrompt.Controls.Find("txtValue", true)[0].Text = "42");
                Menu(frm, "mnuPopupVariablesEdit");
                Assert.Equal("42", objProject.Variables.get_VariableByName("Total").Value(true).ToString());
                Menu(frm, "mnuPopupVariablesDelete");
                Assert.False(objProject.Variables.get_VariableExists("Total"));
            });
        }

        /// <summary>The credentials popup adds a credential through its settings and deletes it.</summary>
        [Fact]
        public void CredentialsPopupAddsAndDeletesACredential()
        {
            WithTask((frm, objTask) =>
            {
                CProject objProject = Session(frm).Project;
                AnswerDialog(frmDialog => Settings<FOXCore.CCredential>(frmDialog).Name = "Portal");
                Menu(frm, "mnuPopupPasswordsAdd");
                // CredentialByName finding "Portal" shows that Add named the credential from the
                // dialog. NotNull confirms that the view accepted it as its selection.
                Find<ucItemsView>(frm).SelectedItem = objProject.Credentials.CredentialByName("Portal");
                Assert.NotNull(Find<ucItemsView>(frm).SelectedItem);
                Menu(frm, "mnuPopupPasswordsDelete");
                Assert.Null(objProject.Credentials.CredentialByName("Portal"));
            });
        }

        /// <summary>The lists popup adds a list through its settings and duplicates it.</summary>
        [Fact]
        public void ListsPopupAddsAndDuplicatesAList()
        {
            WithTask((frm, objTask) =>
            {
                CProject objProject = Session(frm).Project;
                AnswerDialog(frmDialog => Settings<FOXCore.CLookupList>(frmDialog).Name = "Codes");
                Menu(frm, "mnuPopupListsAdd");
                Find<ucItemsView>(frm).SelectedItem = objProject.LookupLists.LookupList("Codes");
                Menu(frm, "mnuPopupListsDuplicate");
                // The duplicate is named "Codes Copy".
                Assert.True(objProject.LookupLists.ItemExists("Codes Copy"));
            });
        }

        /// <summary>The session's expression builder request prompts for the expression's text and hands it back edited.</summary>
        [Fact]
        public void ExpressionBuilderHandsBackTheEditedText()
        {
            using (var frm = NewFormWithSession())
            {
                var objArgs = new FOXCore.CExpBldrArgs { Expression = "[%Total]" };
                string strShown = null;
                // The prompt shows the current expression in txtValue and is answered with the
                // edited text.
                AnswerDialog(frmPrompt => { Control txtValue = frmPrompt.Controls.Find("txtValue", true)[0]; strShown = txtValue.Text; txtValue.Text = "[%Total] + 1"; });
                // On OK the call returns true and writes the edited text back through the ref
                // argument.
                Assert.True(Session(frm).ShowExpressionBuilder(ref objArgs));
                Assert.Equal("[%Total]", strShown);
                Assert.Equal("[%Total] + 1", objArgs.Expression);
            }
        }
    }
}
