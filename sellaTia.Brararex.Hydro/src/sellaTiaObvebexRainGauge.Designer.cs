namespace sellaTia.Brararex.Hydro
{
    partial class sellaTiaObvebexRainGauge
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(sellaTiaObvebexRainGauge));
            this.SplitContainer1 = new System.Windows.Forms.SplitContainer();
            this.btnTS = new System.Windows.Forms.Button();
            this.txtTS = new System.Windows.Forms.TextBox();
            this.lblTS = new System.Windows.Forms.Label();
            this.txtDescription = new System.Windows.Forms.TextBox();
            this.lblDecription = new System.Windows.Forms.Label();
            this.lblXCoor = new System.Windows.Forms.Label();
            this.txtXCoor = new System.Windows.Forms.TextBox();
            this.lblYCoor = new System.Windows.Forms.Label();
            this.txtYCoor = new System.Windows.Forms.TextBox();
            this.cbSubType = new System.Windows.Forms.ComboBox();
            this.lblSubType = new System.Windows.Forms.Label();
            this.tbSellaTiaId = new System.Windows.Forms.TextBox();
            this.lblSellaTiaId = new System.Windows.Forms.Label();
            this.DataGrid = new System.Windows.Forms.DataGridView();
            this.ToolStrip1 = new System.Windows.Forms.ToolStrip();
            this.toolFce = new System.Windows.Forms.ToolStripSplitButton();
            this.toolDataIn = new System.Windows.Forms.ToolStripMenuItem();
            this.toolDataOut = new System.Windows.Forms.ToolStripMenuItem();
            this.toolDataRename = new System.Windows.Forms.ToolStripMenuItem();
            this.ToolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.toolQuery = new System.Windows.Forms.ToolStripButton();
            this.toolSelect = new System.Windows.Forms.ToolStripButton();
            this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.bApply = new System.Windows.Forms.Button();
            this.bCancel = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.SplitContainer1)).BeginInit();
            this.SplitContainer1.Panel1.SuspendLayout();
            this.SplitContainer1.Panel2.SuspendLayout();
            this.SplitContainer1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DataGrid)).BeginInit();
            this.ToolStrip1.SuspendLayout();
            this.TableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // SplitContainer1
            // 
            this.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
            this.SplitContainer1.Location = new System.Drawing.Point(12, 12);
            this.SplitContainer1.Name = "SplitContainer1";
            this.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // SplitContainer1.Panel1
            // 
            this.SplitContainer1.Panel1.Controls.Add(this.btnTS);
            this.SplitContainer1.Panel1.Controls.Add(this.txtTS);
            this.SplitContainer1.Panel1.Controls.Add(this.lblTS);
            this.SplitContainer1.Panel1.Controls.Add(this.txtDescription);
            this.SplitContainer1.Panel1.Controls.Add(this.lblDecription);
            this.SplitContainer1.Panel1.Controls.Add(this.lblXCoor);
            this.SplitContainer1.Panel1.Controls.Add(this.txtXCoor);
            this.SplitContainer1.Panel1.Controls.Add(this.lblYCoor);
            this.SplitContainer1.Panel1.Controls.Add(this.txtYCoor);
            this.SplitContainer1.Panel1.Controls.Add(this.cbSubType);
            this.SplitContainer1.Panel1.Controls.Add(this.lblSubType);
            this.SplitContainer1.Panel1.Controls.Add(this.tbSellaTiaId);
            this.SplitContainer1.Panel1.Controls.Add(this.lblSellaTiaId);
            // 
            // SplitContainer1.Panel2
            // 
            this.SplitContainer1.Panel2.Controls.Add(this.DataGrid);
            this.SplitContainer1.Size = new System.Drawing.Size(342, 275);
            this.SplitContainer1.SplitterDistance = 160;
            this.SplitContainer1.TabIndex = 8;
            // 
            // btnTS
            // 
            this.btnTS.FlatAppearance.BorderSize = 0;
            this.btnTS.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnTS.Image = ((System.Drawing.Image)(resources.GetObject("btnTS.Image")));
            this.btnTS.Location = new System.Drawing.Point(319, 108);
            this.btnTS.Margin = new System.Windows.Forms.Padding(0);
            this.btnTS.Name = "btnTS";
            this.btnTS.Size = new System.Drawing.Size(18, 20);
            this.btnTS.TabIndex = 38;
            this.btnTS.TextAlign = System.Drawing.ContentAlignment.TopRight;
            this.btnTS.UseVisualStyleBackColor = true;
            this.btnTS.Click += new System.EventHandler(this.btnTS_Click);
            // 
            // txtTS
            // 
            this.txtTS.Location = new System.Drawing.Point(127, 108);
            this.txtTS.Name = "txtTS";
            this.txtTS.Size = new System.Drawing.Size(190, 20);
            this.txtTS.TabIndex = 37;
            // 
            // lblTS
            // 
            this.lblTS.AutoSize = true;
            this.lblTS.Location = new System.Drawing.Point(3, 113);
            this.lblTS.Name = "lblTS";
            this.lblTS.Size = new System.Drawing.Size(100, 13);
            this.lblTS.TabIndex = 36;
            this.lblTS.Text = "Název srážky/řady:";
            // 
            // txtDescription
            // 
            this.txtDescription.Location = new System.Drawing.Point(127, 134);
            this.txtDescription.Name = "txtDescription";
            this.txtDescription.Size = new System.Drawing.Size(209, 20);
            this.txtDescription.TabIndex = 35;
            // 
            // lblDecription
            // 
            this.lblDecription.AutoSize = true;
            this.lblDecription.Location = new System.Drawing.Point(3, 137);
            this.lblDecription.Name = "lblDecription";
            this.lblDecription.Size = new System.Drawing.Size(60, 13);
            this.lblDecription.TabIndex = 34;
            this.lblDecription.Text = "Poznámka:";
            // 
            // lblXCoor
            // 
            this.lblXCoor.AutoSize = true;
            this.lblXCoor.Location = new System.Drawing.Point(3, 59);
            this.lblXCoor.Name = "lblXCoor";
            this.lblXCoor.Size = new System.Drawing.Size(111, 13);
            this.lblXCoor.TabIndex = 30;
            this.lblXCoor.Text = "X-ová souřadnice [m]:";
            // 
            // txtXCoor
            // 
            this.txtXCoor.Location = new System.Drawing.Point(217, 56);
            this.txtXCoor.Name = "txtXCoor";
            this.txtXCoor.Size = new System.Drawing.Size(119, 20);
            this.txtXCoor.TabIndex = 31;
            // 
            // lblYCoor
            // 
            this.lblYCoor.AutoSize = true;
            this.lblYCoor.Location = new System.Drawing.Point(3, 85);
            this.lblYCoor.Name = "lblYCoor";
            this.lblYCoor.Size = new System.Drawing.Size(111, 13);
            this.lblYCoor.TabIndex = 32;
            this.lblYCoor.Text = "Y-ová souřadnice [m]:";
            // 
            // txtYCoor
            // 
            this.txtYCoor.Location = new System.Drawing.Point(217, 82);
            this.txtYCoor.Name = "txtYCoor";
            this.txtYCoor.Size = new System.Drawing.Size(119, 20);
            this.txtYCoor.TabIndex = 33;
            // 
            // cbSubType
            // 
            this.cbSubType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbSubType.FormattingEnabled = true;
            this.cbSubType.Location = new System.Drawing.Point(127, 29);
            this.cbSubType.Name = "cbSubType";
            this.cbSubType.Size = new System.Drawing.Size(209, 21);
            this.cbSubType.TabIndex = 24;
            // 
            // lblSubType
            // 
            this.lblSubType.AutoSize = true;
            this.lblSubType.Location = new System.Drawing.Point(3, 32);
            this.lblSubType.Name = "lblSubType";
            this.lblSubType.Size = new System.Drawing.Size(28, 13);
            this.lblSubType.TabIndex = 23;
            this.lblSubType.Text = "Typ:";
            // 
            // tbSellaTiaId
            // 
            this.tbSellaTiaId.Location = new System.Drawing.Point(127, 3);
            this.tbSellaTiaId.Name = "tbSellaTiaId";
            this.tbSellaTiaId.Size = new System.Drawing.Size(209, 20);
            this.tbSellaTiaId.TabIndex = 1;
            // 
            // lblSellaTiaId
            // 
            this.lblSellaTiaId.AutoSize = true;
            this.lblSellaTiaId.Location = new System.Drawing.Point(3, 6);
            this.lblSellaTiaId.Name = "lblSellaTiaId";
            this.lblSellaTiaId.Size = new System.Drawing.Size(41, 13);
            this.lblSellaTiaId.TabIndex = 0;
            this.lblSellaTiaId.Text = "Název:";
            // 
            // DataGrid
            // 
            this.DataGrid.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
            this.DataGrid.AllowUserToAddRows = false;
            this.DataGrid.AllowUserToDeleteRows = false;
            this.DataGrid.AllowUserToResizeRows = false;
            this.DataGrid.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
            this.DataGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single;
            this.DataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.DataGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.DataGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically;
            this.DataGrid.Location = new System.Drawing.Point(0, 0);
            this.DataGrid.Name = "DataGrid";
            this.DataGrid.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single;
            this.DataGrid.RowHeadersWidth = 20;
            this.DataGrid.RowTemplate.Height = 18;
            this.DataGrid.Size = new System.Drawing.Size(342, 111);
            this.DataGrid.TabIndex = 19;
            this.DataGrid.CellMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.DataGrid_CellMouseClick);
            this.DataGrid.KeyUp += new System.Windows.Forms.KeyEventHandler(this.DataGrid_KeyUp);
            // 
            // ToolStrip1
            // 
            this.ToolStrip1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None;
            this.ToolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolFce,
            this.ToolStripSeparator1,
            this.toolQuery,
            this.toolSelect});
            this.ToolStrip1.Location = new System.Drawing.Point(9, 298);
            this.ToolStrip1.Name = "ToolStrip1";
            this.ToolStrip1.Size = new System.Drawing.Size(184, 25);
            this.ToolStrip1.TabIndex = 9;
            this.ToolStrip1.Text = "ToolStrip1";
            // 
            // toolFce
            // 
            this.toolFce.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.toolFce.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolDataIn,
            this.toolDataOut,
            this.toolDataRename});
            this.toolFce.Image = ((System.Drawing.Image)(resources.GetObject("toolFce.Image")));
            this.toolFce.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolFce.Name = "toolFce";
            this.toolFce.Size = new System.Drawing.Size(61, 22);
            this.toolFce.Text = "Funkce";
            this.toolFce.ButtonClick += new System.EventHandler(this.toolFce_ButtonClick);
            // 
            // toolDataIn
            // 
            this.toolDataIn.Image = ((System.Drawing.Image)(resources.GetObject("toolDataIn.Image")));
            this.toolDataIn.Name = "toolDataIn";
            this.toolDataIn.Size = new System.Drawing.Size(213, 22);
            this.toolDataIn.Text = "Vybraná data do dialogu";
            this.toolDataIn.Click += new System.EventHandler(this.toolDataIn_Click);
            // 
            // toolDataOut
            // 
            this.toolDataOut.Image = ((System.Drawing.Image)(resources.GetObject("toolDataOut.Image")));
            this.toolDataOut.Name = "toolDataOut";
            this.toolDataOut.Size = new System.Drawing.Size(213, 22);
            this.toolDataOut.Text = "Nastavit data jako vybraná";
            this.toolDataOut.Click += new System.EventHandler(this.toolDataOut_Click);
            // 
            // toolDataRename
            // 
            this.toolDataRename.Name = "toolDataRename";
            this.toolDataRename.Size = new System.Drawing.Size(213, 22);
            this.toolDataRename.Text = "Přejmenovat vše";
            this.toolDataRename.Click += new System.EventHandler(this.toolDataRename_Click);
            // 
            // ToolStripSeparator1
            // 
            this.ToolStripSeparator1.Name = "ToolStripSeparator1";
            this.ToolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            // 
            // toolQuery
            // 
            this.toolQuery.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolQuery.Image = ((System.Drawing.Image)(resources.GetObject("toolQuery.Image")));
            this.toolQuery.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolQuery.Name = "toolQuery";
            this.toolQuery.Size = new System.Drawing.Size(23, 22);
            this.toolQuery.Text = "Nastavit dialog pro dotaz";
            this.toolQuery.Click += new System.EventHandler(this.toolQuery_Click);
            // 
            // toolSelect
            // 
            this.toolSelect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.toolSelect.Image = ((System.Drawing.Image)(resources.GetObject("toolSelect.Image")));
            this.toolSelect.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolSelect.Name = "toolSelect";
            this.toolSelect.Size = new System.Drawing.Size(82, 22);
            this.toolSelect.Text = "Provést dotaz";
            this.toolSelect.Click += new System.EventHandler(this.toolSelect_Click);
            // 
            // TableLayoutPanel1
            // 
            this.TableLayoutPanel1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.TableLayoutPanel1.ColumnCount = 2;
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.Controls.Add(this.bApply, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.bCancel, 1, 0);
            this.TableLayoutPanel1.Location = new System.Drawing.Point(207, 295);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 1;
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.Size = new System.Drawing.Size(146, 29);
            this.TableLayoutPanel1.TabIndex = 10;
            // 
            // bApply
            // 
            this.bApply.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.bApply.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.bApply.Location = new System.Drawing.Point(3, 3);
            this.bApply.Name = "bApply";
            this.bApply.Size = new System.Drawing.Size(67, 23);
            this.bApply.TabIndex = 0;
            this.bApply.Text = "OK";
            this.bApply.Click += new System.EventHandler(this.bApply_Click);
            // 
            // bCancel
            // 
            this.bCancel.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.bCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.bCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.bCancel.Location = new System.Drawing.Point(76, 3);
            this.bCancel.Name = "bCancel";
            this.bCancel.Size = new System.Drawing.Size(67, 23);
            this.bCancel.TabIndex = 1;
            this.bCancel.Text = "Cancel";
            this.bCancel.Click += new System.EventHandler(this.bCancel_Click);
            // 
            // sellaTiaObvebexRainGauge
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(365, 336);
            this.Controls.Add(this.TableLayoutPanel1);
            this.Controls.Add(this.ToolStrip1);
            this.Controls.Add(this.SplitContainer1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "sellaTiaObvebexRainGauge";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Editor srážkoměrů";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.sellaTiaObvebexRainGauge_FormClosing);
            this.Load += new System.EventHandler(this.sellaTiaObvebexRainGauge_Load);
            this.Resize += new System.EventHandler(this.sellaTiaObvebexRainGauge_Resize);
            this.SplitContainer1.Panel1.ResumeLayout(false);
            this.SplitContainer1.Panel1.PerformLayout();
            this.SplitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.SplitContainer1)).EndInit();
            this.SplitContainer1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.DataGrid)).EndInit();
            this.ToolStrip1.ResumeLayout(false);
            this.ToolStrip1.PerformLayout();
            this.TableLayoutPanel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        internal System.Windows.Forms.SplitContainer SplitContainer1;
        internal System.Windows.Forms.Label lblXCoor;
        internal System.Windows.Forms.TextBox txtXCoor;
        internal System.Windows.Forms.Label lblYCoor;
        internal System.Windows.Forms.TextBox txtYCoor;
        internal System.Windows.Forms.ComboBox cbSubType;
        internal System.Windows.Forms.Label lblSubType;
        internal System.Windows.Forms.TextBox tbSellaTiaId;
        internal System.Windows.Forms.Label lblSellaTiaId;
        internal System.Windows.Forms.DataGridView DataGrid;
        internal System.Windows.Forms.ToolStrip ToolStrip1;
        internal System.Windows.Forms.ToolStripSplitButton toolFce;
        internal System.Windows.Forms.ToolStripMenuItem toolDataIn;
        internal System.Windows.Forms.ToolStripMenuItem toolDataOut;
        internal System.Windows.Forms.ToolStripMenuItem toolDataRename;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator1;
        internal System.Windows.Forms.ToolStripButton toolQuery;
        internal System.Windows.Forms.ToolStripButton toolSelect;
        internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;
        internal System.Windows.Forms.Button bApply;
        internal System.Windows.Forms.Button bCancel;
        internal System.Windows.Forms.Button btnTS;
        internal System.Windows.Forms.TextBox txtTS;
        internal System.Windows.Forms.Label lblTS;
        internal System.Windows.Forms.TextBox txtDescription;
        internal System.Windows.Forms.Label lblDecription;
    }
}
