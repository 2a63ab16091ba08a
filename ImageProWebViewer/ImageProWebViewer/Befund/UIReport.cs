using System;
using System.Net;
using System.Text;
using System.Windows.Forms;

namespace ImageProWebViewer.Befund
{
    /// <summary>
    /// Lists the report URLs the viewer holds and shows the selected report as its server sends it.
    /// </summary>
    public partial class UIReport : Form
    {
        private lgReport _objReports;

        public UIReport()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Set by lgReport before the dialog is shown.
        /// </summary>
        public lgReport ReportsClass
        {
            get { return _objReports; }
            set { _objReports = value; }
        }

        private void UIReport_Load(object sender, EventArgs e)
        {
            lstReports.Items.Clear();
            for (int i = 0; i < _objReports.ReportsCount; i++)
                lstReports.Items.Add(_objReports[i]);
        }

        /// <summary>
        /// A report that cannot be fetched shows the error instead.
        /// </summary>
        private void lstReports_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (lstReports.SelectedIndex < 0) return;
            string strURL = (string)lstReports.SelectedItem;
            try
            {
                WebClient wc = new WebClient();
                wc.Encoding = Encoding.UTF8;
                txtReport.Text = wc.DownloadString(strURL);
            }
            catch (Exception ex)
            {
                Programm.Log(ex.ToString());
                txtReport.Text = ex.Message;
            }
        }
    }
}
