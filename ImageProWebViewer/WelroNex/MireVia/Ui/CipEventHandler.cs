namespace WelroNex.MireVia.Ui
{
    using System.Windows.Forms;

    /// <summary>
    /// Turns the window messages that imagepro.dll sends to its event-sink window (the form given to
    /// ipStart) into events. The form passes every message on through ProcessMessage.
    /// </summary>
    public class CipEventHandler
    {
        /// <summary>
        /// The engine's message numbers. wParam carries the folder (the layout for a layout change),
        /// lParam the image count of an opened folder.
        /// </summary>
        public const int WM_IP_FOLDEROPEN = 0x8001;
        public const int WM_IP_FOLDEROPENED = 0x8002;
        public const int WM_IP_ACTIVATEFOLDER = 0x8003;
        public const int WM_IP_LAYOUTCHANGED = 0x8004;
        public const int WM_IP_TERMINATE = 0x8005;

        public delegate void OnipEmptyDelegate();
        public delegate void OnipFolderDelegate(int nFolder);
        public delegate void OnipImageDelegate(int nFolder, int nImage);
        public delegate void OnipLayoutChangedDelegate(int nLayout);

        public event OnipFolderDelegate OnipActivateFolder;
        public event OnipFolderDelegate OnipFolderOpen;
        public event OnipImageDelegate OnipFolderOpened;
        public event OnipLayoutChangedDelegate OnipLayoutChanged;
        public event OnipEmptyDelegate OnipTerminate;

        private Form _objForm;

        /// <summary>
        /// Messages are turned into events only from here on, and only those sent to this form.
        /// </summary>
        public void Start(Form objForm)
        {
            _objForm = objForm;
        }

        public void ProcessMessage(ref Message m)
        {
            if (_objForm == null || m.HWnd != _objForm.Handle)
                return;
            int nParam = m.WParam.ToInt32();
            switch (m.Msg)
            {
                case WM_IP_FOLDEROPEN:
                    if (OnipFolderOpen != null) OnipFolderOpen(nParam);
                    break;
                case WM_IP_FOLDEROPENED:
                    if (OnipFolderOpened != null) OnipFolderOpened(nParam, m.LParam.ToInt32());
                    break;
                case WM_IP_ACTIVATEFOLDER:
                    if (OnipActivateFolder != null) OnipActivateFolder(nParam);
                    break;
                case WM_IP_LAYOUTCHANGED:
                    if (OnipLayoutChanged != null) OnipLayoutChanged(nParam);
                    break;
                case WM_IP_TERMINATE:
                    if (OnipTerminate != null) OnipTerminate();
                    break;
            }
        }
    }
}
