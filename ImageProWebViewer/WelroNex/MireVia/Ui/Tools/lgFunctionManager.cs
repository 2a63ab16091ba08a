namespace WelroNex.MireVia.Ui.Tools
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Windows.Forms;

    /// <summary>
    /// Shortcuts bound to a window: a registered key pressed with exactly its modifiers while the
    /// keyboard is in that window or one of its children calls its handler, with the form as sender.
    /// Key-down messages are read by a message filter of the application's message loop.
    /// </summary>
    public class lgFunctionManager : IMessageFilter
    {
        private const int WM_KEYDOWN = 0x0100;
        private const int WM_SYSKEYDOWN = 0x0104;

        private Form _objForm;
        private List<KeyValuePair<IntPtr, structHotKey>> _lstHotKeys = new List<KeyValuePair<IntPtr, structHotKey>>();

        public lgFunctionManager(Form objForm)
        {
            _objForm = objForm;
            Application.AddMessageFilter(this);
        }

        public void Register(Keys keycode, bool shift, bool control, bool alt, bool windows, IntPtr hWnd, HandledEventHandler delHandler)
        {
            structHotKey hotKey = new structHotKey();
            hotKey._keycode = keycode;
            hotKey._shift = shift;
            hotKey._control = control;
            hotKey._alt = alt;
            hotKey._windows = windows;
            hotKey._delHandler = delHandler;
            _lstHotKeys.Add(new KeyValuePair<IntPtr, structHotKey>(hWnd, hotKey));
        }

        /// <summary>
        /// No shortcut fires after this.
        /// </summary>
        public void Unload()
        {
            Application.RemoveMessageFilter(this);
            _lstHotKeys.Clear();
        }

        /// <summary>
        /// The first shortcut that fits is handled and the key goes no further. The Windows key is
        /// not among Control.ModifierKeys, so a shortcut registered with it never fits.
        /// </summary>
        public bool PreFilterMessage(ref Message m)
        {
            if (m.Msg != WM_KEYDOWN && m.Msg != WM_SYSKEYDOWN)
                return false;
            Keys key = (Keys)(m.WParam.ToInt32() & (int)Keys.KeyCode);
            Keys modifiers = Control.ModifierKeys;
            foreach (KeyValuePair<IntPtr, structHotKey> entry in _lstHotKeys)
            {
                structHotKey hotKey = entry.Value;
                if (hotKey._keycode == key
                    && hotKey._shift == ((modifiers & Keys.Shift) != 0)
                    && hotKey._control == ((modifiers & Keys.Control) != 0)
                    && hotKey._alt == ((modifiers & Keys.Alt) != 0)
                    && !hotKey._windows
                    && IsInWindow(m.HWnd, entry.Key))
                {
                    hotKey._delHandler(_objForm, new HandledEventArgs());
                    return true;
                }
            }
            return false;
        }

        private static bool IsInWindow(IntPtr hWndKeyboard, IntPtr hWnd)
        {
            for (Control c = Control.FromHandle(hWndKeyboard); c != null; c = c.Parent)
            {
                if (c.Handle == hWnd)
                    return true;
            }
            return false;
        }
    }
}
