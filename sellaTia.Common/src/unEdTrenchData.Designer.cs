namespace sellaTia.Common
{
	public partial class unEdTrenchData : System.Windows.Forms.Form
	{

		//Form overrides dispose to clean up the component list.
		[System.Diagnostics.DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		//Required by the Windows Form Designer
		private System.ComponentModel.IContainer components;

		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
			this.cmdApply = new System.Windows.Forms.Button();
			this.cmdCancel = new System.Windows.Forms.Button();
			this.lstList = new System.Windows.Forms.ListBox();
			this.DataGrid = new System.Windows.Forms.DataGridView();
			this.ContextMenuStrip1 = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.ctxNew = new System.Windows.Forms.ToolStripMenuItem();
			this.ctxDelete = new System.Windows.Forms.ToolStripMenuItem();
			this.sqn = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.dn_min = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.dn_max = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.width_add = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.bedding_depth = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.TableLayoutPanel1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)this.DataGrid).BeginInit();
			this.ContextMenuStrip1.SuspendLayout();
			this.SuspendLayout();
			//
			//TableLayoutPanel1
			//
			this.TableLayoutPanel1.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.TableLayoutPanel1.ColumnCount = 2;
			this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50f));
			this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50f));
			this.TableLayoutPanel1.Controls.Add(this.cmdApply, 0, 0);
			this.TableLayoutPanel1.Controls.Add(this.cmdCancel, 1, 0);
			this.TableLayoutPanel1.Location = new System.Drawing.Point(323, 283);
			this.TableLayoutPanel1.Name = "TableLayoutPanel1";
			this.TableLayoutPanel1.RowCount = 1;
			this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50f));
			this.TableLayoutPanel1.Size = new System.Drawing.Size(146, 29);
			this.TableLayoutPanel1.TabIndex = 10;
			//
			//cmdApply
			//
			this.cmdApply.Anchor = System.Windows.Forms.AnchorStyles.None;
			this.cmdApply.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.cmdApply.Location = new System.Drawing.Point(3, 3);
			this.cmdApply.Name = "cmdApply";
			this.cmdApply.Size = new System.Drawing.Size(67, 23);
			this.cmdApply.TabIndex = 0;
			this.cmdApply.Text = "Použít";
			this.cmdApply.Click += new System.EventHandler(this.cmdApply_Click);
			//
			//cmdCancel
			//
			this.cmdCancel.Anchor = System.Windows.Forms.AnchorStyles.None;
			this.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.cmdCancel.Location = new System.Drawing.Point(76, 3);
			this.cmdCancel.Name = "cmdCancel";
			this.cmdCancel.Size = new System.Drawing.Size(67, 23);
			this.cmdCancel.TabIndex = 1;
			this.cmdCancel.Text = "Zavřít";
			this.cmdCancel.Click += new System.EventHandler(this.cmdCancel_Click);
			//
			//lstList
			//
			this.lstList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lstList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.lstList.FormattingEnabled = true;
			this.lstList.ItemHeight = 20;
			this.lstList.Location = new System.Drawing.Point(12, 12);
			this.lstList.Name = "lstList";
			this.lstList.Size = new System.Drawing.Size(207, 262);
			this.lstList.TabIndex = 9;
			this.lstList.DrawItem += new System.Windows.Forms.DrawItemEventHandler(this.lstList_DrawItem);
			this.lstList.SelectedIndexChanged += new System.EventHandler(this.lstList_SelectedIndexChanged);
			this.lstList.MouseUp += new System.Windows.Forms.MouseEventHandler(this.lstList_MouseUp);
			//
			//DataGrid
			//
			this.DataGrid.AllowUserToAddRows = false;
			this.DataGrid.AllowUserToDeleteRows = false;
			this.DataGrid.AllowUserToResizeColumns = false;
			this.DataGrid.AllowUserToResizeRows = false;
			this.DataGrid.BackgroundColor = System.Drawing.SystemColors.ButtonFace;
			this.DataGrid.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
			this.DataGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single;
			this.DataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.DataGrid.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
				this.sqn,
				this.dn_min,
				this.dn_max,
				this.width_add,
				this.bedding_depth
			});
			this.DataGrid.Location = new System.Drawing.Point(225, 12);
			this.DataGrid.Name = "DataGrid";
			this.DataGrid.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single;
			this.DataGrid.RowHeadersWidth = 15;
			this.DataGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing;
			this.DataGrid.RowTemplate.Height = 18;
			this.DataGrid.Size = new System.Drawing.Size(243, 262);
			this.DataGrid.TabIndex = 11;
			this.DataGrid.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.DataGrid_CellValueChanged);
			this.DataGrid.MouseClick += new System.Windows.Forms.MouseEventHandler(this.DataGrid_MouseClick);
			this.DataGrid.KeyUp += new System.Windows.Forms.KeyEventHandler(this.DataGrid_KeyUp);
			//
			//ContextMenuStrip1
			//
			this.ContextMenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
				this.ctxNew,
				this.ctxDelete
			});
			this.ContextMenuStrip1.Name = "ContextMenuStrip1";
			this.ContextMenuStrip1.Size = new System.Drawing.Size(158, 48);
			//
			//ctxNew
			//
			this.ctxNew.Name = "ctxNew";
			this.ctxNew.Size = new System.Drawing.Size(157, 22);
			this.ctxNew.Text = "Vytvořit nový";
			this.ctxNew.Click += new System.EventHandler(this.ctxNew_Click);
			//
			//ctxDelete
			//
			this.ctxDelete.Name = "ctxDelete";
			this.ctxDelete.Size = new System.Drawing.Size(157, 22);
			this.ctxDelete.Text = "Smazat vybraný";
			this.ctxDelete.Click += new System.EventHandler(this.ctxDelete_Click);
			//
			//sqn
			//
			this.sqn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
			this.sqn.HeaderText = "Pořadí";
			this.sqn.Name = "sqn";
			this.sqn.ReadOnly = true;
			this.sqn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
			this.sqn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
			this.sqn.Visible = false;
			this.sqn.Width = 20;
			//
			//dn_min
			//
			this.dn_min.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
			this.dn_min.HeaderText = "DN min";
			this.dn_min.Name = "dn_min";
			this.dn_min.ReadOnly = true;
			this.dn_min.Resizable = System.Windows.Forms.DataGridViewTriState.False;
			this.dn_min.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
			this.dn_min.Width = 40;
			//
			//dn_max
			//
			this.dn_max.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
			this.dn_max.HeaderText = "DN max";
			this.dn_max.Name = "dn_max";
			this.dn_max.Resizable = System.Windows.Forms.DataGridViewTriState.False;
			this.dn_max.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
			this.dn_max.Width = 40;
			//
			//width_add
			//
			this.width_add.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
			this.width_add.HeaderText = "Přidaná šířka [m]";
			this.width_add.Name = "width_add";
			this.width_add.Resizable = System.Windows.Forms.DataGridViewTriState.False;
			this.width_add.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
			this.width_add.Width = 60;
			//
			//bedding_depth
			//
			this.bedding_depth.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
			this.bedding_depth.HeaderText = "Výška podsypu [m]";
			this.bedding_depth.Name = "bedding_depth";
			this.bedding_depth.Resizable = System.Windows.Forms.DataGridViewTriState.False;
			this.bedding_depth.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
			this.bedding_depth.Width = 60;
			//
			//unEdTrenchData
			//
			this.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(481, 324);
			this.Controls.Add(this.DataGrid);
			this.Controls.Add(this.TableLayoutPanel1);
			this.Controls.Add(this.lstList);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "unEdTrenchData";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Editor dat výkopů";
			this.Load += new System.EventHandler(this.unEdTrenchData_Load);
			this.Shown += new System.EventHandler(this.unEdTrenchData_Shown);
			this.TableLayoutPanel1.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)this.DataGrid).EndInit();
			this.ContextMenuStrip1.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;
		internal System.Windows.Forms.Button cmdApply;
		internal System.Windows.Forms.Button cmdCancel;
		internal System.Windows.Forms.ListBox lstList;
		internal System.Windows.Forms.DataGridView DataGrid;
		private System.Windows.Forms.DataGridViewTextBoxColumn sqn;
		private System.Windows.Forms.DataGridViewTextBoxColumn dn_min;
		private System.Windows.Forms.DataGridViewTextBoxColumn dn_max;
		private System.Windows.Forms.DataGridViewTextBoxColumn width_add;
		private System.Windows.Forms.DataGridViewTextBoxColumn bedding_depth;
		internal System.Windows.Forms.ContextMenuStrip ContextMenuStrip1;
		internal System.Windows.Forms.ToolStripMenuItem ctxNew;
		internal System.Windows.Forms.ToolStripMenuItem ctxDelete;
	}

}
