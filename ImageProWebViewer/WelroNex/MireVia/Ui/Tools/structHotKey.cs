/*
 * Pairs a key code and its Shift, Control, Alt and Windows flags with a handler.
 */
namespace WelroNex.MireVia.Ui.Tools
{
    using System.ComponentModel;
    using System.Windows.Forms;

    internal struct structHotKey
    {
        public Keys _keycode;
        public bool _shift;
        public bool _control;
        public bool _alt;
        public bool _windows;
        public HandledEventHandler _delHandler;
    }
}
