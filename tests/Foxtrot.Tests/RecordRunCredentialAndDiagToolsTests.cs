using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using FOXControls;
using FOXEnum;
using FOXProject;
using ValleMex;
using Xunit;

namespace Foxtrot.Tests
{
    public partial class MainFormTests
    {
        /// <summary>
        /// Answers the next modal file dialog as a user does: types the folder of strPath and clicks
        /// Open, then its full path and Open (the folder first, as the dialog may start in one that
        /// is gone). A message box the dialog shows is closed, so the test fails instead of waiting.
        /// </summary>
        private static void AnswerFileDialog(string strPath)
        {
            int intStep = 0;
            bool blnRefused = false;
            EventHandler hdlIdle = null;
            hdlIdle = (sender, e) =>
            {
                Form frmModal = Application.OpenForms.Cast<Form>().LastOrDefault(o => o.Modal);
                if (frmModal == null || blnRefused) return;
                if (frmModal.GetType().Name.Contains("MessageBox"))
                {
                    blnRefused = true;
                    frmModal.Close();
                    return;
                }
                Find<ComboBox>(frmModal, o => o.DropDownStyle == ComboBoxStyle.DropDown).Text = intStep++ == 0 ? Path.GetDirectoryName(strPath) : strPath;
                Find<Button>(frmModal, o => o.Text.Replace("&", "") == "Open").PerformClick();
                if (blnRefused) frmModal.Close();
                if (blnRefused || intStep == 2) Application.Idle -= hdlIdle;
            };
            Application.Idle += hdlIdle;
        }

        private static string[] ListedItems<T>() where T : FOXDiag.frmDiag_View
        {
            Form frmView = Application.OpenForms.OfType<T>().Single(o => o.Visible);
            return ((ListBox)frmView.Controls.Find("lstItems", true)[0]).Items.Cast<string>().ToArray();
        }

