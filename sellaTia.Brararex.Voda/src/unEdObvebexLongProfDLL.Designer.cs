namespace sellaTia.Brararex.Voda
{
    public partial class unEdObvebexLongProfDLL : System.Windows.Forms.Form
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(unEdObvebexLongProfDLL));
            this.sStrip = new System.Windows.Forms.StatusStrip();
            this.status = new System.Windows.Forms.ToolStripStatusLabel();
            this.paper_position = new System.Windows.Forms.ToolStripStatusLabel();
            this.stationing = new System.Windows.Forms.ToolStripStatusLabel();
            this.elevation = new System.Windows.Forms.ToolStripStatusLabel();
            this.picPic = new System.Windows.Forms.PictureBox();
            this.tStrip = new System.Windows.Forms.ToolStrip();
            this.toolFunctions = new System.Windows.Forms.ToolStripDropDownButton();
            this.toolStationing = new System.Windows.Forms.ToolStripMenuItem();
            this.toolTerrainBreaks = new System.Windows.Forms.ToolStripMenuItem();
            this.toolSelection = new System.Windows.Forms.ToolStripButton();
            this.ToolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.toolDXF = new System.Windows.Forms.ToolStripButton();
            this.toolToTable = new System.Windows.Forms.ToolStripButton();
            this.toolToMemory = new System.Windows.Forms.ToolStripButton();
            this.ToolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.toolDataCheck = new System.Windows.Forms.ToolStripDropDownButton();
            this.toolDataCheckSettings = new System.Windows.Forms.ToolStripMenuItem();
            this.ToolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
            this.toolDataCheckRun = new System.Windows.Forms.ToolStripMenuItem();
            this.toolDataCheckClear = new System.Windows.Forms.ToolStripMenuItem();
            this.ToolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.toolTools = new System.Windows.Forms.ToolStripButton();
            this.toolSettings = new System.Windows.Forms.ToolStripButton();
            this.ToolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.toolFormat = new System.Windows.Forms.ToolStripComboBox();
            this.sStrip.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picPic)).BeginInit();
            this.tStrip.SuspendLayout();
            this.SuspendLayout();
            // 
            // sStrip
            // 
            this.sStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.status,
            this.paper_position,
            this.stationing,
            this.elevation});
            this.sStrip.Location = new System.Drawing.Point(0, 436);
            this.sStrip.Name = "sStrip";
            this.sStrip.Size = new System.Drawing.Size(699, 24);
            this.sStrip.TabIndex = 7;
            this.sStrip.Text = "StatusStrip1";
            // 
            // status
            // 
            this.status.AutoSize = false;
            this.status.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.status.Name = "status";
            this.status.Size = new System.Drawing.Size(100, 19);
            this.status.Text = "???";
            this.status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // paper_position
            // 
            this.paper_position.AutoSize = false;
            this.paper_position.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left;
            this.paper_position.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.paper_position.Name = "paper_position";
            this.paper_position.Size = new System.Drawing.Size(150, 19);
            this.paper_position.Text = "paper position: 888;999";
            this.paper_position.ToolTipText = "Paper position";
            // 
            // stationing
            // 
            this.stationing.AutoSize = false;
            this.stationing.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left;
            this.stationing.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.stationing.Name = "stationing";
            this.stationing.Size = new System.Drawing.Size(120, 19);
            this.stationing.Text = "stationing: 3886.5";
            this.stationing.ToolTipText = "Stationing";
            // 
            // elevation
            // 
            this.elevation.AutoSize = false;
            this.elevation.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left;
            this.elevation.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.elevation.Name = "elevation";
            this.elevation.Size = new System.Drawing.Size(120, 19);
            this.elevation.Text = "elevation: 388.66";
            this.elevation.ToolTipText = "Elevation";
            // 
            // picPic
            // 
            this.picPic.Location = new System.Drawing.Point(29, 51);
            this.picPic.Name = "picPic";
            this.picPic.Size = new System.Drawing.Size(543, 301);
            this.picPic.TabIndex = 8;
            this.picPic.TabStop = false;
            this.picPic.Paint += new System.Windows.Forms.PaintEventHandler(this.picPic_Paint);
            this.picPic.MouseDown += new System.Windows.Forms.MouseEventHandler(this.picPic_MouseDown);
            this.picPic.MouseHover += new System.EventHandler(this.picPic_MouseHover);
            this.picPic.MouseMove += new System.Windows.Forms.MouseEventHandler(this.picPic_MouseMove);
            this.picPic.MouseUp += new System.Windows.Forms.MouseEventHandler(this.picPic_MouseUp);
            // 
            // tStrip
            // 
            this.tStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolFunctions,
            this.toolSelection,
            this.ToolStripSeparator1,
            this.toolDXF,
            this.toolToTable,
            this.toolToMemory,
            this.ToolStripSeparator2,
            this.toolDataCheck,
            this.ToolStripSeparator3,
            this.toolTools,
            this.toolSettings,
            this.ToolStripSeparator4,
            this.toolFormat});
            this.tStrip.Location = new System.Drawing.Point(0, 0);
            this.tStrip.Name = "tStrip";
            this.tStrip.Size = new System.Drawing.Size(699, 25);
            this.tStrip.TabIndex = 6;
            this.tStrip.Text = "ToolStrip1";
            // 
            // toolFunctions
            // 
            this.toolFunctions.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.toolFunctions.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStationing,
            this.toolTerrainBreaks});
            this.toolFunctions.Image = ((System.Drawing.Image)(resources.GetObject("toolFunctions.Image")));
            this.toolFunctions.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolFunctions.Name = "toolFunctions";
            this.toolFunctions.Size = new System.Drawing.Size(58, 22);
            this.toolFunctions.Text = "Funkce";
            // 
            // toolStationing
            // 
            this.toolStationing.Name = "toolStationing";
            this.toolStationing.Size = new System.Drawing.Size(177, 22);
            this.toolStationing.Text = "Staničení";
            this.toolStationing.Click += new System.EventHandler(this.toolStationing_Click);
            // 
            // toolTerrainBreaks
            // 
            this.toolTerrainBreaks.Name = "toolTerrainBreaks";
            this.toolTerrainBreaks.Size = new System.Drawing.Size(177, 22);
            this.toolTerrainBreaks.Text = "Lomy terénu z DMT";
            this.toolTerrainBreaks.Click += new System.EventHandler(this.toolTerrainBreaks_Click);
            // 
            // toolSelection
            // 
            this.toolSelection.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolSelection.Image = ((System.Drawing.Image)(resources.GetObject("toolSelection.Image")));
            this.toolSelection.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolSelection.Name = "toolSelection";
            this.toolSelection.Size = new System.Drawing.Size(23, 22);
            this.toolSelection.ToolTipText = "Vybrat data v podélném profilu";
            this.toolSelection.Click += new System.EventHandler(this.toolSelection_Click);
            // 
            // ToolStripSeparator1
            // 
            this.ToolStripSeparator1.Name = "ToolStripSeparator1";
            this.ToolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            // 
            // toolDXF
            // 
            this.toolDXF.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolDXF.Image = ((System.Drawing.Image)(resources.GetObject("toolDXF.Image")));
            this.toolDXF.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolDXF.Name = "toolDXF";
            this.toolDXF.Size = new System.Drawing.Size(23, 22);
            this.toolDXF.Text = "DXF";
            this.toolDXF.ToolTipText = "Do DXF";
            this.toolDXF.Click += new System.EventHandler(this.toolDXF_Click);
            // 
            // toolToTable
            // 
            this.toolToTable.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolToTable.Image = ((System.Drawing.Image)(resources.GetObject("toolToTable.Image")));
            this.toolToTable.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolToTable.Name = "toolToTable";
            this.toolToTable.Size = new System.Drawing.Size(23, 22);
            this.toolToTable.Text = "Tabulka";
            this.toolToTable.ToolTipText = "Do tabulky (staničení, hladina vody)";
            this.toolToTable.Click += new System.EventHandler(this.toolToTable_Click);
            // 
            // toolToMemory
            // 
            this.toolToMemory.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolToMemory.Image = ((System.Drawing.Image)(resources.GetObject("toolToMemory.Image")));
            this.toolToMemory.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolToMemory.Name = "toolToMemory";
            this.toolToMemory.Size = new System.Drawing.Size(23, 22);
            this.toolToMemory.Text = "Schránka";
            this.toolToMemory.ToolTipText = "Do schránky";
            this.toolToMemory.Click += new System.EventHandler(this.toolToMemory_Click);
            // 
            // ToolStripSeparator2
            // 
            this.ToolStripSeparator2.Name = "ToolStripSeparator2";
            this.ToolStripSeparator2.Size = new System.Drawing.Size(6, 25);
            // 
            // toolDataCheck
            // 
            this.toolDataCheck.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.toolDataCheck.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolDataCheckSettings,
            this.ToolStripSeparator5,
            this.toolDataCheckRun,
            this.toolDataCheckClear});
            this.toolDataCheck.Image = ((System.Drawing.Image)(resources.GetObject("toolDataCheck.Image")));
            this.toolDataCheck.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolDataCheck.Name = "toolDataCheck";
            this.toolDataCheck.Size = new System.Drawing.Size(78, 22);
            this.toolDataCheck.Text = "Data check";
            // 
            // toolDataCheckSettings
            // 
            this.toolDataCheckSettings.Name = "toolDataCheckSettings";
            this.toolDataCheckSettings.Size = new System.Drawing.Size(116, 22);
            this.toolDataCheckSettings.Text = "Settings";
            this.toolDataCheckSettings.Click += new System.EventHandler(this.toolDataCheckSettings_Click);
            // 
            // ToolStripSeparator5
            // 
            this.ToolStripSeparator5.Name = "ToolStripSeparator5";
            this.ToolStripSeparator5.Size = new System.Drawing.Size(113, 6);
            // 
            // toolDataCheckRun
            // 
            this.toolDataCheckRun.Name = "toolDataCheckRun";
            this.toolDataCheckRun.Size = new System.Drawing.Size(116, 22);
            this.toolDataCheckRun.Text = "Run";
            this.toolDataCheckRun.Click += new System.EventHandler(this.toolDataCheckRun_Click);
            // 
            // toolDataCheckClear
            // 
            this.toolDataCheckClear.Name = "toolDataCheckClear";
            this.toolDataCheckClear.Size = new System.Drawing.Size(116, 22);
            this.toolDataCheckClear.Text = "Clear";
            this.toolDataCheckClear.Click += new System.EventHandler(this.toolDataCheckClear_Click);
            // 
            // ToolStripSeparator3
            // 
            this.ToolStripSeparator3.Name = "ToolStripSeparator3";
            this.ToolStripSeparator3.Size = new System.Drawing.Size(6, 25);
            // 
            // toolTools
            // 
            this.toolTools.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolTools.Image = ((System.Drawing.Image)(resources.GetObject("toolTools.Image")));
            this.toolTools.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolTools.Name = "toolTools";
            this.toolTools.Size = new System.Drawing.Size(23, 22);
            this.toolTools.Text = "Nástroje";
            this.toolTools.ToolTipText = "Dialog nástrojů";
            this.toolTools.Click += new System.EventHandler(this.toolTools_Click);
            // 
            // toolSettings
            // 
            this.toolSettings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolSettings.Image = ((System.Drawing.Image)(resources.GetObject("toolSettings.Image")));
            this.toolSettings.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolSettings.Name = "toolSettings";
            this.toolSettings.Size = new System.Drawing.Size(23, 22);
            this.toolSettings.Text = "Nastavení";
            this.toolSettings.ToolTipText = "Dialog nastavení";
            this.toolSettings.Click += new System.EventHandler(this.toolSettings_Click);
            // 
            // ToolStripSeparator4
            // 
            this.ToolStripSeparator4.Name = "ToolStripSeparator4";
            this.ToolStripSeparator4.Size = new System.Drawing.Size(6, 25);
            // 
            // toolFormat
            // 
            this.toolFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.toolFormat.Name = "toolFormat";
            this.toolFormat.Size = new System.Drawing.Size(300, 25);
            this.toolFormat.SelectedIndexChanged += new System.EventHandler(this.toolFormat_SelectedIndexChanged);
            // 
            // unEdObvebexLongProfDLL
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(699, 460);
            this.Controls.Add(this.sStrip);
            this.Controls.Add(this.picPic);
            this.Controls.Add(this.tStrip);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "unEdObvebexLongProfDLL";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.Text = "Podélný profil";
            this.Load += new System.EventHandler(this.unEdObvebexLongProfDLL_Load);
            this.Shown += new System.EventHandler(this.unEdObvebexLongProfDLL_Shown);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.unEdObvebexLongProfDLL_KeyDown);
            this.Resize += new System.EventHandler(this.unEdObvebexLongProfDLL_Resize);
            this.sStrip.ResumeLayout(false);
            this.sStrip.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picPic)).EndInit();
            this.tStrip.ResumeLayout(false);
            this.tStrip.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        internal System.Windows.Forms.StatusStrip sStrip;
        internal System.Windows.Forms.ToolStripStatusLabel status;
        internal System.Windows.Forms.ToolStripStatusLabel paper_position;
        internal System.Windows.Forms.ToolStripStatusLabel stationing;
        internal System.Windows.Forms.PictureBox picPic;
        internal System.Windows.Forms.ToolStrip tStrip;
        internal System.Windows.Forms.ToolStripButton toolSelection;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator1;
        internal System.Windows.Forms.ToolStripButton toolDXF;
        internal System.Windows.Forms.ToolStripButton toolToTable;
        internal System.Windows.Forms.ToolStripButton toolToMemory;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator2;
        internal System.Windows.Forms.ToolStripDropDownButton toolDataCheck;
        internal System.Windows.Forms.ToolStripMenuItem toolDataCheckSettings;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator5;
        internal System.Windows.Forms.ToolStripMenuItem toolDataCheckRun;
        internal System.Windows.Forms.ToolStripMenuItem toolDataCheckClear;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator3;
        internal System.Windows.Forms.ToolStripButton toolTools;
        internal System.Windows.Forms.ToolStripButton toolSettings;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator4;
        internal System.Windows.Forms.ToolStripComboBox toolFormat;
        internal System.Windows.Forms.ToolStripStatusLabel elevation;
        private System.Windows.Forms.ToolStripDropDownButton toolFunctions;
        private System.Windows.Forms.ToolStripMenuItem toolTerrainBreaks;
        private System.Windows.Forms.ToolStripMenuItem toolStationing;
    }
}
