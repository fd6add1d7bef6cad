using System;
using System.Diagnostics;
using System.Windows.Forms;
using System.ComponentModel;
using ZedGraph;
using Label = System.Windows.Forms.Label;

namespace sellaTia.Brararex.Welratia
{
    public partial class sellaTiaObvebexCrossSection : Form
    {
        // Inicializace komponent
        // ==========================================================================================
        internal TableLayoutPanel TableLayoutPanel1;
        internal Button bApply;
        internal Button bCancel;
        internal ToolStrip ToolStrip1;
        internal ToolStripSeparator ToolStripSeparator1;
        internal ToolStripButton toolQuery;
        internal ToolStripButton toolSelect;
        internal SplitContainer SplitContainer1;
        internal SplitContainer SplitContainer2;
        internal TextBox tbRiver;
        internal ComboBox cbSubType;
        internal Label lblSubType;
        internal TextBox tbDescription;
        internal Label lblStationing;
        internal Label lblDecription;
        internal TextBox tbStationing;
        internal DataGridView XYZGrid;
        internal Label lblSellaTiaId;
        internal Label lblRiver;
        internal TextBox tbSellaTiaId;
        internal ZedGraphControl XYZGraph;
        internal DataGridView DataGrid;
        DataGridViewTextBoxColumn Column1;
        internal ContextMenuStrip ctxRowMenu;
        internal ToolStripMenuItem ctxRowMenuLeftBankJunction;
        internal ToolStripMenuItem ctxRowMenuReachJunction;
        ToolStripMenuItem ctxRowMenuRightBankJunction;
        ToolStripSplitButton toolFce;
        ToolStripMenuItem toolDataIn;
        ToolStripMenuItem toolDataOut;
        ToolStripMenuItem toolDataZoomSelected;
        ToolStripMenuItem toolDataRename;
        ToolStripSeparator toolStripSeparator2;
        internal Button btnRiver;
        ToolStripMenuItem toolDataUpdateSelected;
        private IContainer components;

