using System;

namespace sellaTia.Brararex.Welratia
{
    public partial class unEdObvebexReach : System.Windows.Forms.Form
    {
        private System.ComponentModel.IContainer components = null;
        internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;
        internal System.Windows.Forms.Button bApply;
        internal System.Windows.Forms.Button bCancel;
        internal System.Windows.Forms.ToolStrip ToolStrip1;
        internal System.Windows.Forms.ToolStripSplitButton toolFce;
        internal System.Windows.Forms.ToolStripMenuItem toolDataIn;
        internal System.Windows.Forms.ToolStripMenuItem toolDataOut;
        internal System.Windows.Forms.ToolStripMenuItem toolDataRename;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator1;
        internal System.Windows.Forms.ToolStripButton toolQuery;
        internal System.Windows.Forms.ToolStripButton toolSelect;
        internal System.Windows.Forms.SplitContainer SplitContainer1;
        internal System.Windows.Forms.TextBox tbRiver;
        internal System.Windows.Forms.ComboBox cbSubType;
        internal System.Windows.Forms.Label lblSubType;
        internal System.Windows.Forms.Label lblUnEdId;
        internal System.Windows.Forms.Label lblRiver;
        internal System.Windows.Forms.TextBox tbUnEdId;
        internal System.Windows.Forms.DataGridView DataGrid;
        internal System.Windows.Forms.TextBox txtLength;
        internal System.Windows.Forms.Label lblLength;
        internal System.Windows.Forms.Button bLength;
        internal System.Windows.Forms.Label lblFromNode;
        internal System.Windows.Forms.Button btnToNode;
        internal System.Windows.Forms.TextBox txtFromNode;
        internal System.Windows.Forms.Button btnFromNode;
        internal System.Windows.Forms.Label lblToNode;
        internal System.Windows.Forms.TextBox txtToNode;
        internal System.Windows.Forms.TextBox txtCLength;
        private System.Windows.Forms.ToolStripMenuItem toolDataRecalculateAll;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripMenuItem toolDataZoomSelected;
        internal System.Windows.Forms.Button btnRiver;

        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(unEdObvebexReach));
            this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.bApply = new System.Windows.Forms.Button();
            this.bCancel = new System.Windows.Forms.Button();
            this.ToolStrip1 = new System.Windows.Forms.ToolStrip();
            this.toolFce = new System.Windows.Forms.ToolStripSplitButton();
            this.toolDataIn = new System.Windows.Forms.ToolStripMenuItem();
            this.toolDataOut = new System.Windows.Forms.ToolStripMenuItem();
            this.toolDataRename = new System.Windows.Forms.ToolStripMenuItem();
            this.toolDataRecalculateAll = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.toolDataZoomSelected = new System.Windows.Forms.ToolStripMenuItem();
            this.ToolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.toolQuery = new System.Windows.Forms.ToolStripButton();
            this.toolSelect = new System.Windows.Forms.ToolStripButton();
            this.SplitContainer1 = new System.Windows.Forms.SplitContainer();
            this.btnRiver = new System.Windows.Forms.Button();
            this.txtCLength = new System.Windows.Forms.TextBox();
            this.bLength = new System.Windows.Forms.Button();
            this.lblFromNode = new System.Windows.Forms.Label();
            this.btnToNode = new System.Windows.Forms.Button();
            this.txtFromNode = new System.Windows.Forms.TextBox();
            this.btnFromNode = new System.Windows.Forms.Button();
            this.lblToNode = new System.Windows.Forms.Label();
            this.txtToNode = new System.Windows.Forms.TextBox();
            this.txtLength = new System.Windows.Forms.TextBox();
            this.lblLength = new System.Windows.Forms.Label();
            this.tbRiver = new System.Windows.Forms.TextBox();
            this.cbSubType = new System.Windows.Forms.ComboBox();
            this.lblSubType = new System.Windows.Forms.Label();
            this.tbUnEdId = new System.Windows.Forms.TextBox();
            this.lblRiver = new System.Windows.Forms.Label();
            this.lblUnEdId = new System.Windows.Forms.Label();
            this.DataGrid = new System.Windows.Forms.DataGridView();
            this.TableLayoutPanel1.SuspendLayout();
            this.ToolStrip1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)this.SplitContainer1).BeginInit();
            this.SplitContainer1.Panel1.SuspendLayout();
            this.SplitContainer1.Panel2.SuspendLayout();
            this.SplitContainer1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)this.DataGrid).BeginInit();
            this.SuspendLayout();
            // TableLayoutPanel1
            this.TableLayoutPanel1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.TableLayoutPanel1.ColumnCount = 2;
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0f));
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0f));
            this.TableLayoutPanel1.Controls.Add(this.bApply, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.bCancel, 1, 0);
            this.TableLayoutPanel1.Location = new System.Drawing.Point(271, 225);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 1;
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0f));
            this.TableLayoutPanel1.Size = new System.Drawing.Size(146, 29);
            this.TableLayoutPanel1.TabIndex = 1;
            // bApply
            this.bApply.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.bApply.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.bApply.Location = new System.Drawing.Point(3, 3);
            this.bApply.Name = "bApply";
            this.bApply.Size = new System.Drawing.Size(67, 23);
            this.bApply.TabIndex = 0;
            this.bApply.Text = "OK";
            this.bApply.Click += new System.EventHandler(this.bApply_Click);
            // bCancel
            this.bCancel.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.bCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.bCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.bCancel.Location = new System.Drawing.Point(76, 3);
            this.bCancel.Name = "bCancel";
            this.bCancel.Size = new System.Drawing.Size(67, 23);
            this.bCancel.TabIndex = 1;
            this.bCancel.Text = "Cancel";
            this.bCancel.Click += new System.EventHandler(this.bCancel_Click);
            // ToolStrip1
            this.ToolStrip1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None;
            this.ToolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolFce,
            this.ToolStripSeparator1,
            this.toolQuery,
            this.toolSelect});
            this.ToolStrip1.Location = new System.Drawing.Point(9, 228);
            this.ToolStrip1.Name = "ToolStrip1";
            this.ToolStrip1.Size = new System.Drawing.Size(215, 25);
            this.ToolStrip1.TabIndex = 6;
            this.ToolStrip1.Text = "ToolStrip1";
            // toolFce
            this.toolFce.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.toolFce.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolDataIn,
            this.toolDataOut,
            this.toolDataRename,
            this.toolDataRecalculateAll,
            this.toolStripSeparator2,
            this.toolDataZoomSelected});
            this.toolFce.Image = ((System.Drawing.Image)(resources.GetObject("toolFce.Image")));
            this.toolFce.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolFce.Name = "toolFce";
            this.toolFce.Size = new System.Drawing.Size(61, 22);
            this.toolFce.Text = "Funkce";
            this.toolFce.ButtonClick += new System.EventHandler(this.toolFce_ButtonClick);
            // toolDataIn
            this.toolDataIn.Image = ((System.Drawing.Image)(resources.GetObject("toolDataIn.Image")));
            this.toolDataIn.Name = "toolDataIn";
            this.toolDataIn.Size = new System.Drawing.Size(213, 22);
            this.toolDataIn.Text = "Vybraná data do dialogu";
            this.toolDataIn.Click += new System.EventHandler(this.toolDataIn_Click);
            // toolDataOut
            this.toolDataOut.Image = ((System.Drawing.Image)(resources.GetObject("toolDataOut.Image")));
            this.toolDataOut.Name = "toolDataOut";
            this.toolDataOut.Size = new System.Drawing.Size(213, 22);
            this.toolDataOut.Text = "Nastavit data jako vybraná";
            this.toolDataOut.Click += new System.EventHandler(this.toolDataOut_Click);
            // toolDataRename
            this.toolDataRename.Name = "toolDataRename";
            this.toolDataRename.Size = new System.Drawing.Size(213, 22);
            this.toolDataRename.Text = "Přejmenovat vše";
            this.toolDataRename.Click += new System.EventHandler(this.toolDataRename_Click);
            // toolDataRecalculateAll
            this.toolDataRecalculateAll.Name = "toolDataRecalculateAll";
            this.toolDataRecalculateAll.Size = new System.Drawing.Size(213, 22);
            this.toolDataRecalculateAll.Text = "Přepočítat vše";
            this.toolDataRecalculateAll.Click += new System.EventHandler(this.toolDataRecalculateAll_Click);
            // toolStripSeparator2
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(210, 6);
            // toolDataZoomSelected
            this.toolDataZoomSelected.Name = "toolDataZoomSelected";
            this.toolDataZoomSelected.Size = new System.Drawing.Size(213, 22);
            this.toolDataZoomSelected.Text = "Zoom na vybraný";
            this.toolDataZoomSelected.Click += new System.EventHandler(this.toolDataZoomSelected_Click);
            // ToolStripSeparator1
            this.ToolStripSeparator1.Name = "ToolStripSeparator1";
            this.ToolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            // toolQuery
            this.toolQuery.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolQuery.Image = ((System.Drawing.Image)(resources.GetObject("toolQuery.Image")));
            this.toolQuery.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolQuery.Name = "toolQuery";
            this.toolQuery.Size = new System.Drawing.Size(23, 22);
            this.toolQuery.Text = "Nastavit dialog pro dotaz";
            this.toolQuery.Click += new System.EventHandler(this.toolQuery_Click);
            // toolSelect
            this.toolSelect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.toolSelect.Image = ((System.Drawing.Image)(resources.GetObject("toolSelect.Image")));
            this.toolSelect.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolSelect.Name = "toolSelect";
            this.toolSelect.Size = new System.Drawing.Size(82, 22);
            this.toolSelect.Text = "Provést dotaz";
            this.toolSelect.Click += new System.EventHandler(this.toolSelect_Click);
            // SplitContainer1
            this.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
            this.SplitContainer1.Location = new System.Drawing.Point(12, 12);
            this.SplitContainer1.Name = "SplitContainer1";
            this.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // SplitContainer1.Panel1
            this.SplitContainer1.Panel1.Controls.Add(this.btnRiver);
            this.SplitContainer1.Panel1.Controls.Add(this.txtCLength);
            this.SplitContainer1.Panel1.Controls.Add(this.bLength);
            this.SplitContainer1.Panel1.Controls.Add(this.lblFromNode);
            this.SplitContainer1.Panel1.Controls.Add(this.btnToNode);
            this.SplitContainer1.Panel1.Controls.Add(this.txtFromNode);
            this.SplitContainer1.Panel1.Controls.Add(this.btnFromNode);
            this.SplitContainer1.Panel1.Controls.Add(this.lblToNode);
            this.SplitContainer1.Panel1.Controls.Add(this.txtToNode);
            this.SplitContainer1.Panel1.Controls.Add(this.txtLength);
            this.SplitContainer1.Panel1.Controls.Add(this.lblLength);
            this.SplitContainer1.Panel1.Controls.Add(this.tbRiver);
            this.SplitContainer1.Panel1.Controls.Add(this.cbSubType);
            this.SplitContainer1.Panel1.Controls.Add(this.lblSubType);
            this.SplitContainer1.Panel1.Controls.Add(this.tbUnEdId);
            this.SplitContainer1.Panel1.Controls.Add(this.lblRiver);
            this.SplitContainer1.Panel1.Controls.Add(this.lblUnEdId);
            // SplitContainer1.Panel2
            this.SplitContainer1.Panel2.Controls.Add(this.DataGrid);
            this.SplitContainer1.Size = new System.Drawing.Size(406, 207);
            this.SplitContainer1.SplitterDistance = 83;
            this.SplitContainer1.TabIndex = 7;
            // btnRiver
            this.btnRiver.FlatAppearance.BorderSize = 0;
            this.btnRiver.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnRiver.Image = ((System.Drawing.Image)(resources.GetObject("btnRiver.Image")));
            this.btnRiver.Location = new System.Drawing.Point(381, 56);
            this.btnRiver.Margin = new System.Windows.Forms.Padding(0);
            this.btnRiver.Name = "btnRiver";
            this.btnRiver.Size = new System.Drawing.Size(20, 20);
            this.btnRiver.TabIndex = 49;
            this.btnRiver.TextAlign = System.Drawing.ContentAlignment.TopLeft;
            this.btnRiver.UseVisualStyleBackColor = true;
            this.btnRiver.Click += new System.EventHandler(this.btnRiver_Click);
            // txtCLength
            this.txtCLength.Enabled = false;
            this.txtCLength.Location = new System.Drawing.Point(168, 56);
            this.txtCLength.Name = "txtCLength";
            this.txtCLength.Size = new System.Drawing.Size(49, 20);
            this.txtCLength.TabIndex = 48;
            this.txtCLength.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // bLength
            this.bLength.FlatAppearance.BorderSize = 0;
            this.bLength.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.bLength.Image = ((System.Drawing.Image)(resources.GetObject("bLength.Image")));
            this.bLength.Location = new System.Drawing.Point(77, 56);
            this.bLength.Margin = new System.Windows.Forms.Padding(0);
            this.bLength.Name = "bLength";
            this.bLength.Size = new System.Drawing.Size(20, 20);
            this.bLength.TabIndex = 47;
            this.bLength.TextAlign = System.Drawing.ContentAlignment.TopRight;
            this.bLength.UseVisualStyleBackColor = true;
            this.bLength.Click += new System.EventHandler(this.bLength_Click);
            // lblFromNode
            this.lblFromNode.AutoSize = true;
            this.lblFromNode.Location = new System.Drawing.Point(0, 6);
            this.lblFromNode.Name = "lblFromNode";
            this.lblFromNode.Size = new System.Drawing.Size(75, 13);
            this.lblFromNode.TabIndex = 41;
            this.lblFromNode.Text = "Horní styčník:";
            // btnToNode
            this.btnToNode.FlatAppearance.BorderSize = 0;
            this.btnToNode.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnToNode.Image = ((System.Drawing.Image)(resources.GetObject("btnToNode.Image")));
            this.btnToNode.Location = new System.Drawing.Point(200, 28);
            this.btnToNode.Margin = new System.Windows.Forms.Padding(0);
            this.btnToNode.Name = "btnToNode";
            this.btnToNode.Size = new System.Drawing.Size(20, 20);
            this.btnToNode.TabIndex = 45;
            this.btnToNode.TextAlign = System.Drawing.ContentAlignment.TopRight;
            this.btnToNode.UseVisualStyleBackColor = true;
            this.btnToNode.Click += new System.EventHandler(this.btnToNode_Click);
            // txtFromNode
            this.txtFromNode.Enabled = false;
            this.txtFromNode.Location = new System.Drawing.Point(100, 3);
            this.txtFromNode.Name = "txtFromNode";
            this.txtFromNode.Size = new System.Drawing.Size(100, 20);
            this.txtFromNode.TabIndex = 42;
            // btnFromNode
            this.btnFromNode.FlatAppearance.BorderSize = 0;
            this.btnFromNode.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnFromNode.Image = ((System.Drawing.Image)(resources.GetObject("btnFromNode.Image")));
            this.btnFromNode.Location = new System.Drawing.Point(200, 3);
            this.btnFromNode.Margin = new System.Windows.Forms.Padding(0);
            this.btnFromNode.Name = "btnFromNode";
            this.btnFromNode.Size = new System.Drawing.Size(20, 20);
            this.btnFromNode.TabIndex = 43;
            this.btnFromNode.TextAlign = System.Drawing.ContentAlignment.TopLeft;
            this.btnFromNode.UseVisualStyleBackColor = true;
            this.btnFromNode.Click += new System.EventHandler(this.btnFromNode_Click);
            // lblToNode
            this.lblToNode.AutoSize = true;
            this.lblToNode.Location = new System.Drawing.Point(0, 32);
            this.lblToNode.Name = "lblToNode";
            this.lblToNode.Size = new System.Drawing.Size(74, 13);
            this.lblToNode.TabIndex = 44;
            this.lblToNode.Text = "Dolní styčník:";
            // txtToNode
            this.txtToNode.Enabled = false;
            this.txtToNode.Location = new System.Drawing.Point(100, 29);
            this.txtToNode.Name = "txtToNode";
            this.txtToNode.Size = new System.Drawing.Size(100, 20);
            this.txtToNode.TabIndex = 46;
            // txtLength
            this.txtLength.Location = new System.Drawing.Point(100, 56);
            this.txtLength.Name = "txtLength";
            this.txtLength.Size = new System.Drawing.Size(65, 20);
            this.txtLength.TabIndex = 40;
            // lblLength
            this.lblLength.AutoSize = true;
            this.lblLength.Location = new System.Drawing.Point(0, 58);
            this.lblLength.Name = "lblLength";
            this.lblLength.Size = new System.Drawing.Size(55, 13);
            this.lblLength.TabIndex = 39;
            this.lblLength.Text = "Délka [m]:";
            // tbRiver
            this.tbRiver.Location = new System.Drawing.Point(281, 56);
            this.tbRiver.Name = "tbRiver";
            this.tbRiver.Size = new System.Drawing.Size(100, 20);
            this.tbRiver.TabIndex = 25;
            // cbSubType
            this.cbSubType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbSubType.FormattingEnabled = true;
            this.cbSubType.Location = new System.Drawing.Point(281, 29);
            this.cbSubType.Name = "cbSubType";
            this.cbSubType.Size = new System.Drawing.Size(120, 21);
            this.cbSubType.TabIndex = 24;
            // lblSubType
            this.lblSubType.AutoSize = true;
            this.lblSubType.Location = new System.Drawing.Point(223, 32);
            this.lblSubType.Name = "lblSubType";
            this.lblSubType.Size = new System.Drawing.Size(28, 13);
            this.lblSubType.TabIndex = 23;
            this.lblSubType.Text = "Typ:";
            // tbUnEdId
            this.tbUnEdId.Location = new System.Drawing.Point(281, 3);
            this.tbUnEdId.Name = "tbUnEdId";
            this.tbUnEdId.Size = new System.Drawing.Size(120, 20);
            this.tbUnEdId.TabIndex = 1;
            // lblRiver
            this.lblRiver.AutoSize = true;
            this.lblRiver.Location = new System.Drawing.Point(223, 59);
            this.lblRiver.Name = "lblRiver";
            this.lblRiver.Size = new System.Drawing.Size(29, 13);
            this.lblRiver.TabIndex = 4;
            this.lblRiver.Text = "Tok:";
            // lblUnEdId
            this.lblUnEdId.AutoSize = true;
            this.lblUnEdId.Location = new System.Drawing.Point(223, 6);
            this.lblUnEdId.Name = "lblUnEdId";
            this.lblUnEdId.Size = new System.Drawing.Size(41, 13);
            this.lblUnEdId.TabIndex = 0;
            this.lblUnEdId.Text = "Název:";
            // DataGrid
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
            this.DataGrid.Size = new System.Drawing.Size(406, 120);
            this.DataGrid.TabIndex = 19;
            this.DataGrid.CellMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.DataGrid_CellMouseClick);
            this.DataGrid.KeyUp += new System.Windows.Forms.KeyEventHandler(this.DataGrid_KeyUp);
            // unEdObvebexReach
            this.AutoScaleDimensions = new System.Drawing.SizeF(6.0f, 13.0f);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(429, 266);
            this.Controls.Add(this.SplitContainer1);
            this.Controls.Add(this.ToolStrip1);
            this.Controls.Add(this.TableLayoutPanel1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "unEdObvebexReach";
            this.ShowIcon = false;
            this.Text = "Editor úseků toků";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.unEdObvebexReach_FormClosing);
            this.Load += new System.EventHandler(this.unEdObvebexReach_Load);
            this.Resize += new System.EventHandler(this.unEdObvebexReach_Resize);
            this.TableLayoutPanel1.ResumeLayout(false);
            this.ToolStrip1.ResumeLayout(false);
            this.ToolStrip1.PerformLayout();
            this.SplitContainer1.Panel1.ResumeLayout(false);
            this.SplitContainer1.Panel1.PerformLayout();
            this.SplitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)this.SplitContainer1).EndInit();
            this.SplitContainer1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)this.DataGrid).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }

}
