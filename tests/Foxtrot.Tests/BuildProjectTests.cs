using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using FOXControls;
using FOXProject;
using ValleMex;
using Xunit;

namespace Foxtrot.Tests
{
    public partial class MainFormTests
    {
        /// <summary>
        /// Picks strName in the builder bar with a double click; the settings dialog that opens gets
        /// the named values given (each added by name first), then OK.
        /// </summary>
        private static void AddThroughBuilderBar(frmMain frm, string strName, params string[] arySettings)
        {
            var lstActions = Find<ListBox>(Find<ucBuilderBar>(frm), o => o.Name == "lstActions");
            lstActions.SelectedItem = lstActions.Items.Cast<object>().Single(o => o.ToString() == strName);
            AnswerDialog(frmDialog =>
            {
                var grdSettings = (PropertyGrid)frmDialog.Controls.Find("grdSettings", true)[0];
                for (int intSetting = 0; intSetting < arySettings.Length; intSetting += 2)
                {
                    TypeDescriptor.GetProperties(grdSettings.SelectedObject)["Add Setting"].SetValue(grdSettings.SelectedObject, arySettings[intSetting]);
                    TypeDescriptor.GetProperties(grdSettings.SelectedObject)[arySettings[intSetting]].SetValue(grdSettings.SelectedObject, arySettings[intSetting + 1]);
                }
            });
            typeof(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(lstActions, new object[] { EventArgs.Empty });
        }

        /// <summary>
        /// A project built in the main window: the builder bar adds a Set Variable, an If with its
        /// End If and a Delay inside it, each after the line selected last, with the settings given
        /// in the dialog; the task editor lists them indented; Undo takes back an edit and an add and
        /// Redo puts them back; the items view lists the variable, and F5 sets it.
        /// </summary>
        [Fact]
        public void BuilderBarAddsActionsThatTheTaskEditorShowsAndTheRunUses()
        {
            string strPath = TempProject("FoxtrotBuild");
            using (var frm = NewFormWithSession())
            {
                Assert.True((bool)Call(frm, "NewProject", strPath));
                CTask objTask = Session(frm).Project.CurrentTask;
                AnswerDialog(frmPrompt => frmPrompt.Controls.Find("txtValue", true)[0].Text = "Greeting");
                Menu(frm, "mnuPopupVariablesAdd");
                AddThroughBuilderBar(frm, "Set Variable", "genmConstSetVariableDestination", "[%Greeting]", "genmConstSetVariableValue", "Hello");
                AddThroughBuilderBar(frm, "If");
                AddThroughBuilderBar(frm, "Delay", "WAITSECONDS", "0");
                var grdActions = Find<ucGrid>(Find<ucTaskEditor>(frm));
                Assert.Equal(new[] { "Set Variable", "If", "    Delay", "End Of If" }, Enumerable.Range(1, grdActions.RowCount).Select(intRow => grdActions.GetCellText(intRow, 3)));
                Assert.Contains("[%Greeting]", grdActions.GetCellText(1, 4));

                var tbrMain = Find<ccToolbar>(frm, o => o.Name == "tbrMain");
                Call(frm, "tbrMain_ItemClicked", ccToolbar.genmToolbarItemType.Button, "btnUndo", default(System.Drawing.Rectangle));
                Assert.False(objTask.get_Action(3).ExtProp.PropertyExists("WAITSECONDS"));
                Call(frm, "tbrMain_ItemClicked", ccToolbar.genmToolbarItemType.Button, "btnUndo", default(System.Drawing.Rectangle));
                Assert.Equal(3, grdActions.RowCount);
                Call(frm, "tbrMain_ItemClicked", ccToolbar.genmToolbarItemType.Button, "btnRedo", default(System.Drawing.Rectangle));
                Call(frm, "tbrMain_ItemClicked", ccToolbar.genmToolbarItemType.Button, "btnRedo", default(System.Drawing.Rectangle));
                Assert.Equal("0", objTask.get_Action(3).ExtProp.Value("WAITSECONDS"));
                Assert.Equal(4, grdActions.RowCount);

                Find<ComboBox>(Find<ucItemsView>(frm), o => o.Name == "cboView").SelectedItem = "Variables";
                var grdItems = Find<ucGrid>(Find<ucItemsView>(frm));
                Assert.Equal("Greeting", grdItems.GetCellText(1, 1));
                Assert.True(tbrMain.HandleHotkeys(Keys.F5));
                Assert.Equal("Hello", Convert.ToString(Session(frm).Project.Variables.get_Variable("Greeting").Value(true)));
                Assert.Equal("Hello", grdItems.GetCellText(1, 2));
            }
            File.Delete(strPath);
        }
    }
}
