namespace sellaTia.LongProfile
{
    partial class sellaTiaLPTools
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

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(sellaTiaLPTools));
            this.btnLineUp = new System.Windows.Forms.Button();
            this.btnUniformSlope = new System.Windows.Forms.Button();
            this.btnAlignUp = new System.Windows.Forms.Button();
            this.btnAlignDown = new System.Windows.Forms.Button();
            this.btnMoveUp = new System.Windows.Forms.Button();
            this.panCon = new System.Windows.Forms.Panel();
            this.chbTerrain = new System.Windows.Forms.CheckBox();
            this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.btnApply = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.lblSlope = new System.Windows.Forms.Label();
            this.txtSlope = new System.Windows.Forms.TextBox();
            this.lblFunction = new System.Windows.Forms.Label();
            this.lblEnd = new System.Windows.Forms.Label();
            this.cbEnd = new System.Windows.Forms.ComboBox();
            this.lblStart = new System.Windows.Forms.Label();
            this.cbStart = new System.Windows.Forms.ComboBox();
            this.btnRiverShiftElevationToMin = new System.Windows.Forms.Button();
            this.btnRiverAlignUp = new System.Windows.Forms.Button();
            this.lblCover = new System.Windows.Forms.Label();
            this.txtCover = new System.Windows.Forms.TextBox();
            this.panCon.SuspendLayout();
            this.TableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnLineUp
            // 
            this.btnLineUp.FlatAppearance.BorderColor = System.Drawing.Color.Silver;
            this.btnLineUp.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.btnLineUp.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver;
            this.btnLineUp.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnLineUp.Image = ((System.Drawing.Image)(resources.GetObject("btnLineUp.Image")));
            this.btnLineUp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnLineUp.Location = new System.Drawing.Point(12, 12);
            this.btnLineUp.Name = "btnLineUp";
            this.btnLineUp.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.btnLineUp.Size = new System.Drawing.Size(200, 27);
            this.btnLineUp.TabIndex = 0;
            this.btnLineUp.Text = "   Vyrovnání";
            this.btnLineUp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.btnLineUp.UseVisualStyleBackColor = true;
            this.btnLineUp.Click += new System.EventHandler(this.btnLineUp_Click);
            // 
            // btnUniformSlope
            // 
            this.btnUniformSlope.FlatAppearance.BorderColor = System.Drawing.Color.Silver;
            this.btnUniformSlope.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.btnUniformSlope.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver;
            this.btnUniformSlope.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnUniformSlope.Image = ((System.Drawing.Image)(resources.GetObject("btnUniformSlope.Image")));
            this.btnUniformSlope.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnUniformSlope.Location = new System.Drawing.Point(12, 45);
            this.btnUniformSlope.Name = "btnUniformSlope";
            this.btnUniformSlope.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.btnUniformSlope.Size = new System.Drawing.Size(200, 27);
            this.btnUniformSlope.TabIndex = 1;
            this.btnUniformSlope.Text = "   Jednotný sklon";
            this.btnUniformSlope.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.btnUniformSlope.UseVisualStyleBackColor = true;
            this.btnUniformSlope.Click += new System.EventHandler(this.btnUniformSlope_Click);
            // 
            // btnAlignUp
            // 
            this.btnAlignUp.FlatAppearance.BorderColor = System.Drawing.Color.Silver;
            this.btnAlignUp.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.btnAlignUp.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver;
            this.btnAlignUp.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnAlignUp.Image = ((System.Drawing.Image)(resources.GetObject("btnAlignUp.Image")));
            this.btnAlignUp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnAlignUp.Location = new System.Drawing.Point(12, 78);
            this.btnAlignUp.Name = "btnAlignUp";
            this.btnAlignUp.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.btnAlignUp.Size = new System.Drawing.Size(200, 27);
            this.btnAlignUp.TabIndex = 2;
            this.btnAlignUp.Text = "   Vyrovnat sklon vzhůru";
            this.btnAlignUp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.btnAlignUp.UseVisualStyleBackColor = true;
            this.btnAlignUp.Click += new System.EventHandler(this.btnAlignUp_Click);
            // 
            // btnAlignDown
            // 
            this.btnAlignDown.FlatAppearance.BorderColor = System.Drawing.Color.Silver;
            this.btnAlignDown.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.btnAlignDown.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver;
            this.btnAlignDown.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnAlignDown.Image = ((System.Drawing.Image)(resources.GetObject("btnAlignDown.Image")));
            this.btnAlignDown.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnAlignDown.Location = new System.Drawing.Point(12, 111);
            this.btnAlignDown.Name = "btnAlignDown";
            this.btnAlignDown.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.btnAlignDown.Size = new System.Drawing.Size(200, 27);
            this.btnAlignDown.TabIndex = 3;
            this.btnAlignDown.Text = "   Vyrovnat sklon dolů";
            this.btnAlignDown.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.btnAlignDown.UseVisualStyleBackColor = true;
            this.btnAlignDown.Click += new System.EventHandler(this.btnAlignDown_Click);
            // 
            // btnMoveUp
            // 
            this.btnMoveUp.FlatAppearance.BorderColor = System.Drawing.Color.Silver;
            this.btnMoveUp.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.btnMoveUp.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver;
            this.btnMoveUp.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnMoveUp.Image = ((System.Drawing.Image)(resources.GetObject("btnMoveUp.Image")));
            this.btnMoveUp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnMoveUp.Location = new System.Drawing.Point(12, 144);
            this.btnMoveUp.Name = "btnMoveUp";
            this.btnMoveUp.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.btnMoveUp.Size = new System.Drawing.Size(200, 27);
            this.btnMoveUp.TabIndex = 4;
            this.btnMoveUp.Text = "   Vertikální posun";
            this.btnMoveUp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.btnMoveUp.UseVisualStyleBackColor = true;
            this.btnMoveUp.Click += new System.EventHandler(this.btnMoveUp_Click);
            // 
            // panCon
            // 
            this.panCon.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panCon.Controls.Add(this.lblCover);
            this.panCon.Controls.Add(this.txtCover);
            this.panCon.Controls.Add(this.chbTerrain);
            this.panCon.Controls.Add(this.TableLayoutPanel1);
            this.panCon.Controls.Add(this.lblSlope);
            this.panCon.Controls.Add(this.txtSlope);
            this.panCon.Controls.Add(this.lblFunction);
            this.panCon.Controls.Add(this.lblEnd);
            this.panCon.Controls.Add(this.cbEnd);
            this.panCon.Controls.Add(this.lblStart);
            this.panCon.Controls.Add(this.cbStart);
            this.panCon.Location = new System.Drawing.Point(12, 177);
            this.panCon.Name = "panCon";
            this.panCon.Size = new System.Drawing.Size(200, 217);
            this.panCon.TabIndex = 5;
            // 
            // chbTerrain
            // 
            this.chbTerrain.AutoSize = true;
            this.chbTerrain.Location = new System.Drawing.Point(7, 160);
            this.chbTerrain.Name = "chbTerrain";
            this.chbTerrain.Size = new System.Drawing.Size(96, 17);
            this.chbTerrain.TabIndex = 8;
            this.chbTerrain.Text = "Zahrnout terén";
            this.chbTerrain.UseVisualStyleBackColor = true;
            // 
            // TableLayoutPanel1
            // 
            this.TableLayoutPanel1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.TableLayoutPanel1.ColumnCount = 2;
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.Controls.Add(this.btnApply, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.btnCancel, 1, 0);
            this.TableLayoutPanel1.Location = new System.Drawing.Point(49, 183);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 1;
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.Size = new System.Drawing.Size(146, 29);
            this.TableLayoutPanel1.TabIndex = 7;
            // 
            // btnApply
            // 
            this.btnApply.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.btnApply.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnApply.Location = new System.Drawing.Point(3, 3);
            this.btnApply.Name = "btnApply";
            this.btnApply.Size = new System.Drawing.Size(67, 23);
            this.btnApply.TabIndex = 0;
            this.btnApply.Text = "Použít";
            this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnCancel.Location = new System.Drawing.Point(76, 3);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(67, 23);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "Zavřít";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // lblSlope
            // 
            this.lblSlope.AutoSize = true;
            this.lblSlope.Location = new System.Drawing.Point(4, 112);
            this.lblSlope.Name = "lblSlope";
            this.lblSlope.Size = new System.Drawing.Size(105, 13);
            this.lblSlope.TabIndex = 5;
            this.lblSlope.Text = "Hodnota sklonu [‰]:";
            // 
            // txtSlope
            // 
            this.txtSlope.Location = new System.Drawing.Point(142, 109);
            this.txtSlope.Name = "txtSlope";
            this.txtSlope.Size = new System.Drawing.Size(53, 20);
            this.txtSlope.TabIndex = 6;
            this.txtSlope.Text = "5";
            this.txtSlope.TextChanged += new System.EventHandler(this.txtSlope_TextChanged);
            // 
            // lblFunction
            // 
            this.lblFunction.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblFunction.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.lblFunction.Location = new System.Drawing.Point(0, 0);
            this.lblFunction.Name = "lblFunction";
            this.lblFunction.Size = new System.Drawing.Size(198, 20);
            this.lblFunction.TabIndex = 0;
            this.lblFunction.Text = "Vyrovnání";
            this.lblFunction.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lblEnd
            // 
            this.lblEnd.AutoSize = true;
            this.lblEnd.Location = new System.Drawing.Point(4, 66);
            this.lblEnd.Name = "lblEnd";
            this.lblEnd.Size = new System.Drawing.Size(71, 13);
            this.lblEnd.TabIndex = 3;
            this.lblEnd.Text = "Do staničení:";
            // 
            // cbEnd
            // 
            this.cbEnd.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbEnd.FormattingEnabled = true;
            this.cbEnd.Location = new System.Drawing.Point(7, 82);
            this.cbEnd.Name = "cbEnd";
            this.cbEnd.Size = new System.Drawing.Size(188, 21);
            this.cbEnd.TabIndex = 4;
            this.cbEnd.SelectedIndexChanged += new System.EventHandler(this.cbEnd_SelectedIndexChanged);
            // 
            // lblStart
            // 
            this.lblStart.AutoSize = true;
            this.lblStart.Location = new System.Drawing.Point(3, 26);
            this.lblStart.Name = "lblStart";
            this.lblStart.Size = new System.Drawing.Size(70, 13);
            this.lblStart.TabIndex = 1;
            this.lblStart.Text = "Ze staničení:";
            // 
            // cbStart
            // 
            this.cbStart.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbStart.FormattingEnabled = true;
            this.cbStart.Location = new System.Drawing.Point(7, 42);
            this.cbStart.Name = "cbStart";
            this.cbStart.Size = new System.Drawing.Size(188, 21);
            this.cbStart.TabIndex = 2;
            this.cbStart.SelectedIndexChanged += new System.EventHandler(this.cbStart_SelectedIndexChanged);
            // 
            // btnRiverShiftElevationToMin
            // 
            this.btnRiverShiftElevationToMin.FlatAppearance.BorderColor = System.Drawing.Color.Silver;
            this.btnRiverShiftElevationToMin.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.btnRiverShiftElevationToMin.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver;
            this.btnRiverShiftElevationToMin.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnRiverShiftElevationToMin.Image = ((System.Drawing.Image)(resources.GetObject("btnRiverShiftElevationToMin.Image")));
            this.btnRiverShiftElevationToMin.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnRiverShiftElevationToMin.Location = new System.Drawing.Point(218, 12);
            this.btnRiverShiftElevationToMin.Name = "btnRiverShiftElevationToMin";
            this.btnRiverShiftElevationToMin.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.btnRiverShiftElevationToMin.Size = new System.Drawing.Size(200, 27);
            this.btnRiverShiftElevationToMin.TabIndex = 6;
            this.btnRiverShiftElevationToMin.Text = "   Zarovnání na minimální dno";
            this.btnRiverShiftElevationToMin.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.btnRiverShiftElevationToMin.UseVisualStyleBackColor = true;
            this.btnRiverShiftElevationToMin.Click += new System.EventHandler(this.btnRiverShiftElevationToMin_Click);
            // 
            // btnRiverAlignUp
            // 
            this.btnRiverAlignUp.FlatAppearance.BorderColor = System.Drawing.Color.Silver;
            this.btnRiverAlignUp.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.btnRiverAlignUp.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver;
            this.btnRiverAlignUp.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnRiverAlignUp.Image = ((System.Drawing.Image)(resources.GetObject("btnRiverAlignUp.Image")));
            this.btnRiverAlignUp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnRiverAlignUp.Location = new System.Drawing.Point(218, 45);
            this.btnRiverAlignUp.Name = "btnRiverAlignUp";
            this.btnRiverAlignUp.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.btnRiverAlignUp.Size = new System.Drawing.Size(200, 27);
            this.btnRiverAlignUp.TabIndex = 7;
            this.btnRiverAlignUp.Text = "   Vyrovnat sklon vzhůru";
            this.btnRiverAlignUp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.btnRiverAlignUp.UseVisualStyleBackColor = true;
            this.btnRiverAlignUp.Click += new System.EventHandler(this.btnRiverAlignUp_Click);
            // 
            // lblCover
            // 
            this.lblCover.AutoSize = true;
            this.lblCover.Location = new System.Drawing.Point(4, 138);
            this.lblCover.Name = "lblCover";
            this.lblCover.Size = new System.Drawing.Size(71, 13);
            this.lblCover.TabIndex = 9;
            this.lblCover.Text = "Min. krytí [m]:";
            // 
            // txtCover
            // 
            this.txtCover.Location = new System.Drawing.Point(142, 135);
            this.txtCover.Name = "txtCover";
            this.txtCover.Size = new System.Drawing.Size(53, 20);
            this.txtCover.TabIndex = 10;
            this.txtCover.Text = "5";
            // 
            // sellaTiaLPTools
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(431, 406);
            this.Controls.Add(this.btnRiverAlignUp);
            this.Controls.Add(this.btnRiverShiftElevationToMin);
            this.Controls.Add(this.panCon);
            this.Controls.Add(this.btnMoveUp);
            this.Controls.Add(this.btnAlignDown);
            this.Controls.Add(this.btnAlignUp);
            this.Controls.Add(this.btnUniformSlope);
            this.Controls.Add(this.btnLineUp);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "sellaTiaLPTools";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "TOOLS";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.sellaTiaLPTools_FormClosing);
            this.Shown += new System.EventHandler(this.sellaTiaLPTools_Shown);
            this.Resize += new System.EventHandler(this.sellaTiaLPTools_Resize);
            this.panCon.ResumeLayout(false);
            this.panCon.PerformLayout();
            this.TableLayoutPanel1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Button btnLineUp;
        private System.Windows.Forms.Button btnUniformSlope;
        private System.Windows.Forms.Button btnAlignUp;
        private System.Windows.Forms.Button btnAlignDown;
        private System.Windows.Forms.Button btnMoveUp;
        internal System.Windows.Forms.Panel panCon;
        internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;
        internal System.Windows.Forms.Button btnApply;
        internal System.Windows.Forms.Button btnCancel;
        internal System.Windows.Forms.Label lblSlope;
        internal System.Windows.Forms.TextBox txtSlope;
        internal System.Windows.Forms.Label lblFunction;
        internal System.Windows.Forms.Label lblEnd;
        internal System.Windows.Forms.ComboBox cbEnd;
        internal System.Windows.Forms.Label lblStart;
        internal System.Windows.Forms.ComboBox cbStart;
        private System.Windows.Forms.CheckBox chbTerrain;
        private System.Windows.Forms.Button btnRiverShiftElevationToMin;
        private System.Windows.Forms.Button btnRiverAlignUp;
        internal System.Windows.Forms.Label lblCover;
        internal System.Windows.Forms.TextBox txtCover;
    }
}
