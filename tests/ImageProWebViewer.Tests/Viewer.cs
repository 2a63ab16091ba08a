using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ImageProWebViewer.Tests
{
    /// <summary>
    /// One thread with a Windows Forms message loop, as the page that hosts the control has.
    /// </summary>
    public static class Ui
    {
        private static Control _marshal;

        static Ui()
        {
            // The thread must not touch this class's fields while its initializer waits for it.
            Control marshal = null;
            ManualResetEvent ready = new ManualResetEvent(false);
            Thread thread = new Thread(() =>
            {
                marshal = new Control();
                marshal.CreateControl();
                ready.Set();
                Application.Run();
            });
            thread.IsBackground = true;
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            ready.WaitOne();
            _marshal = marshal;
        }

        public static void Run(Action action) { Run<object>(() => { action(); return null; }); }

        /// <summary>
        /// An exception comes back as it was thrown on the window's thread.
        /// </summary>
        public static T Run<T>(Func<T> func)
        {
            try { return (T)_marshal.Invoke(func); }
            catch (TargetInvocationException ex) { throw ex.InnerException; }
        }
        public static void Post(Action action) { _marshal.BeginInvoke(action); }

        public static void WaitFor(Func<bool> condition, int milliseconds = 10000)
        {
            Stopwatch watch = Stopwatch.StartNew();
            while (!Run(condition))
            {
                Assert.True(watch.ElapsedMilliseconds < milliseconds, "timed out");
                Thread.Sleep(50);
            }
        }

        /// <summary>
        /// Real key presses through the X server, as a user gives them.
        /// </summary>
        public static void Keys(IntPtr window, string keys)
        {
            Process.Start("xdotool", "windowfocus --sync " + window.ToInt64()).WaitForExit();
            Process.Start("xdotool", "key " + keys).WaitForExit();
            Thread.Sleep(300);
        }
    }

    /// <summary>
    /// The stand-in server on a free port of 127.0.0.1, its data folder holding two images and two
    /// reports.
    /// </summary>
    public static class Servers
    {
        public static readonly string Data = Path.Combine(Path.GetTempPath(), "viewer-tests-" + Guid.NewGuid().ToString("N"));
        public static readonly string Url;

        static Servers()
        {
            Directory.CreateDirectory(Data);
            Image(Path.Combine(Data, "1.2.3.1.1.png"), 120, 80);
            Image(Path.Combine(Data, "1.2.3.2.1.png"), 64, 128);
            File.WriteAllText(Path.Combine(Data, "r1.txt"), "Befund eins");
            File.WriteAllText(Path.Combine(Data, "r2.txt"), "Befund zwei");
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            new StandInServer.Server(port, Data).Start();
            Url = string.Format("http://127.0.0.1:{0}/", port);
        }

        private static void Image(string file, int width, int height)
        {
            using (Bitmap bitmap = new Bitmap(width, height))
            {
                using (Graphics g = Graphics.FromImage(bitmap)) g.Clear(Color.SteelBlue);
                bitmap.Save(file, ImageFormat.Png);
            }
        }
    }

    /// <summary>
    /// A viewer as the control runs it: a Programm, started by command 1, stopped by command 2.
    /// </summary>
    public class Viewer : IDisposable
    {
        public readonly Programm Programm = new Programm();
        public readonly List<int> Events = new List<int>();

        public Viewer()
        {
            Programm.SetImageProEvent((sender, e) => Events.Add((int)sender));
            Programm.SetSettingValue("WadoURL", Servers.Url + "wado");
            Programm.SetSettingValue("RecorderUserId", "7");
            Programm.SetSettingValue("RecorderWebserviceUrl", Servers.Url + "xrnetremote/XrDictateRemote.asmx");
            Do(1);
        }

        public void Do(int id, string param = "")
        {
            Ui.Run(() => Programm.ExecuteFunction(id, param));
        }

        public UIMain Form
        {
            get { return Ui.Run(() => Application.OpenForms.OfType<UIMain>().LastOrDefault()); }
        }

        public T Find<T>(string name) where T : Control
        {
            return Ui.Run(() => (T)Form.Controls.Find(name, true)[0]);
        }

        public C1FlexGrid Grid { get { return Form.grdViewerStudySeries; } }

        /// <summary>
        /// Patient P1 with two studies: CT Thorax (ACC1, id 11) with series A (21) and B (22), whose
        /// images the server holds, and CT Abdomen (ACC2, id 12) with series C (23), whose image it
        /// does not.
        /// </summary>
        public void AddPatient()
        {
            Do(7, "|P1|1950-03-01|Doe^John");
            Do(8, "|P1|1.2.3|ACC1|CT Thorax|2020-01-01|CT|11|");
            Do(8, "|P1|1.2.4|ACC2|CT Abdomen|2020-01-02|CT|12|");
            Do(9, "|1.2.3|1.2.3.1|Serie A|2|21");
            Do(9, "|1.2.3|1.2.3.2|Serie B|3|22");
            Do(9, "|1.2.4|1.2.4.1|Serie C|1|23");
            Do(10, "#|1.2.3.1|1.2.3.1.1|1|1#|1.2.3.2|1.2.3.2.1|1|1#|1.2.4.1|1.2.4.1.1|1|1");
        }

        /// <summary>
        /// The grid's rows as "text|count", header and closing row included.
        /// </summary>
        public string[] Rows()
        {
            return Ui.Run(() => Enumerable.Range(1, Grid.Rows.Count - 1)
                .Select(i => Grid.Rows[i]["DatExa"] + "|" + Grid.Rows[i]["SerNr"]).ToArray());
        }

        public string RowStyle(int row)
        {
            return Ui.Run(() => Grid.Rows[row].Style == null ? null : Grid.Rows[row].Style.Name);
        }

        /// <summary>
        /// A window that the engine already took down is left as it is.
        /// </summary>
        public void Dispose()
        {
            if (Form != null) Do(2);
        }
    }
}
