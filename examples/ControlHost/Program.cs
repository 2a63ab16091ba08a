// Example host for the control: does the web page's part and no more. A window holds one myControl;
// the page's object parameters come as arguments (WadoURL UpdateURL MinVersion); then each line of
// standard input is one call, carried out on the window's thread, its return value printed:
//   CheckUpdate | PerformUpdate | LoadAssembly | UnloadAssembly | Available N
//   SetSettingValue KEY VALUE | ExecuteCommand ID PARAM
// Each HandleEvent is printed as "HandleEvent ID TEXT". End of input closes the host.
using System;
using System.Threading;
using System.Windows.Forms;
using WelroNex.MireVia.Ui.ImageProWebActiveX;

namespace ControlHost
{
    public static class Program
    {
        [STAThread]
        public static void Main(string[] args)
        {
            myControl control = new myControl();
            control.WadoURL = args.Length > 0 ? args[0] : string.Empty;
            control.UpdateURL = args.Length > 1 ? args[1] : string.Empty;
            control.MinVersion = args.Length > 2 ? int.Parse(args[2]) : 0;
            control.HandleEvent += (id, text) => Console.WriteLine("HandleEvent {0} {1}", id, text);

            Form page = new Form { Text = "ImageProWebViewer", Width = 1020, Height = 120 };
            page.Controls.Add(control);
            page.Shown += delegate
            {
                Thread input = new Thread(() =>
                {
                    string line;
                    while ((line = Console.ReadLine()) != null)
                    {
                        string call = line;
                        page.Invoke(new MethodInvoker(() => Console.WriteLine(Call(control, call))));
                    }
                    page.BeginInvoke(new MethodInvoker(page.Close));
                });
                input.IsBackground = true;
                input.Start();
            };
            Application.Run(page);
        }

        /// <summary>
        /// One line of input as a call on the control; what it returns, "ok" for a call without a
        /// result.
        /// </summary>
        private static string Call(myControl control, string line)
        {
            string[] words = line.Split(new[] { ' ' }, 3);
            try
            {
                switch (words[0])
                {
                    case "CheckUpdate": return control.CheckUpdate();
                    case "PerformUpdate": return control.PerformUpdate();
                    case "LoadAssembly": return control.LoadAssembly().ToString();
                    case "UnloadAssembly": return control.UnloadAssembly().ToString();
                    case "Available": return control.Available(int.Parse(words[1])).ToString();
                    case "SetSettingValue":
                        control.SetSettingValue(words[1], words.Length > 2 ? words[2] : string.Empty);
                        return "ok";
                    case "ExecuteCommand":
                        control.ExecuteCommand(int.Parse(words[1]), words.Length > 2 ? words[2] : string.Empty);
                        return "ok";
                }
                return "unknown call: " + line;
            }
            catch (Exception ex)
            {
                return "error: " + ex.Message;
            }
        }
    }
}
