namespace ImageProWebViewer.Befund
{
    partial class UIReport
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.lstReports = new System.Windows.Forms.ListBox();
            this.txtReport = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // lstReports
            // 
            this.lstReports.BackColor = System.Drawing.Color.Black;
            this.lstReports.Dock = System.Windows.Forms.DockStyle.Top;
            this.lstReports.ForeColor = System.Drawing.Color.Gainsboro;
            this.lstReports.Name = "lstReports";
            this.lstReports.Size = new System.Drawing.Size(584, 82);
            this.lstReports.TabIndex = 0;
            this.lstReports.SelectedIndexChanged += new System.EventHandler(this.lstReports_SelectedIndexChanged);
            // 
            // txtReport
            // 
            this.txtReport.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtReport.Multiline = true;
            this.txtReport.Name = "txtReport";
            this.txtReport.ReadOnly = true;
            this.txtReport.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.txtReport.TabIndex = 1;
            // 
            // UIReport
            // 
            this.BackColor = System.Drawing.Color.Black;
            this.ClientSize = new System.Drawing.Size(584, 561);
            this.Controls.Add(this.txtReport);
            this.Controls.Add(this.lstReports);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.Name = "UIReport";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Befund";
            this.Load += new System.EventHandler(this.UIReport_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.ListBox lstReports;
        private System.Windows.Forms.TextBox txtReport;
    }
}
