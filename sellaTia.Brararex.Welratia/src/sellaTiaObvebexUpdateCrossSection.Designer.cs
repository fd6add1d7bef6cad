namespace sellaTia.Brararex.Welratia {
    partial class sellaTiaObvebexUpdateCrossSection {
        /// <summary>
        /// Vyžaduje se proměnná návrháře.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Uvolněte všechny používané prostředky.
        /// </summary>
        /// <param name="disposing">hodnota true, když by se měl spravovaný prostředek odstranit; jinak false.</param>
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Kód generovaný pomocí Návrháře Windows Form

        /// <summary>
        /// Metoda vyžadovaná pro podporu Návrháře - neupravovat
        /// obsah této metody v editoru kódu.
        /// </summary>
        private void InitializeComponent() {
            components = new System.ComponentModel.Container();
            SplitContainer2 = new System.Windows.Forms.SplitContainer();
            this.cbEndJunction = new System.Windows.Forms.CheckBox();
            this.cbReachJunction = new System.Windows.Forms.CheckBox();
            this.cbStartJunction = new System.Windows.Forms.CheckBox();
            this.XZGrid = new System.Windows.Forms.DataGridView();
            this.X = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.z = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.XZGraph = new ZedGraph.ZedGraphControl();
            this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.bApply = new System.Windows.Forms.Button();
            this.bCancel = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.SplitContainer2)).BeginInit();
            this.SplitContainer2.Panel1.SuspendLayout();
            this.SplitContainer2.Panel2.SuspendLayout();
            this.SplitContainer2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.XZGrid)).BeginInit();
            this.TableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // SplitContainer2
            // 
            this.SplitContainer2.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
            this.SplitContainer2.Location = new System.Drawing.Point(12, 12);
            this.SplitContainer2.Name = "SplitContainer2";
            // 
            // SplitContainer2.Panel1
            // 
            this.SplitContainer2.Panel1.Controls.Add(this.cbEndJunction);
            this.SplitContainer2.Panel1.Controls.Add(this.cbReachJunction);
            this.SplitContainer2.Panel1.Controls.Add(this.cbStartJunction);
            this.SplitContainer2.Panel1.Controls.Add(this.XZGrid);
            // 
            // SplitContainer2.Panel2
            // 
            this.SplitContainer2.Panel2.Controls.Add(this.XZGraph);
            this.SplitContainer2.Size = new System.Drawing.Size(600, 338);
            this.SplitContainer2.SplitterDistance = 230;
            this.SplitContainer2.TabIndex = 9;
            // 
            // cbEndJunction
            // 
            this.cbEndJunction.AutoSize = true;
            this.cbEndJunction.Location = new System.Drawing.Point(3, 50);
            this.cbEndJunction.Name = "cbEndJunction";
            this.cbEndJunction.Size = new System.Drawing.Size(174, 17);
            this.cbEndJunction.TabIndex = 41;
            this.cbEndJunction.Text = "Styčník konce příčného profilu";
            this.cbEndJunction.UseVisualStyleBackColor = true;
            // 
            // cbReachJunction
            // 
            this.cbReachJunction.AutoSize = true;
            this.cbReachJunction.Location = new System.Drawing.Point(4, 27);
            this.cbReachJunction.Name = "cbReachJunction";
            this.cbReachJunction.Size = new System.Drawing.Size(174, 17);
            this.cbReachJunction.TabIndex = 40;
            this.cbReachJunction.Text = "Styčník bodu úseku toku (X=0)";
            this.cbReachJunction.UseVisualStyleBackColor = true;
            // 
            // cbStartJunction
            // 
            this.cbStartJunction.AutoSize = true;
            this.cbStartJunction.Location = new System.Drawing.Point(4, 4);
            this.cbStartJunction.Name = "cbStartJunction";
            this.cbStartJunction.Size = new System.Drawing.Size(182, 17);
            this.cbStartJunction.TabIndex = 39;
            this.cbStartJunction.Text = "Styčník začátku příčného profilu";
            this.cbStartJunction.UseVisualStyleBackColor = true;
            // 
            // XZGrid
            // 
            this.XZGrid.AllowUserToAddRows = false;
            this.XZGrid.AllowUserToDeleteRows = false;
            this.XZGrid.AllowUserToResizeRows = false;
            this.XZGrid.BackgroundColor = System.Drawing.SystemColors.ButtonFace;
            this.XZGrid.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
            this.XZGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single;
            this.XZGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.XZGrid.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.X,
            this.z});
            this.XZGrid.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.XZGrid.Location = new System.Drawing.Point(0, 73);
            this.XZGrid.Name = "XZGrid";
            this.XZGrid.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single;
            this.XZGrid.RowHeadersWidth = 15;
            this.XZGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            this.XZGrid.RowTemplate.Height = 18;
            this.XZGrid.Size = new System.Drawing.Size(230, 265);
            this.XZGrid.TabIndex = 1;
            this.XZGrid.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.XZGrid_CellValueChanged);
            this.XZGrid.KeyUp += new System.Windows.Forms.KeyEventHandler(this.XZGrid_KeyUp);
            // 
            // X
            // 
            this.X.HeaderText = "X";
            this.X.MinimumWidth = 80;
            this.X.Name = "X";
            this.X.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.X.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            this.X.Width = 80;
            // 
            // z
            // 
            this.z.HeaderText = "Z";
            this.z.MinimumWidth = 80;
            this.z.Name = "z";
            this.z.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.z.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            this.z.Width = 80;
            // 
            // XZGraph
            // 
            this.XZGraph.Dock = System.Windows.Forms.DockStyle.Fill;
            this.XZGraph.EditModifierKeys = System.Windows.Forms.Keys.None;
            this.XZGraph.LinkModifierKeys = System.Windows.Forms.Keys.None;
            this.XZGraph.Location = new System.Drawing.Point(0, 0);
            this.XZGraph.Name = "XZGraph";
            this.XZGraph.ScrollGrace = 0D;
            this.XZGraph.ScrollMaxX = 0D;
            this.XZGraph.ScrollMaxY = 0D;
            this.XZGraph.ScrollMaxY2 = 0D;
            this.XZGraph.ScrollMinX = 0D;
            this.XZGraph.ScrollMinY = 0D;
            this.XZGraph.ScrollMinY2 = 0D;
            this.XZGraph.Size = new System.Drawing.Size(366, 338);
            this.XZGraph.TabIndex = 0;
            this.XZGraph.UseExtendedPrintDialog = true;
            // 
            // TableLayoutPanel1
            // 
            this.TableLayoutPanel1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.TableLayoutPanel1.ColumnCount = 2;
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.Controls.Add(this.bApply, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.bCancel, 1, 0);
            this.TableLayoutPanel1.Location = new System.Drawing.Point(467, 364);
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
            // sellaTiaObvebexUpdateCrossSection
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(621, 405);
            this.Controls.Add(this.TableLayoutPanel1);
            this.Controls.Add(this.SplitContainer2);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "sellaTiaObvebexUpdateCrossSection";
            this.ShowIcon = false;
            this.Text = "sellaTiaObvebexUpdateCrossSection";
            this.Load += new System.EventHandler(this.sellaTiaObvebexUpdateCrossSection_Load);
            this.SplitContainer2.Panel1.ResumeLayout(false);
            this.SplitContainer2.Panel1.PerformLayout();
            this.SplitContainer2.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.SplitContainer2)).EndInit();
            this.SplitContainer2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.XZGrid)).EndInit();
            this.TableLayoutPanel1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        internal System.Windows.Forms.SplitContainer SplitContainer2;
        internal System.Windows.Forms.DataGridView XZGrid;
        internal ZedGraph.ZedGraphControl XZGraph;
        internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;
        internal System.Windows.Forms.Button bApply;
        internal System.Windows.Forms.Button bCancel;
        private System.Windows.Forms.CheckBox cbStartJunction;
        private System.Windows.Forms.CheckBox cbEndJunction;
        private System.Windows.Forms.CheckBox cbReachJunction;
        private System.Windows.Forms.DataGridViewTextBoxColumn X;
        private System.Windows.Forms.DataGridViewTextBoxColumn z;
    }
}