        /// <summary>
        /// With a data file open, F5 runs the task once for each turned-on record, turns each off,
        /// and the info panel counts them; a turned-off record is skipped.
        /// </summary>
        [Fact]
        public void RunGoesRecordByRecordThroughTheTurnedOnRecords()
        {
            string strFolder = Path.Combine(Path.GetTempPath(), "FoxtrotRecords_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(strFolder);
            File.WriteAllText(Path.Combine(strFolder, "people.csv"), "NAME,DONE\r\nAnn,\r\nBob,\r\nCy,\r\nDee,\r\n");
            WithTask((frm, objTask) =>
            {
                var objAction = new CAction { ActionType = genmAction.SetField };
                objAction.ExtProp.SetValue("emPROP_Field_Field", "[!DONE]", true);
                objAction.ExtProp.SetValue("emPROP_Field_Value", "done [!NAME]", true);
                objTask.AddAction(objAction, 0, false);
                FOXCore.CEngine_Database objData = Session(frm).DataEng;
                Call(frm, "OpenData", Path.Combine(strFolder, "people.csv"));
                Menu(frm, "mnuDataTurnOnAllRecords");
                objData.MoveTo(4);
                Menu(frm, "mnuDataTurnOffCurrentRecord");
                objData.MoveTo(2);

                Assert.True(Find<ccToolbar>(frm, o => o.Name == "tbrMain").HandleHotkeys(Keys.F5));

                Assert.False(Session(frm).Run.RunSettings.Error_Action.ErrorOccurred, Session(frm).Run.RunSettings.Error_Action.ErrorDesc);
                Assert.Equal(new[] { "done Ann", "done Bob", "done Cy", "" }, Enumerable.Range(1, 4).Select(intRec => { objData.MoveTo(intRec); return Convert.ToString(objData.FieldVal("DONE")).Trim(); }));
                Assert.Equal(4, objData.MarkedRecords());
                Assert.Equal("3", Find<ccInfoPanel>(frm).RunsCompleted);
                Assert.Equal("0", Find<ccInfoPanel>(frm).RunsRemaining);
            });
            Directory.Delete(strFolder, true);
        }

        /// <summary>
        /// The credentials popup takes the typed password as plain text and stores its cipher text;
        /// Edit shows the plain password again.
        /// </summary>
        [Fact]
        public void CredentialsPopupStoresThePasswordAsCipherText()
        {
            WithTask((frm, objTask) =>
            {
                var objCredentials = Session(frm).Project.Credentials;
                var objAES = new FOXEncryption.CAESEncryption();
                AnswerDialog(frmDialog => { Settings<FOXCore.CCredential>(frmDialog).Name = "Db"; Settings<FOXCore.CCredential>(frmDialog).Password = "fox"; });
                Menu(frm, "mnuPopupPasswordsAdd");
                Assert.Equal("fox", objAES.Decrypt(objCredentials.CredentialByName("Db").Password));

                string strShown = null;
                Find<ucItemsView>(frm).SelectedItem = objCredentials.CredentialByName("Db");
                AnswerDialog(frmDialog => { strShown = Settings<FOXCore.CCredential>(frmDialog).Password; Settings<FOXCore.CCredential>(frmDialog).Password = "fox2"; });
                Menu(frm, "mnuPopupPasswordsEdit");
                Assert.Equal("fox", strShown);
                Assert.Equal("fox2", objAES.Decrypt(objCredentials.CredentialByName("Db").Password));
            });
        }

        /// <summary>Close Project leaves no changes to save, so Exit asks nothing.</summary>
        [Fact]
        public void CloseProjectLeavesTheProjectClean()
        {
            WithTask((frm, objTask) =>
            {
                Menu(frm, "mnuProjectCloseProject");
                Assert.Equal("", Session(frm).Project.FullPath);
                Assert.False(Session(frm).Project.Dirty.Dirty);
            }, 1);
        }

        /// <summary>
        /// The diagnostics windows list their items: the paused run's stack levels, its loop
        /// trackers, the session's history rows, the unlocker's state and the emulator definitions.
        /// </summary>
        [Fact]
        public void DiagnosticsWindowsListTheirItems()
        {
            string strLog = Path.Combine(Path.GetTempPath(), "FoxtrotHistory_" + Guid.NewGuid().ToString("N") + ".mdb");
            WithTask((frm, objTask) =>
            {
                objTask.get_Action(2).Breakpoint = true;
                Assert.True(Find<ccToolbar>(frm, o => o.Name == "tbrMain").HandleHotkeys(Keys.F5));
                Session(frm).Run.LoopTrackers.AddLoopTracker(new CAction { ActionType = genmAction.actLoop }, true, 1, false).TotalIterations = 3;
                var objStarter = (FOXSession.CSessionStarter)typeof(frmMain).GetProperty("mobjSessionStarter", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(frm);
                FOXCore.CHistoryLogger objLogger = objStarter.HistoryLogger;
                Assert.True(FOXCore.CCorePrep.PrepCoreFile(strLog, "FTSystem.sql"));
                objLogger.StartSessionHistoryRecord(strLog, "Foxtrot", "1", "0", genmLicenseType.GENM_LICENSETYPE_FOXTROT);
                objLogger.IsHistoryLoggingAllowed = true;
                objLogger.IsHistoryLoggingOn = true;
                objLogger.LogHistory(genmHistoryEventID.eCloseDatabase, "orders.mdb");

                foreach (string strKey in new[] { "mnuToolsStack", "mnuToolsLoopTrackers", "mnuToolsHistory", "mnuToolsUnlockerStatus", "mnuTechnology_Emulators_Dictionary" })
                {
                    Call(frm, "tbrDiag_MenuItemClicked", strKey, "", false);
                }
                Assert.Equal(new[] { "1: " + objTask.TaskName + ", line 2" }, ListedItems<FOXDiag.frmDiag_Stack>());
                Assert.Matches(": iteration 0 of 3, level 1$", ListedItems<FOXDiag.frmDiag_LoopTrackers>().Single());
                Assert.Contains("orders.mdb", ListedItems<FOXDiag.frmDiag_History>().Single());
                FOXWin32.CWin32Helper objWin32 = Session(frm).FTWin32Helper;
                Assert.Equal(new[] { "Installed: " + objWin32.IsFoxtrotCredentialProviderInstalled(), "Registered: " + objWin32.IsFoxtrotCredentialProviderRegistered() }, ListedItems<FOXDiag.frmDiag_UnlockerStatus>());
                Assert.Contains(ListedItems<FOXDiag.frmDiag_EmulatorDictionary>(), o => o.StartsWith("BlueZone Mainframe ("));
            }, 2);
            File.Delete(strLog);
        }

        /// <summary>Tools > Decrypt File asks for the user's password, then writes the trace file's lines decrypted beside it.</summary>
        [Fact]
        public void DecryptFileDecryptsATraceFileLineByLine()
        {
            // The folder stays: Mono's file dialogs start in the last one used, and one that is gone stops them.
            string strFolder = Path.Combine(Path.GetTempPath(), "FoxtrotDecryptTest");
            Directory.CreateDirectory(strFolder);
            string strTrace = Path.Combine(strFolder, "Trace" + Guid.NewGuid().ToString("N") + ".txt");
            var objAES = new FOXEncryption.CAESEncryption();
            File.WriteAllText(strTrace, "\r\n" + objAES.Encrypt("[LineNumber],[Time]") + "\r\n" + objAES.Encrypt("1,10:00,frmMain,Load,started") + "\r\n");
            using (var frm = NewFormWithSession())
            {
                Session(frm).CurrentUser.Password = "pw";
                Call(frm, "tbrDiag_MenuItemClicked", "mnuToolsDecrypter_File", "", false);
                var ctlPassword = Find<ucPassword>(frm);
                Find<ucTextbox>(ctlPassword).Text = "pw";
                AnswerFileDialog(strTrace);
                Find<ccButton>(ctlPassword).PerformClick();
            }
            Assert.Equal(new[] { "", "[LineNumber],[Time]", "1,10:00,frmMain,Load,started" }, File.ReadAllLines(strTrace + ".decrypted.txt"));
            File.Delete(strTrace);
            File.Delete(strTrace + ".decrypted.txt");
        }
    }
}
