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
            EventHandler hdlIdle = null;
            hdlIdle = (sender, e) =>
            {
                Form frmModal = Application.OpenForms.Cast<Form>().FirstOrDefault(o => o.Modal);
                if (frmModal == null) return;
                Application.Idle -= hdlIdle;
                actAnswer(frmModal);
                frmModal.DialogResult = DialogResult.OK;
            };
            Application.Idle += hdlIdle;
        }

        /// <summary>A new project of the form with a task of intCount comment actions, the ones of lstSelected selected.</summary>
        private static CTask NewTask(frmMain frm, string strPath, int intCount, params int[] arySelected)
        {
            Assert.True((bool)Call(frm, "NewProject", strPath));
            CTask objTask = Session(frm).Project.CurrentTask;
            for (int intAction = 0; intAction < intCount; intAction++) objTask.AddAction(new CAction(), 0, false);
            Find<ucTaskEditor>(frm).SelectedActionsIndexes = arySelected.ToList();
            return objTask;
        }

        private static void Menu(frmMain frm, string strKey, string strDetail = "")
        {
            Call(frm, "tbrMain_MenuItemClicked", strKey, strDetail, false);
        }

        private static string TempProject(string strName)
        {
            return Path.Combine(Path.GetTempPath(), strName + "_" + Guid.NewGuid().ToString("N") + ".fsp");
        }

        /// <summary>The Edit menu's note edits the selected action's note as an undoable command.</summary>
        [Fact]
        public void EditNoteChangesTheActionsNoteWithUndo()
        {
            string strPath = TempProject("FoxtrotNote");
            using (var frm = NewFormWithSession())
            {
                CTask objTask = NewTask(frm, strPath, 2, 2);
                AnswerDialog(frmPrompt => frmPrompt.Controls.Find("txtValue", true)[0].Text = "check totals");
                Menu(frm, "mnuEditNote");
                Assert.Equal("check totals", objTask.get_Action(2).Notes);
                Call(frm, "tbrMain_ItemClicked", ValleMex.ccToolbar.genmToolbarItemType.Button, "btnUndo", default(System.Drawing.Rectangle));
                Assert.Equal("", objTask.get_Action(2).Notes);
            }
            File.Delete(strPath);
        }

        /// <summary>Lock toggles the selection's lock; a colour picked from the palette colours it.</summary>
        [Fact]
        public void EditLockAndPaletteColour()
        {
            string strPath = TempProject("FoxtrotLock");
            using (var frm = NewFormWithSession())
            {
                CTask objTask = NewTask(frm, strPath, 2, 1, 2);
                Menu(frm, "mnuEditLock");
                Assert.True(objTask.get_Action(1).Locked && objTask.get_Action(2).Locked);
                Menu(frm, "mnuEditColorPalette", "genmActionColors_DarkRed");
                Assert.Equal(genmActionColors.genmActionColors_DarkRed, objTask.get_Action(2).Color);
            }
            File.Delete(strPath);
        }

        /// <summary>Details shows the selected action's settings in a message under its action type.</summary>
        [Fact]
        public void EditDetailsShowsTheSelectedAction()
        {
            string strPath = TempProject("FoxtrotDetails");
            using (var frm = NewFormWithSession())
            {
                CTask objTask = NewTask(frm, strPath, 1, 1);
                string strCaption = null;
                AnswerDialog(frmMsg => strCaption = frmMsg.Text);
                Menu(frm, "mnuEditDetails");
                Assert.Equal(objTask.get_Action(1).ActionType.ToString(), strCaption);
            }
            File.Delete(strPath);
        }

        /// <summary>Go Here points the run at the selected action.</summary>
        [Fact]
        public void GoHereSetsTheRunsNextAction()
        {
            string strPath = TempProject("FoxtrotGoHere");
            using (var frm = NewFormWithSession())
            {
                CTask objTask = NewTask(frm, strPath, 3, 3);
                Menu(frm, "mnuEditGoHere");
                FOXProject.CStackItem objTop = Session(frm).Run.Stack.GetTopStackItem();
                Assert.Equal(objTask.TaskName, objTop.TaskName);
                Assert.Equal(3, objTop.ActionPointer);
            }
            File.Delete(strPath);
        }

        /// <summary>Ctrl+C and Ctrl+V copy and paste the selected actions.</summary>
        [Fact]
        public void EditShortcutsCopyAndPaste()
        {
            string strPath = TempProject("FoxtrotKeys");
            using (var frm = NewFormWithSession())
            {
                CTask objTask = NewTask(frm, strPath, 2, 1, 2);
                var tbrMain = Find<ValleMex.ccToolbar>(frm, o => o.Name == "tbrMain");
                Assert.True(tbrMain.HandleHotkeys(Keys.Control | Keys.C));
                Assert.True(tbrMain.HandleHotkeys(Keys.Control | Keys.V));
                Assert.Equal(4, objTask.ActionCount);
            }
            File.Delete(strPath);
        }

        /// <summary>Loop navigation moves the run's tracker of the loop around the selected action.</summary>
        [Fact]
        public void LoopNavigationMovesTheLoopsIteration()
        {
            string strPath = TempProject("FoxtrotLoop");
            using (var frm = NewFormWithSession())
            {
                CTask objTask = NewTask(frm, strPath, 0);
                foreach (genmAction venmType in new[] { genmAction.actLoop, genmAction.ceActionComment, genmAction.actEnd_Loop })
                {
                    var objAction = new CAction { ActionType = venmType };
                    if (venmType != genmAction.ceActionComment) objAction.ExtProp.SetValue("LOOPGUID", "G1", true);
                    objTask.AddAction(objAction, 0, false);
                }
                Find<ucTaskEditor>(frm).SelectedActionsIndexes = new List<int> { 2 };
                CLoopTracker objTracker = Session(frm).Run.LoopTrackers.AddLoopTracker(objTask.get_Action(1), true, 0, false);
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
            }
            File.Delete(strPath);
        }

        /// <summary>The SQL popup adds a connection through its settings dialog, edits it and deletes it, each undoable.</summary>
        [Fact]
        public void ConnectionPopupAddsEditsAndDeletesASqlConnection()
        {
            string strPath = TempProject("FoxtrotSql");
            using (var frm = NewFormWithSession())
            {
                NewTask(frm, strPath, 0);
                CProject objProject = Session(frm).Project;
                AnswerDialog(frmDialog => ((LandeZa.CSQLConnection)((PropertyGrid)frmDialog.Controls.Find("grdSettings", true)[0]).SelectedObject).Database = "orders");
                Menu(frm, "mnuPopupSQLAdd");
                LandeZa.CSQLConnection objConnection = objProject.SQLConnections["A"];
                Assert.Equal("orders", objConnection.Database);
                Find<ucItemsView>(frm).SelectedItem = objConnection;
                AnswerDialog(frmDialog => ((LandeZa.CSQLConnection)((PropertyGrid)frmDialog.Controls.Find("grdSettings", true)[0]).SelectedObject).Database = "sales");
                Menu(frm, "mnuPopupSQLEdit");
                Assert.Equal("sales", objProject.SQLConnections["A"].Database);
                Menu(frm, "mnuPopupSQLDuplicate");
                Assert.Equal("sales", objProject.SQLConnections["B"].Database);
                Menu(frm, "mnuPopupSQLDelete");
                Assert.Equal(1, objProject.SQLConnections.Count);
                Call(frm, "tbrMain_ItemClicked", ValleMex.ccToolbar.genmToolbarItemType.Button, "btnUndo", default(System.Drawing.Rectangle));
                Assert.Equal(2, objProject.SQLConnections.Count);
            }
            File.Delete(strPath);
        }

        /// <summary>A session that asks for a project item to be added gets the Add of that item's popup.</summary>
        [Fact]
        public void SessionsPromptToAddAnItemRunsThePopupsAdd()
        {
            string strPath = TempProject("FoxtrotPromptAdd");
            using (var frm = NewFormWithSession())
            {
                NewTask(frm, strPath, 0);
                AnswerDialog(frmDialog => Settings<FOXTechSlack.CSlackConnection>(frmDialog).SlackName = "team");
                Session(frm).PromptUserToAddProjectItem(genmViewCenterView.genmvwSlackConnections);
                Assert.Equal("team", Session(frm).Project.SlackConnections.get_SlackConnection("A").SlackName);
            }
            File.Delete(strPath);
        }

        /// <summary>Import lists the other project's items in an items view; the ticked task is copied in.</summary>
        [Fact]
        public void ImportCopiesTheTickedTaskFromAnotherProject()
        {
            string strFrom = TempProject("FoxtrotLib"), strPath = TempProject("FoxtrotImport");
            var objLibrary = new CProject { FullPath = strFrom };
            objLibrary.AddTask("Shared", genmTaskType.taskNormal, "", "", "", false, false, false, false, false);
            objLibrary.AddTask("Other", genmTaskType.taskNormal, "", "", "", false, false, false, false, false);
            Assert.True(objLibrary.SaveProject());
            using (var frm = NewFormWithSession())
            {
                NewTask(frm, strPath, 0);
                AnswerDialog(frmDialog =>
                {
                    var lstImport = (CheckedListBox)frmDialog.Controls.Find("lstImport", true)[0];
                    lstImport.SetItemChecked(lstImport.Items.Cast<string>().ToList().FindIndex(o => o.EndsWith(": Shared")), true);
                });
                Call(frm, "ImportFromProject", strFrom);
                Assert.True(Session(frm).Project.TaskExists("Shared"));
                Assert.False(Session(frm).Project.TaskExists("Other"));
            }
            File.Delete(strFrom);
            File.Delete(strPath);
        }

        /// <summary>Editing a linked project ticks the library's task in; deleting the link takes it out again.</summary>
        [Fact]
        public void LinkedProjectsPopupImportsTheTickedItemsAndDeleteRemovesThem()
        {
            string strFrom = TempProject("FoxtrotLinked"), strPath = TempProject("FoxtrotLinking");
            var objLibrary = new CProject { FullPath = strFrom };
            objLibrary.AddTask("Shared", genmTaskType.taskNormal, "", "", "", false, false, false, false, false);
            Assert.True(objLibrary.SaveProject());
            using (var frm = NewFormWithSession())
            {
                NewTask(frm, strPath, 0);
                CProject objProject = Session(frm).Project;
                Assert.True(objProject.LinkedProjects.AddLinkedProjectByName("Lib", strFrom, new Dictionary<genmViewCenterView, Tuple<List<object>, List<bool>>>()));
                Find<ucItemsView>(frm).SelectedItem = objProject.LinkedProjects["Lib"];
                AnswerDialog(frmDialog => ((CheckedListBox)frmDialog.Controls.Find("lstImport", true)[0]).SetItemChecked(0, true));
                Menu(frm, "mnuPopupLinkedProjectsEdit");
                Assert.True(objProject.TaskExists("Shared"));
                Find<ucItemsView>(frm).SelectedItem = objProject.LinkedProjects["Lib"];
                Menu(frm, "mnuPopupLinkedProjectsDelete");
                Assert.False(objProject.TaskExists("Shared"));
            }
            File.Delete(strFrom);
            File.Delete(strPath);
        }

        /// <summary>The data popup edits and clears the selected field of the current record.</summary>
        [Fact]
        public void DataPopupEditsAndClearsTheSelectedField()
        {
            string strFolder = Path.Combine(Path.GetTempPath(), "FoxtrotDataEdit_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(strFolder);
            string strPath = Path.Combine(strFolder, "people.csv");
            File.WriteAllText(strPath, "NAME,CITY\r\nAnn,Oslo\r\n");
            using (var frm = NewFormWithSession())
            {
                Call(frm, "OpenData", strPath);
                Find<ucItemsView>(frm).SelectedItem = "CITY";
                AnswerDialog(frmPrompt => frmPrompt.Controls.Find("txtValue", true)[0].Text = "Paris");
                Menu(frm, "mnuPopupDataEdit");
                Assert.Equal("Paris", Session(frm).DataEng.FieldVal("CITY").ToString());
                Menu(frm, "mnuPopupDataClear");
                Assert.Equal("", Session(frm).DataEng.FieldVal("CITY", true).ToString());
            }
            Directory.Delete(strFolder, true);
        }

        /// <summary>The buttons popup adds a deployment button through its settings and edits its text.</summary>
        [Fact]
        public void ButtonsPopupAddsAndEditsADeploymentButton()
        {
            string strPath = TempProject("FoxtrotButton");
            using (var frm = NewFormWithSession())
            {
                NewTask(frm, strPath, 0);
                CPackage_Buttons colButtons = Session(frm).Project.IntegrationPackage.PackageButtons;
                AnswerDialog(frmDialog => Settings<CPackage_Button>(frmDialog).ButtonText = "Start");
                Menu(frm, "mnuPopupButtonsAdd");
                CPackage_Button objButton = colButtons.Cast<CPackage_Button>().Single();
                Assert.Equal("Start", objButton.ButtonText);
                Find<ucItemsView>(frm).SelectedItem = objButton;
                AnswerDialog(frmDialog => Settings<CPackage_Button>(frmDialog).ButtonText = "Go");
                Menu(frm, "mnuPopupButtonsEdit");
                Assert.Equal("Go", colButtons.ItemByGUID(objButton.GUID).ButtonText);
            }
            File.Delete(strPath);
        }

        /// <summary>A copied mouse move is pasted with a copy of its mouse sequence task.</summary>
        [Fact]
        public void PastedMouseMoveGetsItsOwnSequenceTask()
        {
            string strPath = TempProject("FoxtrotMouse");
            using (var frm = NewFormWithSession())
            {
                CTask objTask = NewTask(frm, strPath, 0);
                CProject objProject = Session(frm).Project;
                var objSequence = new CTask { TaskName = "Mouse Sequence S1" };
                Assert.True(objProject.AddTaskObj(objSequence, "", false, "", false));
                var objMove = new CAction { ActionType = genmAction.actMouseMove };
                objMove.ExtProp.SetValue("SEQGUID", objSequence.TaskGUID, true);
                objTask.AddAction(objMove, 0, false);
                Find<ucTaskEditor>(frm).SelectedActionsIndexes = new List<int> { 1 };
                Menu(frm, "mnuEditCopy");
                Menu(frm, "mnuEditPaste");
                string strNewGUID = objTask.get_Action(2).ExtProp.Value("SEQGUID").ToString();
                Assert.NotEqual(objSequence.TaskGUID, strNewGUID);
                FOXProject.CTaskGroup objGroup = null;
                Assert.NotNull(objProject.TaskByGUID(strNewGUID, ref objGroup));
            }
            File.Delete(strPath);
        }
        private static T Settings<T>(Form frmDialog)
        {
            return (T)((PropertyGrid)frmDialog.Controls.Find("grdSettings", true)[0]).SelectedObject;
        }

        /// <summary>The tasks popup renames the selected task and duplicates it.</summary>
        [Fact]
        public void TasksPopupEditsAndDuplicatesTheSelectedTask()
        {
            string strPath = TempProject("FoxtrotTaskEdit");
            using (var frm = NewFormWithSession())
            {
                CTask objTask = NewTask(frm, strPath, 1);
                CProject objProject = Session(frm).Project;
                Find<ucItemsView>(frm).SelectedItem = objTask;
                AnswerDialog(frmPrompt => frmPrompt.Controls.Find("txtValue", true)[0].Text = "Orders");
                Menu(frm, "mnuPopupTasksEdit");
                Assert.True(objProject.TaskExists("Orders"));
                Menu(frm, "mnuPopupTasksDuplicate");
                FOXProject.CTaskGroup objGroup = null;
                Assert.Equal(1, objProject.Task("Orders Copy", ref objGroup).ActionCount);
            }
            File.Delete(strPath);
        }

        /// <summary>The variables popup sets the selected variable's value and deletes it.</summary>
        [Fact]
        public void VariablesPopupEditsAndDeletesTheSelectedVariable()
        {
            string strPath = TempProject("FoxtrotVariable");
            using (var frm = NewFormWithSession())
            {
                NewTask(frm, strPath, 0);
                CProject objProject = Session(frm).Project;
                objProject.Variables.AddVariableByName("Total", genmVariableDataType.gintVTypeText, genmLanguage.English);
                Find<ucItemsView>(frm).SelectedItem = objProject.Variables.get_VariableByName("Total");
                AnswerDialog(frmPrompt => frmPrompt.Controls.Find("txtValue", true)[0].Text = "42");
                Menu(frm, "mnuPopupVariablesEdit");
                Assert.Equal("42", objProject.Variables.get_VariableByName("Total").Value(true).ToString());
                Menu(frm, "mnuPopupVariablesDelete");
                Assert.False(objProject.Variables.get_VariableExists("Total"));
            }
            File.Delete(strPath);
        }

        /// <summary>The credentials popup adds a credential through its settings and deletes it.</summary>
        [Fact]
        public void CredentialsPopupAddsAndDeletesACredential()
        {
            string strPath = TempProject("FoxtrotCredential");
            using (var frm = NewFormWithSession())
            {
                NewTask(frm, strPath, 0);
                CProject objProject = Session(frm).Project;
                AnswerDialog(frmDialog => Settings<FOXCore.CCredential>(frmDialog).Name = "Portal");
                Menu(frm, "mnuPopupPasswordsAdd");
                Find<ucItemsView>(frm).SelectedItem = objProject.Credentials.CredentialByName("Portal");
                Assert.NotNull(Find<ucItemsView>(frm).SelectedItem);
                Menu(frm, "mnuPopupPasswordsDelete");
                Assert.Null(objProject.Credentials.CredentialByName("Portal"));
            }
            File.Delete(strPath);
        }

        /// <summary>The lists popup adds a list through its settings and duplicates it.</summary>
        [Fact]
        public void ListsPopupAddsAndDuplicatesAList()
        {
            string strPath = TempProject("FoxtrotList");
            using (var frm = NewFormWithSession())
            {
                NewTask(frm, strPath, 0);
                CProject objProject = Session(frm).Project;
                AnswerDialog(frmDialog => Settings<FOXCore.CLookupList>(frmDialog).Name = "Codes");
                Menu(frm, "mnuPopupListsAdd");
                Find<ucItemsView>(frm).SelectedItem = objProject.LookupLists.LookupList("Codes");
                Menu(frm, "mnuPopupListsDuplicate");
                Assert.True(objProject.LookupLists.ItemExists("Codes Copy"));
            }
            File.Delete(strPath);
        }
    }
}
