namespace sellaTia.Brararex.Hydro
{
    partial class unEdObvebexCatchment
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(unEdObvebexCatchment));
            this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.bApply = new System.Windows.Forms.Button();
            this.bCancel = new System.Windows.Forms.Button();
            this.ToolStrip1 = new System.Windows.Forms.ToolStrip();
            this.toolFce = new System.Windows.Forms.ToolStripSplitButton();
            this.toolDataIn = new System.Windows.Forms.ToolStripMenuItem();
            this.toolDataOut = new System.Windows.Forms.ToolStripMenuItem();
            this.toolArea = new System.Windows.Forms.ToolStripMenuItem();
            this.toolDataRename = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.toolSelectConnectedNode = new System.Windows.Forms.ToolStripMenuItem();
            this.toolSelectConnectedPipes = new System.Windows.Forms.ToolStripMenuItem();
            this.ToolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.toolQuery = new System.Windows.Forms.ToolStripButton();
            this.toolSelect = new System.Windows.Forms.ToolStripButton();
            this.SplitContainer1 = new System.Windows.Forms.SplitContainer();
            this.lblState = new System.Windows.Forms.Label();
            this.cbState = new System.Windows.Forms.ComboBox();
            this.cbSystem = new System.Windows.Forms.ComboBox();
            this.lblToNode = new System.Windows.Forms.Label();
            this.lblSystem = new System.Windows.Forms.Label();
            this.lblName = new System.Windows.Forms.Label();
            this.txtNote = new System.Windows.Forms.TextBox();
            this.txtUnEdID = new System.Windows.Forms.TextBox();
            this.gbCtch3 = new System.Windows.Forms.GroupBox();
            this.txtVyska = new System.Windows.Forms.TextBox();
            this.lblVyska = new System.Windows.Forms.Label();
            this.cbDevelopmentType = new System.Windows.Forms.ComboBox();
            this.lblDevelopmentType = new System.Windows.Forms.Label();
            this.txtPotreba = new System.Windows.Forms.TextBox();
            this.lblPotreba = new System.Windows.Forms.Label();
            this.txtObyvatel = new System.Windows.Forms.TextBox();
            this.lblObyvatel = new System.Windows.Forms.Label();
            this.txtToNode = new System.Windows.Forms.TextBox();
            this.lblNote = new System.Windows.Forms.Label();
            this.btnToNode = new System.Windows.Forms.Button();
            this.gbCtch1 = new System.Windows.Forms.GroupBox();
            this.btnCalcArea = new System.Windows.Forms.Button();
            this.txtKf = new System.Windows.Forms.TextBox();
            this.lblKf = new System.Windows.Forms.Label();
            this.txtPlocha = new System.Windows.Forms.TextBox();
            this.lblPlocha = new System.Windows.Forms.Label();
            this.cbSubType = new System.Windows.Forms.ComboBox();
            this.lblSubType = new System.Windows.Forms.Label();
            this.DataGrid = new System.Windows.Forms.DataGridView();
            this.gbCtch2 = new System.Windows.Forms.GroupBox();
            this.txtToc = new System.Windows.Forms.TextBox();
            this.lblToc = new System.Windows.Forms.Label();
            this.lblLength = new System.Windows.Forms.Label();
            this.txtSlope = new System.Windows.Forms.TextBox();
            this.lblSlope = new System.Windows.Forms.Label();
            this.txtLength = new System.Windows.Forms.TextBox();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.toolLengthSlope = new System.Windows.Forms.ToolStripMenuItem();
            this.toolToc = new System.Windows.Forms.ToolStripMenuItem();
            this.TableLayoutPanel1.SuspendLayout();
            this.ToolStrip1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.SplitContainer1)).BeginInit();
            this.SplitContainer1.Panel1.SuspendLayout();
            this.SplitContainer1.Panel2.SuspendLayout();
            this.SplitContainer1.SuspendLayout();
            this.gbCtch3.SuspendLayout();
            this.gbCtch1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DataGrid)).BeginInit();
            this.gbCtch2.SuspendLayout();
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
            this.TableLayoutPanel1.Location = new System.Drawing.Point(281, 499);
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
            this.ToolStrip1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None;
            this.ToolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolFce,
            this.ToolStripSeparator1,
            this.toolQuery,
            this.toolSelect});
            this.ToolStrip1.Location = new System.Drawing.Point(9, 502);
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
            this.toolStripSeparator3,
            this.toolArea,
            this.toolLengthSlope,
            this.toolToc,
            this.toolDataRename,
            this.toolStripSeparator2,
            this.toolSelectConnectedNode,
            this.toolSelectConnectedPipes});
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
            this.toolDataIn.Size = new System.Drawing.Size(285, 22);
            this.toolDataIn.Text = "Vybraná data do dialogu";
            this.toolDataIn.Click += new System.EventHandler(this.toolDataIn_Click);
            // 
            // toolDataOut
            // 
            this.toolDataOut.Image = ((System.Drawing.Image)(resources.GetObject("toolDataOut.Image")));
            this.toolDataOut.Name = "toolDataOut";
            this.toolDataOut.Size = new System.Drawing.Size(285, 22);
            this.toolDataOut.Text = "Nastavit data jako vybraná";
            this.toolDataOut.Click += new System.EventHandler(this.toolDataOut_Click);
            // 
            // toolArea
            // 
            this.toolArea.Name = "toolArea";
            this.toolArea.Size = new System.Drawing.Size(285, 22);
            this.toolArea.Text = "Přepočítat plochu vybraných";
            this.toolArea.Click += new System.EventHandler(this.toolArea_Click);
            // 
            // toolDataRename
            // 
            this.toolDataRename.Name = "toolDataRename";
            this.toolDataRename.Size = new System.Drawing.Size(285, 22);
            this.toolDataRename.Text = "Přejmenovat vybrané";
            this.toolDataRename.Click += new System.EventHandler(this.toolDataRename_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(282, 6);
            // 
            // toolSelectConnectedNode
            // 
            this.toolSelectConnectedNode.Name = "toolSelectConnectedNode";
            this.toolSelectConnectedNode.Size = new System.Drawing.Size(285, 22);
            this.toolSelectConnectedNode.Text = "Výběr připojené šachty";
            this.toolSelectConnectedNode.Click += new System.EventHandler(this.toolSelectConnectedNode_Click);
            // 
            // toolSelectConnectedPipes
            // 
            this.toolSelectConnectedPipes.Name = "toolSelectConnectedPipes";
            this.toolSelectConnectedPipes.Size = new System.Drawing.Size(285, 22);
            this.toolSelectConnectedPipes.Text = "Výběr připojených potrubí";
            this.toolSelectConnectedPipes.Click += new System.EventHandler(this.toolSelectConnectedPipes_Click);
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
            this.SplitContainer1.Panel1.Controls.Add(this.gbCtch2);
            this.SplitContainer1.Panel1.Controls.Add(this.lblState);
            this.SplitContainer1.Panel1.Controls.Add(this.cbState);
            this.SplitContainer1.Panel1.Controls.Add(this.cbSystem);
            this.SplitContainer1.Panel1.Controls.Add(this.lblToNode);
            this.SplitContainer1.Panel1.Controls.Add(this.lblSystem);
            this.SplitContainer1.Panel1.Controls.Add(this.lblName);
            this.SplitContainer1.Panel1.Controls.Add(this.txtNote);
            this.SplitContainer1.Panel1.Controls.Add(this.txtUnEdID);
            this.SplitContainer1.Panel1.Controls.Add(this.gbCtch3);
            this.SplitContainer1.Panel1.Controls.Add(this.txtToNode);
            this.SplitContainer1.Panel1.Controls.Add(this.lblNote);
            this.SplitContainer1.Panel1.Controls.Add(this.btnToNode);
            this.SplitContainer1.Panel1.Controls.Add(this.gbCtch1);
            // 
            // SplitContainer1.Panel2
            // 
            this.SplitContainer1.Panel2.Controls.Add(this.DataGrid);
            this.SplitContainer1.Size = new System.Drawing.Size(419, 480);
            this.SplitContainer1.SplitterDistance = 337;
            this.SplitContainer1.TabIndex = 7;
            // 
            // lblState
            // 
            this.lblState.AutoSize = true;
            this.lblState.Location = new System.Drawing.Point(213, 32);
            this.lblState.Name = "lblState";
            this.lblState.Size = new System.Drawing.Size(32, 13);
            this.lblState.TabIndex = 58;
            this.lblState.Text = "Stav:";
            // 
            // cbState
            // 
            this.cbState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbState.FormattingEnabled = true;
            this.cbState.Location = new System.Drawing.Point(305, 31);
            this.cbState.Name = "cbState";
            this.cbState.Size = new System.Drawing.Size(100, 21);
            this.cbState.TabIndex = 59;
            // 
            // cbSystem
            // 
            this.cbSystem.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbSystem.FormattingEnabled = true;
            this.cbSystem.Location = new System.Drawing.Point(305, 4);
            this.cbSystem.Name = "cbSystem";
            this.cbSystem.Size = new System.Drawing.Size(100, 21);
            this.cbSystem.TabIndex = 57;
            // 
            // lblToNode
            // 
            this.lblToNode.AutoSize = true;
            this.lblToNode.Location = new System.Drawing.Point(6, 6);
            this.lblToNode.Name = "lblToNode";
            this.lblToNode.Size = new System.Drawing.Size(71, 13);
            this.lblToNode.TabIndex = 49;
            this.lblToNode.Text = "Dolní šachta:";
            // 
            // lblSystem
            // 
            this.lblSystem.AutoSize = true;
            this.lblSystem.Location = new System.Drawing.Point(213, 7);
            this.lblSystem.Name = "lblSystem";
            this.lblSystem.Size = new System.Drawing.Size(44, 13);
            this.lblSystem.TabIndex = 56;
            this.lblSystem.Text = "Systém:";
            // 
            // lblName
            // 
            this.lblName.AutoSize = true;
            this.lblName.Location = new System.Drawing.Point(6, 32);
            this.lblName.Name = "lblName";
            this.lblName.Size = new System.Drawing.Size(41, 13);
            this.lblName.TabIndex = 47;
            this.lblName.Text = "Název:";
            // 
            // txtNote
            // 
            this.txtNote.Location = new System.Drawing.Point(90, 305);
            this.txtNote.Name = "txtNote";
            this.txtNote.Size = new System.Drawing.Size(323, 20);
            this.txtNote.TabIndex = 53;
            // 
            // txtUnEdID
            // 
            this.txtUnEdID.Location = new System.Drawing.Point(102, 29);
            this.txtUnEdID.Name = "txtUnEdID";
            this.txtUnEdID.Size = new System.Drawing.Size(88, 20);
            this.txtUnEdID.TabIndex = 48;
            // 
            // gbCtch3
            // 
            this.gbCtch3.Controls.Add(this.txtVyska);
            this.gbCtch3.Controls.Add(this.lblVyska);
            this.gbCtch3.Controls.Add(this.cbDevelopmentType);
            this.gbCtch3.Controls.Add(this.lblDevelopmentType);
            this.gbCtch3.Controls.Add(this.txtPotreba);
            this.gbCtch3.Controls.Add(this.lblPotreba);
            this.gbCtch3.Controls.Add(this.txtObyvatel);
            this.gbCtch3.Controls.Add(this.lblObyvatel);
            this.gbCtch3.Location = new System.Drawing.Point(6, 205);
            this.gbCtch3.Name = "gbCtch3";
            this.gbCtch3.Size = new System.Drawing.Size(406, 94);
            this.gbCtch3.TabIndex = 55;
            this.gbCtch3.TabStop = false;
            // 
            // txtVyska
            // 
            this.txtVyska.Location = new System.Drawing.Point(336, 66);
            this.txtVyska.Name = "txtVyska";
            this.txtVyska.Size = new System.Drawing.Size(65, 20);
            this.txtVyska.TabIndex = 31;
            // 
            // lblVyska
            // 
            this.lblVyska.AutoSize = true;
            this.lblVyska.Location = new System.Drawing.Point(192, 69);
            this.lblVyska.Name = "lblVyska";
            this.lblVyska.Size = new System.Drawing.Size(101, 13);
            this.lblVyska.TabIndex = 30;
            this.lblVyska.Text = "Výška zástavby [m]:";
            // 
            // cbDevelopmentType
            // 
            this.cbDevelopmentType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbDevelopmentType.FormattingEnabled = true;
            this.cbDevelopmentType.Location = new System.Drawing.Point(110, 13);
            this.cbDevelopmentType.Name = "cbDevelopmentType";
            this.cbDevelopmentType.Size = new System.Drawing.Size(291, 21);
            this.cbDevelopmentType.TabIndex = 29;
            this.cbDevelopmentType.SelectedIndexChanged += new System.EventHandler(this.cbDevelopmentType_SelectedIndexChanged);
            // 
            // lblDevelopmentType
            // 
            this.lblDevelopmentType.AutoSize = true;
            this.lblDevelopmentType.Location = new System.Drawing.Point(9, 16);
            this.lblDevelopmentType.Name = "lblDevelopmentType";
            this.lblDevelopmentType.Size = new System.Drawing.Size(73, 13);
            this.lblDevelopmentType.TabIndex = 28;
            this.lblDevelopmentType.Text = "Typ zástavby:";
            // 
            // txtPotreba
            // 
            this.txtPotreba.Location = new System.Drawing.Point(336, 40);
            this.txtPotreba.Name = "txtPotreba";
            this.txtPotreba.Size = new System.Drawing.Size(65, 20);
            this.txtPotreba.TabIndex = 27;
            // 
            // lblPotreba
            // 
            this.lblPotreba.AutoSize = true;
            this.lblPotreba.Location = new System.Drawing.Point(192, 43);
            this.lblPotreba.Name = "lblPotreba";
            this.lblPotreba.Size = new System.Drawing.Size(124, 13);
            this.lblPotreba.TabIndex = 26;
            this.lblPotreba.Text = "Potřeba vody [l/os/den]:";
            // 
            // txtObyvatel
            // 
            this.txtObyvatel.Location = new System.Drawing.Point(110, 40);
            this.txtObyvatel.Name = "txtObyvatel";
            this.txtObyvatel.Size = new System.Drawing.Size(65, 20);
            this.txtObyvatel.TabIndex = 23;
            // 
            // lblObyvatel
            // 
            this.lblObyvatel.AutoSize = true;
            this.lblObyvatel.Location = new System.Drawing.Point(9, 43);
            this.lblObyvatel.Name = "lblObyvatel";
            this.lblObyvatel.Size = new System.Drawing.Size(81, 13);
            this.lblObyvatel.TabIndex = 22;
            this.lblObyvatel.Text = "Počet obyvatel:";
            // 
            // txtToNode
            // 
            this.txtToNode.Enabled = false;
            this.txtToNode.Location = new System.Drawing.Point(102, 3);
            this.txtToNode.Name = "txtToNode";
            this.txtToNode.Size = new System.Drawing.Size(88, 20);
            this.txtToNode.TabIndex = 51;
            // 
            // lblNote
            // 
            this.lblNote.AutoSize = true;
            this.lblNote.Location = new System.Drawing.Point(6, 308);
            this.lblNote.Name = "lblNote";
            this.lblNote.Size = new System.Drawing.Size(60, 13);
            this.lblNote.TabIndex = 52;
            this.lblNote.Text = "Poznámka:";
            // 
            // btnToNode
            // 
            this.btnToNode.FlatAppearance.BorderSize = 0;
            this.btnToNode.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnToNode.Image = ((System.Drawing.Image)(resources.GetObject("btnToNode.Image")));
            this.btnToNode.Location = new System.Drawing.Point(190, 2);
            this.btnToNode.Margin = new System.Windows.Forms.Padding(0);
            this.btnToNode.Name = "btnToNode";
            this.btnToNode.Size = new System.Drawing.Size(20, 20);
            this.btnToNode.TabIndex = 50;
            this.btnToNode.TextAlign = System.Drawing.ContentAlignment.TopRight;
            this.btnToNode.UseVisualStyleBackColor = true;
            this.btnToNode.Click += new System.EventHandler(this.btnToNode_Click);
            // 
            // gbCtch1
            // 
            this.gbCtch1.Controls.Add(this.btnCalcArea);
            this.gbCtch1.Controls.Add(this.txtKf);
            this.gbCtch1.Controls.Add(this.lblKf);
            this.gbCtch1.Controls.Add(this.txtPlocha);
            this.gbCtch1.Controls.Add(this.lblPlocha);
            this.gbCtch1.Controls.Add(this.cbSubType);
            this.gbCtch1.Controls.Add(this.lblSubType);
            this.gbCtch1.Location = new System.Drawing.Point(6, 55);
            this.gbCtch1.Name = "gbCtch1";
            this.gbCtch1.Size = new System.Drawing.Size(406, 69);
            this.gbCtch1.TabIndex = 54;
            this.gbCtch1.TabStop = false;
            // 
            // btnCalcArea
            // 
            this.btnCalcArea.FlatAppearance.BorderSize = 0;
            this.btnCalcArea.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnCalcArea.Image = ((System.Drawing.Image)(resources.GetObject("btnCalcArea.Image")));
            this.btnCalcArea.Location = new System.Drawing.Point(84, 40);
            this.btnCalcArea.Margin = new System.Windows.Forms.Padding(0);
            this.btnCalcArea.Name = "btnCalcArea";
            this.btnCalcArea.Size = new System.Drawing.Size(20, 20);
            this.btnCalcArea.TabIndex = 51;
            this.btnCalcArea.TextAlign = System.Drawing.ContentAlignment.TopRight;
            this.btnCalcArea.UseVisualStyleBackColor = true;
            this.btnCalcArea.Click += new System.EventHandler(this.btnCalcArea_Click);
            // 
            // txtKf
            // 
            this.txtKf.Location = new System.Drawing.Point(333, 40);
            this.txtKf.Name = "txtKf";
            this.txtKf.Size = new System.Drawing.Size(65, 20);
            this.txtKf.TabIndex = 14;
            // 
            // lblKf
            // 
            this.lblKf.AutoSize = true;
            this.lblKf.Location = new System.Drawing.Point(189, 43);
            this.lblKf.Name = "lblKf";
            this.lblKf.Size = new System.Drawing.Size(105, 13);
            this.lblKf.TabIndex = 13;
            this.lblKf.Text = "Odtokový koeficient:";
            // 
            // txtPlocha
            // 
            this.txtPlocha.Location = new System.Drawing.Point(107, 40);
            this.txtPlocha.Name = "txtPlocha";
            this.txtPlocha.Size = new System.Drawing.Size(65, 20);
            this.txtPlocha.TabIndex = 12;
            // 
            // lblPlocha
            // 
            this.lblPlocha.AutoSize = true;
            this.lblPlocha.Location = new System.Drawing.Point(6, 43);
            this.lblPlocha.Name = "lblPlocha";
            this.lblPlocha.Size = new System.Drawing.Size(64, 13);
            this.lblPlocha.TabIndex = 11;
            this.lblPlocha.Text = "Plocha [ha]:";
            // 
            // cbSubType
            // 
            this.cbSubType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbSubType.FormattingEnabled = true;
            this.cbSubType.Location = new System.Drawing.Point(107, 13);
            this.cbSubType.Name = "cbSubType";
            this.cbSubType.Size = new System.Drawing.Size(291, 21);
            this.cbSubType.TabIndex = 5;
            this.cbSubType.SelectedIndexChanged += new System.EventHandler(this.cbSubType_SelectedIndexChanged);
            // 
            // lblSubType
            // 
            this.lblSubType.AutoSize = true;
            this.lblSubType.Location = new System.Drawing.Point(6, 16);
            this.lblSubType.Name = "lblSubType";
            this.lblSubType.Size = new System.Drawing.Size(70, 13);
            this.lblSubType.TabIndex = 4;
            this.lblSubType.Text = "Typ povrchu:";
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
            this.DataGrid.Size = new System.Drawing.Size(419, 139);
            this.DataGrid.TabIndex = 19;
            this.DataGrid.CellMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.DataGrid_CellMouseClick);
            this.DataGrid.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.DataGrid_DataError);
            this.DataGrid.KeyUp += new System.Windows.Forms.KeyEventHandler(this.DataGrid_KeyUp);
            // 
            // gbCtch2
            // 
            this.gbCtch2.Controls.Add(this.txtSlope);
            this.gbCtch2.Controls.Add(this.lblSlope);
            this.gbCtch2.Controls.Add(this.txtLength);
            this.gbCtch2.Controls.Add(this.txtToc);
            this.gbCtch2.Controls.Add(this.lblToc);
            this.gbCtch2.Controls.Add(this.lblLength);
            this.gbCtch2.Location = new System.Drawing.Point(6, 130);
            this.gbCtch2.Name = "gbCtch2";
            this.gbCtch2.Size = new System.Drawing.Size(406, 69);
            this.gbCtch2.TabIndex = 60;
            this.gbCtch2.TabStop = false;
            // 
            // txtToc
            // 
            this.txtToc.Location = new System.Drawing.Point(333, 13);
            this.txtToc.Name = "txtToc";
            this.txtToc.Size = new System.Drawing.Size(65, 20);
            this.txtToc.TabIndex = 12;
            // 
            // lblToc
            // 
            this.lblToc.AutoSize = true;
            this.lblToc.Location = new System.Drawing.Point(189, 16);
            this.lblToc.Name = "lblToc";
            this.lblToc.Size = new System.Drawing.Size(124, 13);
            this.lblToc.TabIndex = 11;
            this.lblToc.Text = "Doba koncentrace [min]:";
            // 
            // lblLength
            // 
            this.lblLength.AutoSize = true;
            this.lblLength.Location = new System.Drawing.Point(6, 16);
            this.lblLength.Name = "lblLength";
            this.lblLength.Size = new System.Drawing.Size(55, 13);
            this.lblLength.TabIndex = 4;
            this.lblLength.Text = "Délka [m]:";
            // 
            // txtSlope
            // 
            this.txtSlope.Location = new System.Drawing.Point(107, 39);
            this.txtSlope.Name = "txtSlope";
            this.txtSlope.Size = new System.Drawing.Size(65, 20);
            this.txtSlope.TabIndex = 17;
            // 
            // lblSlope
            // 
            this.lblSlope.AutoSize = true;
            this.lblSlope.Location = new System.Drawing.Point(6, 42);
            this.lblSlope.Name = "lblSlope";
            this.lblSlope.Size = new System.Drawing.Size(57, 13);
            this.lblSlope.TabIndex = 16;
            this.lblSlope.Text = "Sklon [‰]:";
            // 
            // txtLength
            // 
            this.txtLength.Location = new System.Drawing.Point(107, 13);
            this.txtLength.Name = "txtLength";
            this.txtLength.Size = new System.Drawing.Size(65, 20);
            this.txtLength.TabIndex = 15;
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(282, 6);
            // 
            // toolLengthSlope
            // 
            this.toolLengthSlope.Name = "toolLengthSlope";
            this.toolLengthSlope.Size = new System.Drawing.Size(285, 22);
            this.toolLengthSlope.Text = "Přepočítat délku a sklon vybraných";
            this.toolLengthSlope.Click += new System.EventHandler(this.toolLengthSlope_Click);
            // 
            // toolToc
            // 
            this.toolToc.Name = "toolToc";
            this.toolToc.Size = new System.Drawing.Size(285, 22);
            this.toolToc.Text = "Přepočítat dobu koncentrace vybraných";
            this.toolToc.Click += new System.EventHandler(this.toolToc_Click);
            // 
            // unEdObvebexCatchment
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(439, 540);
            this.Controls.Add(this.SplitContainer1);
            this.Controls.Add(this.ToolStrip1);
            this.Controls.Add(this.TableLayoutPanel1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "unEdObvebexCatchment";
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Editor povodí";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.unEdObvebexCatchment_FormClosing);
            this.Load += new System.EventHandler(this.unEdObvebexCatchment_Load);
            this.Resize += new System.EventHandler(this.unEdObvebexCatchment_Resize);
            this.TableLayoutPanel1.ResumeLayout(false);
            this.ToolStrip1.ResumeLayout(false);
            this.ToolStrip1.PerformLayout();
            this.SplitContainer1.Panel1.ResumeLayout(false);
            this.SplitContainer1.Panel1.PerformLayout();
            this.SplitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.SplitContainer1)).EndInit();
            this.SplitContainer1.ResumeLayout(false);
            this.gbCtch3.ResumeLayout(false);
            this.gbCtch3.PerformLayout();
            this.gbCtch1.ResumeLayout(false);
            this.gbCtch1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DataGrid)).EndInit();
            this.gbCtch2.ResumeLayout(false);
            this.gbCtch2.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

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
        internal System.Windows.Forms.DataGridView DataGrid;
        internal System.Windows.Forms.Label lblState;
        internal System.Windows.Forms.ComboBox cbState;
        internal System.Windows.Forms.ComboBox cbSystem;
        internal System.Windows.Forms.Label lblToNode;
        internal System.Windows.Forms.Label lblSystem;
        internal System.Windows.Forms.Label lblName;
        internal System.Windows.Forms.TextBox txtNote;
        internal System.Windows.Forms.TextBox txtUnEdID;
        internal System.Windows.Forms.GroupBox gbCtch3;
        internal System.Windows.Forms.TextBox txtVyska;
        internal System.Windows.Forms.Label lblVyska;
        internal System.Windows.Forms.ComboBox cbDevelopmentType;
        internal System.Windows.Forms.Label lblDevelopmentType;
        internal System.Windows.Forms.TextBox txtPotreba;
        internal System.Windows.Forms.Label lblPotreba;
        internal System.Windows.Forms.TextBox txtObyvatel;
        internal System.Windows.Forms.Label lblObyvatel;
        internal System.Windows.Forms.TextBox txtToNode;
        internal System.Windows.Forms.Label lblNote;
        internal System.Windows.Forms.Button btnToNode;
        internal System.Windows.Forms.GroupBox gbCtch1;
        internal System.Windows.Forms.TextBox txtKf;
        internal System.Windows.Forms.Label lblKf;
        internal System.Windows.Forms.TextBox txtPlocha;
        internal System.Windows.Forms.Label lblPlocha;
        internal System.Windows.Forms.ComboBox cbSubType;
        internal System.Windows.Forms.Label lblSubType;
        private System.Windows.Forms.ToolStripMenuItem toolArea;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripMenuItem toolSelectConnectedNode;
        private System.Windows.Forms.ToolStripMenuItem toolSelectConnectedPipes;
        internal System.Windows.Forms.Button btnCalcArea;
        internal System.Windows.Forms.GroupBox gbCtch2;
        internal System.Windows.Forms.TextBox txtSlope;
        internal System.Windows.Forms.Label lblSlope;
        internal System.Windows.Forms.TextBox txtLength;
        internal System.Windows.Forms.TextBox txtToc;
        internal System.Windows.Forms.Label lblToc;
        internal System.Windows.Forms.Label lblLength;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
        private System.Windows.Forms.ToolStripMenuItem toolLengthSlope;
        private System.Windows.Forms.ToolStripMenuItem toolToc;
    }
}
