/*
 * Checks that the mouse recorder captures real pointer input on another window and that pasting
 * the recording gives a mouse-move action tied to a sequence task of the recorded events. The test
 * opens the recorder from the Tools menu and parks the cursor over a second form. It clicks Start,
 * then sends real input with xdotool, pumping messages before each step so the recorder's timer
 * sees every state. After Stop and Paste, it finds the sequence task through the pasted action's
 * SEQGUID and compares each event's name and screen coordinates.
 */
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using FOXControls;
using FOXEnum;
using FOXProject;
using Xunit;

namespace Foxtrot.Tests
{
    public partial class MainFormTests
    {
        /// <summary>
        /// Tools > Record Mouse records the pointer's moves and a click on another window between
        /// Start and Stop, and the Edit menu pastes them as a mouse move with its mouse sequence.
        /// </summary>
        [Fact]
        public void RecordedMouseSequencePastesAsAMouseMove()
        {
            // The recorder samples the pointer on its timer: the form's messages run for 300 ms.
            void Pump() { for (var objWatch = Stopwatch.StartNew(); objWatch.ElapsedMilliseconds < 300; Thread.Sleep(10)) Application.DoEvents(); }
            WithTask((frm, objTask) =>
            {
                Menu(frm, "mnuToolsRecordMouse");
                frmMouseRoutine frmRecorder = Application.OpenForms.OfType<frmMouseRoutine>().Single();
                // The second form sits 20 pixels right of the recorder, so the recorded click
                // lands on a window other than the recorder.
                using (var frmOther = new Form { StartPosition = FormStartPosition.Manual, Location = new Point(frmRecorder.Right + 20, 20), Size = new Size(200, 200) })
                {
                    frmOther.Show();
                    // Every expected coordinate derives from this point: client (50, 50) of the
                    // second form converted to screen coordinates.
                    Point ptAt = frmOther.PointToScreen(new Point(50, 50));
                    Cursor.Position = ptAt;
                    Find<Button>(frmRecorder, o => o.Name == "btnStart").PerformClick();
                    // A left press and release at the start point, then a relative move; with ptAt
                    // at (300, 100) the final move is expected at (330, 120).
                    foreach (string strStep in new[] { "mousedown 1", "mouseup 1", "mousemove_relative 30 20" })
                    {
                        Pump();
                        Process.Start("xdotool", strStep).WaitForExit();
                    }
                    // The last move must be sampled before Stop, or the fourth expected event is
                    // missing.
                    Pump();
                    Find<Button>(frmRecorder, o => o.Name == "btnStop").PerformClick();
                    Menu(frm, "mnuEditPaste");
                    CAction objPasted = objTask.get_Action(1);
                    Assert.Equal(genmAction.actMouseMove, objPasted.ActionType);
                    CTaskGroup objGroup = null;
                    // The sequence is looked up by the GUID stored in the pasted action;
                    // TaskByGUID also fills objGroup through the ref argument.
                    CTask objSequence = Session(frm).Project.TaskByGUID(objPasted.ExtProp.Value("SEQGUID").ToString(), ref objGroup);
                    // The first MouseMove comes from the cursor placed before Start, so all four
                    // events are expected in this order.
                    Assert.Equal(new[] { $"MouseMove {ptAt.X} {ptAt.Y}", $"LeftButtonDown {ptAt.X} {ptAt.Y}", $"LeftButtonUp {ptAt.X} {ptAt.Y}", $"MouseMove {ptAt.X + 30} {ptAt.Y + 20}" },
                                 objSequence.Actions.Cast<CAction>().Select(o => $"{o.ExtProp.Value("MOUSEEVENT")} {o.ExtProp.Value("SCREENX")} {o.ExtProp.Value("SCREENY")}"));
                }
            });
        }
    }
}
