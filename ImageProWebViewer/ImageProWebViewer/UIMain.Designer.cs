namespace ImageProWebViewer
{
    partial class UIMain
    {
        /// <summary>
        /// Erforderliche Designervariable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Verwendete Ressourcen bereinigen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Windows Form-Designer generierter Code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIMain));
            this.btnBefund = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this.grdViewerStudySeries = new C1.Win.C1FlexGrid.C1FlexGrid();
            this.lblPat = new System.Windows.Forms.Label();
            this.btnEnd = new System.Windows.Forms.Button();
            this.recControl1 = new WelroNex.MireVia.Ui.RecControl();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grdViewerStudySeries)).BeginInit();
            this.SuspendLayout();
            // 
            // btnBefund
            // 
            this.btnBefund.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.btnBefund.BackColor = System.Drawing.Color.Black;
            this.btnBefund.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnBefund.ForeColor = System.Drawing.Color.Gainsboro;
            this.btnBefund.Location = new System.Drawing.Point(12, 52);
            this.btnBefund.MaximumSize = new System.Drawing.Size(88, 31);
            this.btnBefund.MinimumSize = new System.Drawing.Size(88, 31);
            this.btnBefund.Name = "btnBefund";
            this.btnBefund.Size = new System.Drawing.Size(88, 31);
            this.btnBefund.TabIndex = 5;
            this.btnBefund.Text = "Befund öffnen";
            this.btnBefund.UseVisualStyleBackColor = false;
            this.btnBefund.Click += new System.EventHandler(this.btnBefund_Click);
            // 
            // panel1
            // 
            this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panel1.Controls.Add(this.grdViewerStudySeries);
            this.panel1.Location = new System.Drawing.Point(4, 89);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(278, 265);
            this.panel1.TabIndex = 4;
            // 
            // grdViewerStudySeries
            // 
            this.grdViewerStudySeries.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.grdViewerStudySeries.AllowEditing = false;
            this.grdViewerStudySeries.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;
            this.grdViewerStudySeries.AutoGenerateColumns = false;
            this.grdViewerStudySeries.BackColor = System.Drawing.Color.Black;
            this.grdViewerStudySeries.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None;
            this.grdViewerStudySeries.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle;
            this.grdViewerStudySeries.ColumnInfo = resources.GetString("grdViewerStudySeries.ColumnInfo");
            this.grdViewerStudySeries.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grdViewerStudySeries.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual;
            this.grdViewerStudySeries.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.grdViewerStudySeries.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.Heavy;
            this.grdViewerStudySeries.Font = new System.Drawing.Font("Tahoma", 9F);
            this.grdViewerStudySeries.HighLight = C1.Win.C1FlexGrid.HighLightEnum.Never;
            this.grdViewerStudySeries.Location = new System.Drawing.Point(0, 0);
            this.grdViewerStudySeries.Name = "grdViewerStudySeries";
            this.grdViewerStudySeries.Rows.Count = 1;
            this.grdViewerStudySeries.Rows.DefaultSize = 21;
            this.grdViewerStudySeries.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.grdViewerStudySeries.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
            this.grdViewerStudySeries.ShowCellLabels = true;
            this.grdViewerStudySeries.Size = new System.Drawing.Size(278, 265);
            this.grdViewerStudySeries.StyleInfo = resources.GetString("grdViewerStudySeries.StyleInfo");
            this.grdViewerStudySeries.TabIndex = 0;
            this.grdViewerStudySeries.Tree.Column = 1;
            this.grdViewerStudySeries.Tree.Style = ((C1.Win.C1FlexGrid.TreeStyleFlags)((((C1.Win.C1FlexGrid.TreeStyleFlags.Lines | C1.Win.C1FlexGrid.TreeStyleFlags.Symbols) 
            | C1.Win.C1FlexGrid.TreeStyleFlags.ButtonBar) 
            | C1.Win.C1FlexGrid.TreeStyleFlags.Leaf)));
            // 
            // lblPat
            // 
            this.lblPat.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblPat.AutoEllipsis = true;
            this.lblPat.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblPat.ForeColor = System.Drawing.Color.Gainsboro;
            this.lblPat.Location = new System.Drawing.Point(4, 9);
            this.lblPat.Name = "lblPat";
            this.lblPat.Size = new System.Drawing.Size(270, 40);
            this.lblPat.TabIndex = 6;
            this.lblPat.Text = "lblPat";
            // 
            // btnEnd
            // 
            this.btnEnd.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.btnEnd.BackColor = System.Drawing.Color.Black;
            this.btnEnd.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.btnEnd.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnEnd.ForeColor = System.Drawing.Color.Gainsboro;
            this.btnEnd.Image = global::WelroNex.MireVia.Ui.Properties.Resources.close_purple_48;
            this.btnEnd.Location = new System.Drawing.Point(121, 52);
            this.btnEnd.MaximumSize = new System.Drawing.Size(129, 31);
            this.btnEnd.MinimumSize = new System.Drawing.Size(129, 31);
            this.btnEnd.Name = "btnEnd";
            this.btnEnd.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.btnEnd.Size = new System.Drawing.Size(129, 31);
            this.btnEnd.TabIndex = 8;
            this.btnEnd.Text = "Image Pro Beenden";
            this.btnEnd.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.btnEnd.UseVisualStyleBackColor = false;
            this.btnEnd.Click += new System.EventHandler(this.btnEnd_Click);
            // 
            // recControl1
            // 
            this.recControl1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.recControl1.BackColor = System.Drawing.Color.Black;
            this.recControl1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.recControl1.Hallo = "";
            this.recControl1.Location = new System.Drawing.Point(4, 89);
            this.recControl1.LogText = null;
            this.recControl1.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.recControl1.MinimumSize = new System.Drawing.Size(220, 119);
            this.recControl1.Name = "recControl1";
            this.recControl1.Size = new System.Drawing.Size(278, 119);
            this.recControl1.StartHidden = WelroNex.MireVia.Ui.RecControl.HiddenState.Hide;
            this.recControl1.TabIndex = 7;
            this.recControl1.UserID = null;
            this.recControl1.WebServiceURL = null;
            // 
            // UIMain
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.AutoScroll = true;
            this.BackColor = System.Drawing.Color.Black;
            this.ClientSize = new System.Drawing.Size(284, 377);
            this.ControlBox = false;
            this.Controls.Add(this.btnEnd);
            this.Controls.Add(this.lblPat);
            this.Controls.Add(this.btnBefund);
            this.Controls.Add(this.recControl1);
            this.Controls.Add(this.panel1);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(260, 300);
            this.Name = "UIMain";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.Text = "ImagePro";
            this.panel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.grdViewerStudySeries)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Button btnBefund;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Label lblPat;
        /// <summary>
        /// FlexGrid, in dem die Studien-/Serienwerte eingetragen und vorangezeigt werden.
        /// Als Columns enthaltend: Studieninhalt, PreView, InternalID
        /// </summary>
        public C1.Win.C1FlexGrid.C1FlexGrid grdViewerStudySeries;
        private WelroNex.MireVia.Ui.RecControl recControl1;
        private System.Windows.Forms.Button btnEnd;
    }
}