        [DebuggerStepThrough()]
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(sellaTiaObvebexCrossSection));
            this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.bApply = new System.Windows.Forms.Button();
            this.bCancel = new System.Windows.Forms.Button();
            this.ToolStrip1 = new System.Windows.Forms.ToolStrip();
            this.toolFce = new System.Windows.Forms.ToolStripSplitButton();
            this.toolDataIn = new System.Windows.Forms.ToolStripMenuItem();
            this.toolDataOut = new System.Windows.Forms.ToolStripMenuItem();
            this.toolDataRename = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.toolDataZoomSelected = new System.Windows.Forms.ToolStripMenuItem();
            this.toolDataUpdateSelected = new System.Windows.Forms.ToolStripMenuItem();
            this.ToolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.toolQuery = new System.Windows.Forms.ToolStripButton();
            this.toolSelect = new System.Windows.Forms.ToolStripButton();
            this.SplitContainer1 = new System.Windows.Forms.SplitContainer();
            this.SplitContainer2 = new System.Windows.Forms.SplitContainer();
            this.btnRiver = new System.Windows.Forms.Button();
            this.tbRiver = new System.Windows.Forms.TextBox();
            this.cbSubType = new System.Windows.Forms.ComboBox();
            this.lblSubType = new System.Windows.Forms.Label();
            this.tbDescription = new System.Windows.Forms.TextBox();
            this.lblStationing = new System.Windows.Forms.Label();
            this.lblDecription = new System.Windows.Forms.Label();
            this.tbStationing = new System.Windows.Forms.TextBox();
            this.XYZGrid = new System.Windows.Forms.DataGridView();
            this.Column1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.lblSellaTiaId = new System.Windows.Forms.Label();
            this.lblRiver = new System.Windows.Forms.Label();
            this.tbSellaTiaId = new System.Windows.Forms.TextBox();
            this.XYZGraph = new ZedGraph.ZedGraphControl();
            this.DataGrid = new System.Windows.Forms.DataGridView();
            this.ctxRowMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.ctxRowMenuLeftBankJunction = new System.Windows.Forms.ToolStripMenuItem();
            this.ctxRowMenuReachJunction = new System.Windows.Forms.ToolStripMenuItem();
            this.ctxRowMenuRightBankJunction = new System.Windows.Forms.ToolStripMenuItem();
            this.TableLayoutPanel1.SuspendLayout();
            this.ToolStrip1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.SplitContainer1)).BeginInit();
            this.SplitContainer1.Panel1.SuspendLayout();
            this.SplitContainer1.Panel2.SuspendLayout();
            this.SplitContainer1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.SplitContainer2)).BeginInit();
            this.SplitContainer2.Panel1.SuspendLayout();
            this.SplitContainer2.Panel2.SuspendLayout();
            this.SplitContainer2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.XYZGrid)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DataGrid)).BeginInit();
            this.ctxRowMenu.SuspendLayout();
            this.SuspendLayout();
            // 
            // TableLayoutPanel1
            // 
            this.TableLayoutPanel1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.TableLayoutPanel1.ColumnCount = 2;
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.Controls.Add(this.bApply, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.bCancel, 1, 0);
            this.TableLayoutPanel1.Location = new System.Drawing.Point(612, 467);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 1;
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.Size = new System.Drawing.Size(146, 29);
            this.TableLayoutPanel1.TabIndex = 1;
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
            // ToolStrip1
            // 
            this.ToolStrip1.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None;
            this.ToolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolFce,
            this.ToolStripSeparator1,
            this.toolQuery,
            this.toolSelect});
            this.ToolStrip1.Location = new System.Drawing.Point(9, 470);
            this.ToolStrip1.Name = "ToolStrip1";
            this.ToolStrip1.Size = new System.Drawing.Size(215, 25);
            this.ToolStrip1.TabIndex = 6;
            this.ToolStrip1.Text = "ToolStrip1";
            // 
            // toolFce
            // 
            this.toolFce.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.toolFce.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolDataIn,
            this.toolDataOut,
            this.toolDataRename,
            this.toolStripSeparator2,
            this.toolDataZoomSelected,
            this.toolDataUpdateSelected});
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
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(210, 6);
            // 
            // toolDataZoomSelected
            // 
            this.toolDataZoomSelected.Name = "toolDataZoomSelected";
            this.toolDataZoomSelected.Size = new System.Drawing.Size(213, 22);
            this.toolDataZoomSelected.Text = "Zoom na vybraný";
            this.toolDataZoomSelected.Click += new System.EventHandler(this.toolDataZoomSelected_Click);
            // 
            // toolDataUpdateSelected
            // 
            this.toolDataUpdateSelected.Name = "toolDataUpdateSelected";
            this.toolDataUpdateSelected.Size = new System.Drawing.Size(213, 22);
            this.toolDataUpdateSelected.Text = "Změna dat vybraného";
            this.toolDataUpdateSelected.Click += new System.EventHandler(this.toolDataUpdateSelected_Click);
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
            // SplitContainer1
            // 
            this.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
            this.SplitContainer1.Location = new System.Drawing.Point(12, 12);
            this.SplitContainer1.Name = "SplitContainer1";
            this.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // SplitContainer1.Panel1
            // 
            this.SplitContainer1.Panel1.Controls.Add(this.SplitContainer2);
            // 
            // SplitContainer1.Panel2
            // 
            this.SplitContainer1.Panel2.Controls.Add(this.DataGrid);
            this.SplitContainer1.Size = new System.Drawing.Size(747, 441);
            this.SplitContainer1.SplitterDistance = 338;
            this.SplitContainer1.TabIndex = 7;
            // 
            // SplitContainer2
            // 
            this.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.SplitContainer2.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
            this.SplitContainer2.Location = new System.Drawing.Point(0, 0);
            this.SplitContainer2.Name = "SplitContainer2";
            // 
            // SplitContainer2.Panel1
            // 
            this.SplitContainer2.Panel1.Controls.Add(this.btnRiver);
            this.SplitContainer2.Panel1.Controls.Add(this.tbRiver);
            this.SplitContainer2.Panel1.Controls.Add(this.cbSubType);
            this.SplitContainer2.Panel1.Controls.Add(this.lblSubType);
            this.SplitContainer2.Panel1.Controls.Add(this.tbDescription);
            this.SplitContainer2.Panel1.Controls.Add(this.lblStationing);
            this.SplitContainer2.Panel1.Controls.Add(this.lblDecription);
            this.SplitContainer2.Panel1.Controls.Add(this.tbStationing);
            this.SplitContainer2.Panel1.Controls.Add(this.XYZGrid);
            this.SplitContainer2.Panel1.Controls.Add(this.lblSellaTiaId);
            this.SplitContainer2.Panel1.Controls.Add(this.lblRiver);
            this.SplitContainer2.Panel1.Controls.Add(this.tbSellaTiaId);
            this.SplitContainer2.Panel1.Resize += new System.EventHandler(this.SplitContainer2_Panel1_Resize);
            // 
            // SplitContainer2.Panel2
            // 
            this.SplitContainer2.Panel2.Controls.Add(this.XYZGraph);
            this.SplitContainer2.Size = new System.Drawing.Size(747, 338);
            this.SplitContainer2.SplitterDistance = 384;
            this.SplitContainer2.TabIndex = 0;
            // 
            // btnRiver
            // 
            this.btnRiver.FlatAppearance.BorderSize = 0;
            this.btnRiver.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnRiver.Image = ((System.Drawing.Image)(resources.GetObject("btnRiver.Image")));
            this.btnRiver.Location = new System.Drawing.Point(179, 29);
            this.btnRiver.Margin = new System.Windows.Forms.Padding(0);
            this.btnRiver.Name = "btnRiver";
            this.btnRiver.Size = new System.Drawing.Size(20, 20);
            this.btnRiver.TabIndex = 51;
            this.btnRiver.TextAlign = System.Drawing.ContentAlignment.TopLeft;
            this.btnRiver.UseVisualStyleBackColor = true;
            this.btnRiver.Click += new System.EventHandler(this.btnRiver_Click);
            // 
            // tbRiver
            // 
            this.tbRiver.Location = new System.Drawing.Point(69, 29);
            this.tbRiver.Name = "tbRiver";
            this.tbRiver.Size = new System.Drawing.Size(110, 20);
            this.tbRiver.TabIndex = 25;
            // 
            // cbSubType
            // 
            this.cbSubType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbSubType.FormattingEnabled = true;
            this.cbSubType.Location = new System.Drawing.Point(266, 2);
            this.cbSubType.Name = "cbSubType";
            this.cbSubType.Size = new System.Drawing.Size(110, 21);
            this.cbSubType.TabIndex = 24;
            // 
            // lblSubType
            // 
            this.lblSubType.AutoSize = true;
            this.lblSubType.Location = new System.Drawing.Point(205, 6);
            this.lblSubType.Name = "lblSubType";
            this.lblSubType.Size = new System.Drawing.Size(28, 13);
            this.lblSubType.TabIndex = 23;
            this.lblSubType.Text = "Typ:";
            // 
            // tbDescription
            // 
            this.tbDescription.Location = new System.Drawing.Point(69, 55);
            this.tbDescription.Name = "tbDescription";
            this.tbDescription.Size = new System.Drawing.Size(307, 20);
            this.tbDescription.TabIndex = 18;
            // 
            // lblStationing
            // 
            this.lblStationing.AutoSize = true;
            this.lblStationing.Location = new System.Drawing.Point(205, 32);
            this.lblStationing.Name = "lblStationing";
            this.lblStationing.Size = new System.Drawing.Size(56, 13);
            this.lblStationing.TabIndex = 10;
            this.lblStationing.Text = "Staničení:";
            // 
            // lblDecription
            // 
            this.lblDecription.AutoSize = true;
            this.lblDecription.Location = new System.Drawing.Point(3, 58);
            this.lblDecription.Name = "lblDecription";
            this.lblDecription.Size = new System.Drawing.Size(60, 13);
            this.lblDecription.TabIndex = 17;
            this.lblDecription.Text = "Poznámka:";
            // 
            // tbStationing
            // 
            this.tbStationing.Location = new System.Drawing.Point(266, 29);
            this.tbStationing.Name = "tbStationing";
            this.tbStationing.Size = new System.Drawing.Size(110, 20);
            this.tbStationing.TabIndex = 11;
            // 
            // XYZGrid
            // 
            this.XYZGrid.AllowUserToAddRows = false;
            this.XYZGrid.AllowUserToDeleteRows = false;
            this.XYZGrid.AllowUserToResizeRows = false;
            this.XYZGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells;
            this.XYZGrid.BackgroundColor = System.Drawing.SystemColors.ButtonFace;
            this.XYZGrid.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
            this.XYZGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single;
            this.XYZGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.XYZGrid.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.Column1});
            this.XYZGrid.Location = new System.Drawing.Point(0, 81);
            this.XYZGrid.Name = "XYZGrid";
            this.XYZGrid.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single;
            this.XYZGrid.RowHeadersWidth = 15;
            this.XYZGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            this.XYZGrid.RowTemplate.Height = 18;
            this.XYZGrid.Size = new System.Drawing.Size(384, 257);
            this.XYZGrid.TabIndex = 1;
            this.XYZGrid.CellMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.XYZGrid_CellMouseClick);
            this.XYZGrid.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.XYZGrid_CellValueChanged);
            this.XYZGrid.MouseClick += new System.Windows.Forms.MouseEventHandler(this.XYZGrid_MouseClick);
            this.XYZGrid.RowStateChanged += new System.Windows.Forms.DataGridViewRowStateChangedEventHandler(this.XYZGrid_RowStateChanged);
            this.XYZGrid.Leave += new System.EventHandler(this.XYZGrid_Leave);
            // 
            // Column1
            // 
            this.Column1.HeaderText = "Column1";
            this.Column1.Name = "Column1";
            this.Column1.Width = 73;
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
            // lblRiver
            // 
            this.lblRiver.AutoSize = true;
            this.lblRiver.Location = new System.Drawing.Point(3, 32);
            this.lblRiver.Name = "lblRiver";
            this.lblRiver.Size = new System.Drawing.Size(29, 13);
            this.lblRiver.TabIndex = 4;
            this.lblRiver.Text = "Tok:";
            // 
            // tbSellaTiaId
            // 
            this.tbSellaTiaId.Location = new System.Drawing.Point(69, 3);
            this.tbSellaTiaId.Name = "tbSellaTiaId";
            this.tbSellaTiaId.Size = new System.Drawing.Size(130, 20);
            this.tbSellaTiaId.TabIndex = 1;
            // 
            // XYZGraph
            // 
            this.XYZGraph.Dock = System.Windows.Forms.DockStyle.Fill;
            this.XYZGraph.EditModifierKeys = System.Windows.Forms.Keys.None;
            this.XYZGraph.LinkModifierKeys = System.Windows.Forms.Keys.None;
            this.XYZGraph.Location = new System.Drawing.Point(0, 0);
            this.XYZGraph.Name = "XYZGraph";
            this.XYZGraph.ScrollGrace = 0D;
            this.XYZGraph.ScrollMaxX = 0D;
            this.XYZGraph.ScrollMaxY = 0D;
            this.XYZGraph.ScrollMaxY2 = 0D;
            this.XYZGraph.ScrollMinX = 0D;
            this.XYZGraph.ScrollMinY = 0D;
            this.XYZGraph.ScrollMinY2 = 0D;
            this.XYZGraph.Size = new System.Drawing.Size(359, 338);
            this.XYZGraph.TabIndex = 0;
            this.XYZGraph.UseExtendedPrintDialog = true;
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
            this.DataGrid.Size = new System.Drawing.Size(747, 99);
            this.DataGrid.TabIndex = 19;
            this.DataGrid.CellMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.DataGrid_CellMouseClick);
            this.DataGrid.KeyUp += new System.Windows.Forms.KeyEventHandler(this.DataGrid_KeyUp);
            // 
            // ctxRowMenu
            // 
            this.ctxRowMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.ctxRowMenuLeftBankJunction,
            this.ctxRowMenuReachJunction,
            this.ctxRowMenuRightBankJunction});
            this.ctxRowMenu.Name = "ctxColumnMenu";
            this.ctxRowMenu.Size = new System.Drawing.Size(278, 70);
            // 
            // ctxRowMenuLeftBankJunction
            // 
            this.ctxRowMenuLeftBankJunction.Name = "ctxRowMenuLeftBankJunction";
            this.ctxRowMenuLeftBankJunction.Size = new System.Drawing.Size(277, 22);
            this.ctxRowMenuLeftBankJunction.Text = "Přesunout/vytvořit bod levého břehu";
            this.ctxRowMenuLeftBankJunction.Click += new System.EventHandler(this.ctxRowMenuLeftBankJunction_Click);
            // 
            // ctxRowMenuReachJunction
            // 
            this.ctxRowMenuReachJunction.Name = "ctxRowMenuReachJunction";
            this.ctxRowMenuReachJunction.Size = new System.Drawing.Size(277, 22);
            this.ctxRowMenuReachJunction.Text = "Přesunout/vytvořit bod úseku toku";
            this.ctxRowMenuReachJunction.Click += new System.EventHandler(this.ctxRowMenuReachJunction_Click);
            // 
            // ctxRowMenuRightBankJunction
            // 
            this.ctxRowMenuRightBankJunction.Name = "ctxRowMenuRightBankJunction";
            this.ctxRowMenuRightBankJunction.Size = new System.Drawing.Size(277, 22);
            this.ctxRowMenuRightBankJunction.Text = "Přesunout/vytvořit bod pravého břehu";
            this.ctxRowMenuRightBankJunction.Click += new System.EventHandler(this.ctxRowMenuRightBankJunction_Click);
            // 
            // sellaTiaObvebexCrossSection
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(770, 508);
            this.Controls.Add(this.SplitContainer1);
            this.Controls.Add(this.ToolStrip1);
            this.Controls.Add(this.TableLayoutPanel1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "sellaTiaObvebexCrossSection";
            this.ShowIcon = false;
            this.Text = "Editor příčných profilů";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.sellaTiaObvebexCrossSection_FormClosing);
            this.Load += new System.EventHandler(this.sellaTiaObvebexCrossSection_Load);
            this.Resize += new System.EventHandler(this.sellaTiaObvebexCrossSection_Resize);
            this.TableLayoutPanel1.ResumeLayout(false);
            this.ToolStrip1.ResumeLayout(false);
            this.ToolStrip1.PerformLayout();
            this.SplitContainer1.Panel1.ResumeLayout(false);
            this.SplitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.SplitContainer1)).EndInit();
            this.SplitContainer1.ResumeLayout(false);
            this.SplitContainer2.Panel1.ResumeLayout(false);
            this.SplitContainer2.Panel1.PerformLayout();
            this.SplitContainer2.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.SplitContainer2)).EndInit();
            this.SplitContainer2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.XYZGrid)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DataGrid)).EndInit();
            this.ctxRowMenu.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
