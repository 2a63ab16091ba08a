/*
 * Checks the viewer's dictation recorder against the dictation files the test server keeps for
 * user 7. Command 12 opens the recorder for a patient and diagnosis and loads any stored audio,
 * command 13 closes it, and real key presses record, stop and finish. The .txt file beside each
 * .raw file holds sample rate, bits, channels and state, separated by spaces.
 */
using System;
using System.IO;
using System.Windows.Forms;
using WelroNex.MireVia.Ui;
using Xunit;

namespace ImageProWebViewer.Tests
{
    /// <summary>
    /// The recorder in the viewer: commands 12 and 13 and the hotkeys, with the dictation service of
    /// the stand-in server (user 7).
    /// </summary>
    public class RecorderTests
    {
        /// <summary>
        /// Follows the server's patid_diaid_userid.raw naming with user 7, so a test can seed audio
        /// the service will hand out or inspect what it stored.
        /// </summary>
        private static string Stored(int patid, int diaid)
        {
            return Path.Combine(Servers.Data, "dictate", string.Format("{0}_{1}_7.raw", patid, diaid));
        }

        [Fact]
        public void RecorderInitLoadsTheStoredDictationAndTheGridGivesItRoom()
        {
            // 64000 bytes at 16000 Hz, 16 bits and one channel is 32000 bytes a second, so 2
            // seconds, hence the total of "00:02" below.
            File.WriteAllBytes(Stored(100, 200), new byte[64000]);
            File.WriteAllText(Path.ChangeExtension(Stored(100, 200), ".txt"), "16000 16 1 2");
            using (Viewer viewer = new Viewer())
            {
                RecControl recorder = viewer.Find<RecControl>("recControl1");
                // With only the patient field the recorder stays hidden, and a patient id that is
                // not a number throws FormatException back through Ui.Run.
                viewer.Do(12, "|100");
                Assert.False(Ui.Run(() => recorder.Visible));
                Assert.Throws<FormatException>(() => viewer.Do(12, "|x|200"));
                viewer.Do(12, "|100|200");
                Assert.True(Ui.Run(() => recorder.Visible));
                Assert.Equal(RecControl.enumStatus.eReady, Ui.Run(() => recorder.Status));
                Assert.Equal("00:00 / 00:02", viewer.Find<Label>("lblCurTotalTime").Text);
                // When the recorder is shown, the grid's panel starts right below it.
                Assert.Equal(Ui.Run(() => recorder.Bottom), Ui.Run(() => viewer.Find<Panel>("panel1").Top));
            }
        }

        [Fact]
        public void RecorderCloseHidesItStoresNothingAndGivesTheGridItsRoomBack()
        {
            using (Viewer viewer = new Viewer())
            {
                RecControl recorder = viewer.Find<RecControl>("recControl1");
                Panel panel = viewer.Find<Panel>("panel1");
                int top = Ui.Run(() => panel.Top);
                viewer.Do(12, "|101|201");
                // Nothing is stored for patient 101 and diagnosis 201, so the total time is zero.
                Assert.Equal("00:00 / 00:00", viewer.Find<Label>("lblCurTotalTime").Text);
                viewer.Do(13);
                Assert.False(Ui.Run(() => recorder.Visible));
                Assert.Equal(RecControl.enumStatus.eNotReady, Ui.Run(() => recorder.Status));
                Assert.Equal(top, Ui.Run(() => panel.Top));
                Assert.False(File.Exists(Stored(101, 201)));
            }
        }

        [Fact]
        public void HotkeysRecordStopAndFinish()
        {
            using (Viewer viewer = new Viewer())
            {
                RecControl recorder = viewer.Find<RecControl>("recControl1");
                IntPtr window = Ui.Run(() => viewer.Form.Handle);
                viewer.Do(12, "|102|202");
                Func<RecControl.enumStatus> status = () => Ui.Run(() => recorder.Status);
                // ctrl+alt+z toggles between recording and ready, F7 records, F8 stops and
                // shift+F8 records again.
                Ui.Keys(window, "ctrl+alt+z");
                Assert.Equal(RecControl.enumStatus.eRecording, status());
                Ui.Keys(window, "ctrl+alt+z");
                Assert.Equal(RecControl.enumStatus.eReady, status());
                Ui.Keys(window, "F7");
                Assert.Equal(RecControl.enumStatus.eRecording, status());
                Ui.Keys(window, "F8");
                Assert.Equal(RecControl.enumStatus.eReady, status());
                Ui.Keys(window, "shift+F8");
                Assert.Equal(RecControl.enumStatus.eRecording, status());
                // Only the registered modifiers fit.
                Ui.Keys(window, "ctrl+F8");
                Assert.Equal(RecControl.enumStatus.eRecording, status());
                Ui.Keys(window, "ctrl+alt+x");
                // ctrl+alt+x finishes: event 1 arrives later, hence WaitFor, and the written audio
                // is kept with state 1 as the last field of its .txt file.
                Ui.WaitFor(() => viewer.Events.Count > 0);
                Assert.Equal(new[] { 1 }, viewer.Events);
                Assert.True(new FileInfo(Stored(102, 202)).Length > 0);
                Assert.Equal("16000 16 1 1", File.ReadAllText(Path.ChangeExtension(Stored(102, 202), ".txt")));
            }
        }
    }
}
