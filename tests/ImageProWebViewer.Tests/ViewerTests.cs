/*
 * Drives the viewer through its numbered commands and through input raised on its grid, each test
 * on its own Viewer, and checks the window, the grid's rows and styles and what the engine's
 * folders hold afterwards. Patients, studies, series and images go in by commands 7 to 11 or
 * AddPatient and are shown by command 5. Commands 14 and 15, double clicks and drags then open
 * series in folders. Thumbnails and reports come over HTTP from the test server's data folder, so
 * some checks wait for rows to change height instead of reading them at once.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using ImageProWebViewer.Befund;
using WelroNex.MireVia.Ui;
using Xunit;

namespace ImageProWebViewer.Tests
{
    /// <summary>
    /// The viewer's commands (Programm) and its window (UIMain), with the engine stand-in.
    /// </summary>
    public class ViewerTests
    {
        /// <summary>
        /// Study rows begin with the study date in the current culture's short format, so the
        /// expected text is built the same way rather than fixed.
        /// </summary>
        private static readonly string Thorax = new DateTime(2020, 1, 1).ToShortDateString() + ": CT Thorax";
        private static readonly string Abdomen = new DateTime(2020, 1, 2).ToShortDateString() + ": CT Abdomen";

        /// <summary>
        /// Raises one of the grid's own protected event methods, as its window does on input.
        /// </summary>
        private static void Raise(Control control, string method, EventArgs e)
        {
            // Looks the protected method up on Control and invokes it on the window's thread; the
            // call dispatches to the grid's override, so its own mouse and click handling runs as
            // it does for real input.
            Ui.Run(() => typeof(Control).GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(control, new object[] { e }));
        }

        [Fact]
        public void StartShowsTheWindowFittedToTheEngineArea()
        {
            using (Viewer viewer = new Viewer())
            {
                Assert.True(Ui.Run(() => viewer.Form.Visible));
                // Command 1 fits the form to the engine's area, 300 x 600 at the origin, gives its
                // handle to the engine as the engine's window and leaves the recorder hidden.
                Assert.Equal(new Rectangle(0, 0, 300, 600), Ui.Run(() => viewer.Form.Bounds));
                Assert.Equal(4, IP.GetFolderCount());
                Assert.Equal(Ui.Run(() => viewer.Form.Handle), IP.ipGetHImageProWnd());
                Assert.False(Ui.Run(() => viewer.Find<Control>("recControl1").Visible));
            }
        }

        [Fact]
        public void StopClosesTheWindowAndAStartAfterItOpensANewOne()
        {
            Viewer viewer = new Viewer();
            UIMain first = viewer.Form;
            viewer.Do(2);
            // Command 2 disposes the window; command 5 with no window open goes through without
            // throwing, and a later command 1 builds a new UIMain.
            Assert.True(first.IsDisposed);
            Assert.Empty(Ui.Run(() => Application.OpenForms.OfType<UIMain>().ToArray()));
            viewer.Do(5);
            viewer.Do(1);
            Assert.NotSame(first, viewer.Form);
            viewer.Dispose();
        }

        [Fact]
        public void DisplayShowsLabelStudiesSeriesAndThumbnails()
        {
            using (Viewer viewer = new Viewer())
            {
                viewer.AddPatient();
                viewer.Do(5);
                Assert.Equal("Doe^John, 01.03.1950", viewer.Find<Label>("lblPat").Text);
                // Each study row counts its series, each series row (indented, with the series
                // number given to command 9) counts its images, and the closing row counts studies
                // in both columns.
                Assert.Equal(new[] { Thorax + "|2", "  2 Serie A|1", "  3 Serie B|1", Abdomen + "|1", "  1 Serie C|1", "2 Studie(n)|2 Studie(n)" }, viewer.Rows());
                // The thumbnails fit 50 x 50: 120 x 80 comes as 50 x 33, 64 x 128 as 25 x 50.
                Ui.WaitFor(() => viewer.Grid.Rows[2].Height == 33 && viewer.Grid.Rows[3].Height == 50);
                // Serie C's image 1.2.4.1.1 has no file in the data folder, so the server answers
                // 404; the pause lets that request end before checking that row 5 keeps the plain
                // height of 21.
                System.Threading.Thread.Sleep(500);
                Assert.Equal(21, Ui.Run(() => viewer.Grid.Rows[5].Height));
            }
        }

        [Fact]
        public void ClearEmptiesLabelAndGrid()
        {
            using (Viewer viewer = new Viewer())
            {
                viewer.AddPatient();
                viewer.Do(5);
                viewer.Do(3);
                viewer.Do(5);
                Assert.Equal("", viewer.Find<Label>("lblPat").Text);
                // Command 3 drops the patient data, so the next command 5 leaves only the grid's
                // header row.
                Assert.Equal(1, Ui.Run(() => viewer.Grid.Rows.Count));
            }
        }

        [Fact]
        public void LayoutPassesTheStringAndFitsTheWindowAgain()
        {
            using (Viewer viewer = new Viewer())
            {
                Ui.Run(() => viewer.Form.SetBounds(40, 40, 280, 500));
                // After the window was moved and shrunk, command 4 passes the layout on and fits
                // the window to 300 x 600 at the origin again.
                viewer.Do(4, "<layout rows=\"2\"/>");
                Assert.Equal(new Rectangle(0, 0, 300, 600), Ui.Run(() => viewer.Form.Bounds));
            }
        }

        [Fact]
        public void AddPatientTakesIdDateNameAndIgnoresTooFewFields()
        {
            using (Viewer viewer = new Viewer())
            {
                // Two fields are too few, so this call is ignored without an error; the birth date
                // 1950-03-01 is then shown as 01.03.1950 after the name.
                viewer.Do(7, "|P1|1950-03-01");
                viewer.Do(7, "|P1|1950-03-01|Doe^John");
                viewer.Do(8, "|P1|1.2.3|ACC1|CT Thorax|2020-01-01|CT|11|");
                viewer.Do(5);
                Assert.Equal("Doe^John, 01.03.1950", viewer.Find<Label>("lblPat").Text);
                Assert.Equal(new[] { Thorax + "|0", "1 Studie(n)|1 Studie(n)" }, viewer.Rows());
                // A date that does not parse throws FormatException, which Ui.Run rethrows on the
                // test thread.
                Assert.Throws<FormatException>(() => viewer.Do(7, "|P2|no date|X"));
            }
        }

        [Fact]
        public void StudiesAreAddedOnlyOnceAndOnlyForAKnownPatient()
        {
            using (Viewer viewer = new Viewer())
            {
                viewer.Do(7, "|P1|1950-03-01|Doe^John");
                viewer.Do(8, "|P1|1.2.3|ACC1|CT Thorax|2020-01-01|CT|11|");
                // Study UID 1.2.3 again, even under another accession, is not added twice; patient
                // P9 is unknown, the next call has too few fields, and the series names study
                // 1.2.9 that was never added, so all four are dropped and one study with no series
                // remains.
                viewer.Do(8, "|P1|1.2.3|ACC9|other|2020-01-01|CT|19|");
                viewer.Do(8, "|P9|1.2.5|ACC5|unknown patient|2020-01-01|CT|15|");
                viewer.Do(8, "|P1|1.2.6|too few");
                viewer.Do(9, "|1.2.9|1.2.9.1|unknown study|1|29");
                viewer.Do(5);
                Assert.Equal(new[] { Thorax + "|0", "1 Studie(n)|1 Studie(n)" }, viewer.Rows());
            }
        }

        [Fact]
        public void XmlAddsPatientStudySeriesAndImages()
        {
            using (Viewer viewer = new Viewer())
            {
                // Each element carries in its value attribute the same pipe-separated fields that
                // AddPatient passes to commands 7 to 10; the element named other matches none of
                // them and is skipped.
                viewer.Do(11, "<patient value=\"|P1|1950-03-01|Doe^John\"/><study value=\"|P1|1.2.3|ACC1|CT Thorax|2020-01-01|CT|11|\"/>"
                    + "<serie value=\"|1.2.3|1.2.3.1|Serie A|2|21\"/><other value=\"x\"/><image value=\"|1.2.3.1|1.2.3.1.1|1|1\"/>");
                viewer.Do(5);
                Assert.Equal("Doe^John, 01.03.1950", viewer.Find<Label>("lblPat").Text);
                Assert.Equal(new[] { Thorax + "|1", "  2 Serie A|1", "1 Studie(n)|1 Studie(n)" }, viewer.Rows());
            }
        }

        [Fact]
        public void ReportsAreListedOnceAndShownAsTheServerSendsThem()
        {
            using (Viewer viewer = new Viewer())
            {
                Button button = viewer.Find<Button>("btnBefund");
                Assert.False(Ui.Run(() => button.Visible));
                // r1.txt comes twice and is listed once, and "{x}" and the empty string add no
                // entry, since the list below holds just the two URLs.
                foreach (string url in new[] { Servers.Url + "r1.txt", Servers.Url + "r2.txt", Servers.Url + "r1.txt", "{x}", "" })
                    viewer.Do(6, url);
                Assert.True(Ui.Run(() => button.Visible));
                // A second round checks that opening the list again neither adds nor loses
                // entries.
                for (int round = 0; round < 2; round++)
                {
                    // The click is posted rather than run, so the test thread goes on at once and
                    // polls until a UIReport form is open.
                    Ui.Post(() => button.PerformClick());
                    Ui.WaitFor(() => Application.OpenForms.OfType<UIReport>().Any());
                    string[] shown = Ui.Run(() =>
                    {
                        UIReport dialog = Application.OpenForms.OfType<UIReport>().Single();
                        ListBox list = (ListBox)dialog.Controls.Find("lstReports", true)[0];
                        // Selecting the second entry loads r2.txt from the server as a plain file,
                        // whose text is "Befund zwei".
                        list.SelectedIndex = 1;
                        string text = dialog.Controls.Find("txtReport", true)[0].Text;
                        string[] items = list.Items.Cast<string>().Concat(new[] { text }).ToArray();
                        dialog.Close();
                        return items;
                    });
                    Assert.Equal(new[] { Servers.Url + "r1.txt", Servers.Url + "r2.txt", "Befund zwei" }, shown);
                }
            }
        }

        [Fact]
        public void OpenAllFoldersPutsEachUnshownSeriesIntoAFreeFolder()
        {
            using (Viewer viewer = new Viewer())
            {
                viewer.AddPatient();
                viewer.Do(5);
                viewer.Do(14);
                // Series 21, 22 and 23 get one folder each, 0, 1 and 2, and folder 3 stays closed.
                Assert.Equal(new[] { 21, 22, 23 }, Enumerable.Range(0, 3).Select(f => IP.GetFolderData(f).Single()).ToArray());
                Assert.False(IP.IsFolderOpen(3));
                // Shown series are left alone.
                viewer.Do(14);
                Assert.False(IP.IsFolderOpen(3));
            }
            using (Viewer viewer = new Viewer())
            {
                viewer.AddPatient();
                viewer.Do(5);
                // A folder that the engine opened by itself holds no folder data.
                Ui.Run(() => IP.ipOpenFileFolder(0, "own.dcm"));
                // Folder 0 is taken but holds no folder data, so command 14 passes over it and the
                // three series land in folders 1 to 3.
                viewer.Do(14);
                Assert.Equal(new[] { 21, 22, 23 }, Enumerable.Range(1, 3).Select(f => IP.GetFolderData(f).Single()).ToArray());
            }
        }

        [Fact]
        public void OpenAllImagesInOneFolderOpensEachAccessionNumber()
        {
            using (Viewer viewer = new Viewer())
            {
                viewer.AddPatient();
                // A second study under accession ACC1 (id 17, no series) joins the first in folder
                // 0, which then holds 11, 21, 22, 17 and the two images of series A and B; ACC2
                // gets folder 1 with 12 and 23, and folder 2 stays closed.
                viewer.Do(8, "|P1|1.2.7|ACC1|CT Thorax 2|2020-01-03|CT|17|");
                viewer.Do(5);
                viewer.Do(15);
                Assert.Equal(new[] { 11, 21, 22, 17 }, IP.GetFolderData(0));
                Assert.Equal(2, IP.GetImageCount(0));
                Assert.Equal(new[] { 12, 23 }, IP.GetFolderData(1));
                Assert.False(IP.IsFolderOpen(2));
            }
        }

        [Fact]
        public void DoubleClickAndDragOpenTheRowInTheActiveFolder()
        {
            using (Viewer viewer = new Viewer())
            {
                viewer.AddPatient();
                viewer.Do(5);
                Ui.WaitFor(() => viewer.Grid.Rows[2].Height == 33 && viewer.Grid.Rows[3].Height == 50);
                Control grid = viewer.Grid;
                // A drag from the series C row (header 21, rows 21, 21, 33, 50, 21 high): the engine
                // drops it on its active folder.
                Raise(grid, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, 20, 150, 0));
                Raise(grid, "OnMouseMove", new MouseEventArgs(MouseButtons.Left, 0, 20, 155, 0));
                Assert.Equal(new[] { 23 }, IP.GetFolderData(0));
                Assert.Equal(new[] { "Default", "Default", "Default", "Default", "Active" }, Enumerable.Range(1, 5).Select(viewer.RowStyle).ToArray());
                // Double click on the study row: the study and its series.
                Raise(grid, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, 20, 30, 0));
                Raise(grid, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, 20, 30, 0));
                Raise(grid, "OnDoubleClick", EventArgs.Empty);
                Assert.Equal(new[] { 11, 21, 22 }, IP.GetFolderData(0));
                Assert.Equal(new[] { "Active", "Active", "Active", "Default", "Default" }, Enumerable.Range(1, 5).Select(viewer.RowStyle).ToArray());
            }
        }

        [Fact]
        public void HeaderAndClosingRowOpenNothing()
        {
            using (Viewer viewer = new Viewer())
            {
                viewer.AddPatient();
                viewer.Do(5);
                Control grid = viewer.Grid;
                // y 5 lies in the header row; after it the closing row is made current directly,
                // and neither double click opens a folder.
                Raise(grid, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, 20, 5, 0));
                Raise(grid, "OnDoubleClick", EventArgs.Empty);
                Ui.Run(() => viewer.Grid.Row = viewer.Grid.Rows.Count - 1);
                Raise(grid, "OnDoubleClick", EventArgs.Empty);
                Assert.True(Enumerable.Range(0, 4).All(f => !IP.IsFolderOpen(f)));
            }
        }

        [Fact]
        public void EngineEventsTagFoldersAndHighlightTheActiveOne()
        {
            using (Viewer viewer = new Viewer())
            {
                viewer.AddPatient();
                viewer.Do(5);
                viewer.Do(14);
                // The folder-open event tagged each folder; the last opened is active.
                Assert.Equal(2, IP.GetActiveFolder());
                Assert.Equal(new[] { "Default", "Marked", "Marked", "Default", "Active" }, Enumerable.Range(1, 5).Select(viewer.RowStyle).ToArray());
                Assert.Equal("Default", viewer.RowStyle(6));
            }
        }

        [Fact]
        public void EndButtonRaisesEventOneAndStopsTheEngineOnce()
        {
            using (Viewer viewer = new Viewer())
            {
                Button end = viewer.Find<Button>("btnEnd");
                UIMain form = viewer.Form;
                // The second click raises no second event; afterwards the form is disposed and the
                // engine's window handle is zero, so Dispose finds no form and skips command 2.
                Ui.Run(() => end.PerformClick());
                Ui.Run(() => end.PerformClick());
                Assert.Equal(new[] { 1 }, viewer.Events);
                Assert.True(form.IsDisposed);
                Assert.Equal(IntPtr.Zero, IP.ipGetHImageProWnd());
            }
        }
    }
}
