/*
 * A dialog that edits rows of a DataTable through an owner-drawn list and six text boxes. Shown
 * calls PrepareDialogForDisplaying, which loads the table on first use, fills the list and selects
 * item 0; that raises SelectedIndexChanged, which copies the row's columns into the boxes. Apply
 * writes the boxes back into the selected row and rebuilds the list, and the context menu's New
 * and Delete also change rows and then rebuild. All handlers share _mDT and rely on list index
 * equalling row index. Edits go into the DataTable at once and Close does not undo them.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace sellaTia.Common
{
	/// <summary>
	/// Edits the rows of the service table "krizeni_soubeh" directly in its DataTable. List
	/// position i always stands for row i of that table.
	/// </summary>
	public class unEdCrossing : System.Windows.Forms.Form
	{
		/// <summary>
		/// Holds the context menu, which is created with this container, so Dispose releases it
		/// here.
		/// </summary>
		private System.ComponentModel.IContainer components;
		internal ListBox lstList;
		internal TableLayoutPanel TableLayoutPanel1;
		internal Button cmdApply;
		internal Button cmdCancel;
		internal ContextMenuStrip ContextMenuStrip1;
		internal ToolStripMenuItem ctxNew;
		internal ToolStripMenuItem ctxDelete;
		internal TextBox tbDescription;
		internal Label lblDescription;
		internal TextBox tbTableName;
		internal Label lblTableName;
		internal TextBox tbDepth;
		internal Label lblDepth;
		internal TextBox tbDiameter;
		internal Label lblDiameter;
		internal TextBox tbCrossing;
		internal Label lblCrossing;
		internal TextBox tbSideRun;
		internal Label lblSideRun;
		internal Button btnFromNode;
		
		public unEdCrossing()
		{
			InitializeComponent();
		}
		
		[System.Diagnostics.DebuggerNonUserCode]
		protected override void Dispose(bool disposing)
		{
			// The finally block makes base.Dispose run even when disposing the container throws.
			try {
				if (disposing && components != null) {
					components.Dispose();
				}
			} finally {
				base.Dispose(disposing);
			}
		}
		
		/// <summary>
		/// The list is owner-drawn with a fixed item height of 20, so lstList_DrawItem paints every
		/// item. The context menu is not assigned to the list's ContextMenuStrip property;
		/// lstList_MouseUp opens it by hand.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			ComponentResourceManager resources = new ComponentResourceManager(typeof(unEdCrossing));
			this.lstList = new ListBox();
			this.TableLayoutPanel1 = new TableLayoutPanel();
			this.cmdApply = new Button();
			this.cmdCancel = new Button();
			this.ContextMenuStrip1 = new ContextMenuStrip(this.components);
			this.ctxNew = new ToolStripMenuItem();
			this.ctxDelete = new ToolStripMenuItem();
			this.tbDescription = new TextBox();
			this.lblDescription = new Label();
			this.tbTableName = new TextBox();
			this.lblTableName = new Label();
			this.tbDepth = new TextBox();
			this.lblDepth = new Label();
			this.tbDiameter = new TextBox();
			this.lblDiameter = new Label();
			this.tbCrossing = new TextBox();
			this.lblCrossing = new Label();
			this.tbSideRun = new TextBox();
			this.lblSideRun = new Label();
			this.btnFromNode = new Button();
			this.TableLayoutPanel1.SuspendLayout();
			this.ContextMenuStrip1.SuspendLayout();
			this.SuspendLayout();
			// 
			// lstList
			// 
			this.lstList.BorderStyle = BorderStyle.FixedSingle;
			this.lstList.DrawMode = DrawMode.OwnerDrawFixed;
			this.lstList.FormattingEnabled = true;
			this.lstList.ItemHeight = 20;
			this.lstList.Location = new Point(12, 12);
			this.lstList.Name = "lstList";
			this.lstList.Size = new Size(207, 262);
			this.lstList.TabIndex = 7;
			this.lstList.DrawItem += new DrawItemEventHandler(this.lstList_DrawItem);
			this.lstList.SelectedIndexChanged += new EventHandler(this.lstList_SelectedIndexChanged);
			this.lstList.MouseUp += new MouseEventHandler(this.lstList_MouseUp);
			// 
			// TableLayoutPanel1
			// 
			this.TableLayoutPanel1.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.TableLayoutPanel1.ColumnCount = 2;
			this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
			this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
			this.TableLayoutPanel1.Controls.Add(this.cmdApply, 0, 0);
			this.TableLayoutPanel1.Controls.Add(this.cmdCancel, 1, 0);
			this.TableLayoutPanel1.Location = new Point(288, 245);
			this.TableLayoutPanel1.Name = "TableLayoutPanel1";
			this.TableLayoutPanel1.RowCount = 1;
			this.TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 50F));
			this.TableLayoutPanel1.Size = new Size(146, 29);
			this.TableLayoutPanel1.TabIndex = 8;
			// 
			// cmdApply
			// 
			this.cmdApply.Anchor = AnchorStyles.None;
			this.cmdApply.FlatStyle = FlatStyle.Flat;
			this.cmdApply.Location = new Point(3, 3);
			this.cmdApply.Name = "cmdApply";
			this.cmdApply.Size = new Size(67, 23);
			this.cmdApply.TabIndex = 0;
			this.cmdApply.Text = "Použít";
			this.cmdApply.Click += new EventHandler(this.cmdApply_Click);
			// 
			// cmdCancel
			// 
			this.cmdCancel.Anchor = AnchorStyles.None;
			this.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.cmdCancel.FlatStyle = FlatStyle.Flat;
			this.cmdCancel.Location = new Point(76, 3);
			this.cmdCancel.Name = "cmdCancel";
			this.cmdCancel.Size = new Size(67, 23);
			this.cmdCancel.TabIndex = 1;
			this.cmdCancel.Text = "Zavřít";
			this.cmdCancel.Click += new EventHandler(this.cmdCancel_Click);
			// 
			// ContextMenuStrip1
			// 
			this.ContextMenuStrip1.Items.AddRange(new ToolStripItem[] { this.ctxNew, this.ctxDelete });
			this.ContextMenuStrip1.Name = "ContextMenuStrip1";
			this.ContextMenuStrip1.Size = new Size(158, 48);
			// 
			// ctxNew
			// 
			this.ctxNew.Name = "ctxNew";
			this.ctxNew.Size = new Size(157, 22);
			this.ctxNew.Text = "Vytvořit nový";
			this.ctxNew.Click += new EventHandler(this.ctxNew_Click);
			// 
			// ctxDelete
			// 
			this.ctxDelete.Name = "ctxDelete";
			this.ctxDelete.Size = new Size(157, 22);
			this.ctxDelete.Text = "Smazat vybraný";
			this.ctxDelete.Click += new EventHandler(this.ctxDelete_Click);
			// 
			// tbDescription
			// 
			this.tbDescription.BorderStyle = BorderStyle.FixedSingle;
			this.tbDescription.Location = new Point(228, 28);
			this.tbDescription.Name = "tbDescription";
			this.tbDescription.Size = new Size(208, 20);
			this.tbDescription.TabIndex = 23;
			// 
			// lblDescription
			// 
			this.lblDescription.AutoSize = true;
			this.lblDescription.Location = new Point(225, 12);
			this.lblDescription.Name = "lblDescription";
			this.lblDescription.Size = new Size(67, 13);
			this.lblDescription.TabIndex = 24;
			this.lblDescription.Text = "Popis vrstvy:";
			// 
			// tbTableName
			// 
			this.tbTableName.BorderStyle = BorderStyle.FixedSingle;
			this.tbTableName.Location = new Point(228, 67);
			this.tbTableName.Name = "tbTableName";
			this.tbTableName.ReadOnly = true;
			this.tbTableName.Size = new Size(185, 20);
			this.tbTableName.TabIndex = 25;
			this.tbTableName.KeyUp += new KeyEventHandler(this.tbTableName_KeyUp);
			// 
			// lblTableName
			// 
			this.lblTableName.AutoSize = true;
			this.lblTableName.Location = new Point(225, 51);
			this.lblTableName.Name = "lblTableName";
			this.lblTableName.Size = new Size(121, 13);
			this.lblTableName.TabIndex = 26;
			this.lblTableName.Text = "Název zdrojové tabulky:";
			// 
			// tbDepth
			// 
			this.tbDepth.BorderStyle = BorderStyle.FixedSingle;
			this.tbDepth.Location = new Point(381, 106);
			this.tbDepth.Name = "tbDepth";
			this.tbDepth.Size = new Size(55, 20);
			this.tbDepth.TabIndex = 27;
			// 
			// lblDepth
			// 
			this.lblDepth.AutoSize = true;
			this.lblDepth.Location = new Point(225, 108);
			this.lblDepth.Name = "lblDepth";
			this.lblDepth.Size = new Size(132, 13);
			this.lblDepth.TabIndex = 28;
			this.lblDepth.Text = "Průměrná hloubka sítí [m]:";
			// 
			// tbDiameter
			// 
			this.tbDiameter.BorderStyle = BorderStyle.FixedSingle;
			this.tbDiameter.Location = new Point(381, 132);
			this.tbDiameter.Name = "tbDiameter";
			this.tbDiameter.Size = new Size(55, 20);
			this.tbDiameter.TabIndex = 29;
			// 
			// lblDiameter
			// 
			this.lblDiameter.AutoSize = true;
			this.lblDiameter.Location = new Point(225, 134);
			this.lblDiameter.Name = "lblDiameter";
			this.lblDiameter.Size = new Size(118, 13);
			this.lblDiameter.TabIndex = 30;
			this.lblDiameter.Text = "Průměr vedení sítě [m]:";
			// 
			// tbCrossing
			// 
			this.tbCrossing.BorderStyle = BorderStyle.FixedSingle;
			this.tbCrossing.Location = new Point(381, 158);
			this.tbCrossing.Name = "tbCrossing";
			this.tbCrossing.Size = new Size(55, 20);
			this.tbCrossing.TabIndex = 31;
			// 
			// lblCrossing
			// 
			this.lblCrossing.AutoSize = true;
			this.lblCrossing.Location = new Point(225, 160);
			this.lblCrossing.Name = "lblCrossing";
			this.lblCrossing.Size = new Size(139, 13);
			this.lblCrossing.TabIndex = 32;
			this.lblCrossing.Text = "Min. vzdálenost křížení [m]:";
			// 
			// tbSideRun
			// 
			this.tbSideRun.BorderStyle = BorderStyle.FixedSingle;
			this.tbSideRun.Location = new Point(381, 184);
			this.tbSideRun.Name = "tbSideRun";
			this.tbSideRun.Size = new Size(55, 20);
			this.tbSideRun.TabIndex = 33;
			// 
			// lblSideRun
			// 
			this.lblSideRun.AutoSize = true;
			this.lblSideRun.Location = new Point(225, 186);
			this.lblSideRun.Name = "lblSideRun";
			this.lblSideRun.Size = new Size(145, 13);
			this.lblSideRun.TabIndex = 34;
			this.lblSideRun.Text = "Min. vzdálenost souběhu [m]:";
			// 
			// btnFromNode
			// 
			this.btnFromNode.FlatAppearance.BorderSize = 0;
			this.btnFromNode.FlatStyle = FlatStyle.Flat;
			this.btnFromNode.Image = (Image)resources.GetObject("btnFromNode.Image");
			this.btnFromNode.Location = new Point(416, 67);
			this.btnFromNode.Margin = new Padding(0);
			this.btnFromNode.Name = "btnFromNode";
			this.btnFromNode.Size = new Size(20, 20);
			this.btnFromNode.TabIndex = 35;
			this.btnFromNode.TextAlign = ContentAlignment.TopLeft;
			this.btnFromNode.UseVisualStyleBackColor = true;
			this.btnFromNode.Click += new EventHandler(this.btnFromNode_Click);
			// 
			// unEdCrossing
			// 
			this.AutoScaleDimensions = new SizeF(6F, 13F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.ClientSize = new Size(446, 286);
			this.Controls.Add(this.btnFromNode);
			this.Controls.Add(this.tbSideRun);
			this.Controls.Add(this.lblSideRun);
			this.Controls.Add(this.tbCrossing);
			this.Controls.Add(this.lblCrossing);
			this.Controls.Add(this.tbDiameter);
			this.Controls.Add(this.lblDiameter);
			this.Controls.Add(this.tbDepth);
			this.Controls.Add(this.lblDepth);
			this.Controls.Add(this.tbTableName);
			this.Controls.Add(this.lblTableName);
			this.Controls.Add(this.tbDescription);
			this.Controls.Add(this.lblDescription);
			this.Controls.Add(this.TableLayoutPanel1);
			this.Controls.Add(this.lstList);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "unEdCrossing";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Křížení a souběhy sítí s kanalizací";
			this.Load += new EventHandler(this.unEdCrossing_Load);
			this.Shown += new EventHandler(this.unEdCrossing_Shown);
			this.TableLayoutPanel1.ResumeLayout(false);
			this.ContextMenuStrip1.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		
		/// <summary>
		/// Translates the form's texts and the context menu before it is shown.
		/// </summary>
		private void unEdCrossing_Load(object sender, System.EventArgs e)
		{
			// A C# method cannot pass this by ref, so UpdateLanguageOfForm gets a local copy of
			// the reference.
			Form tF = this;
			unEdCommonMain.UpdateLanguageOfForm(ref tF);
			// The context menu is not in the form's Controls collection, so it is passed to its
			// own call together with the form's name.
			ContextMenuStrip tCMS = ContextMenuStrip1;
			unEdCommonMain.UpdateControl(this.Name, tCMS);
		}
		
		private void unEdCrossing_Shown(object sender, System.EventArgs e)
		{
			// This runs on Shown, so the list is filled after the form is visible and the table is
			// fetched on the first display.
			PrepareDialogForDisplaying();
		}
		
		private void cmdApply_Click(object sender, System.EventArgs e)
		{
			// With no selection or no rows, Apply does nothing and the boxes keep their text.
			if (lstList.SelectedIndex > -1 && _mDT != null && _mDT.Rows.Count > 0) {
				// An empty name gets a generated one: "S" followed by the 14-digit yyyyMMddHHmmss
				// timestamp, as new rows do.
				if (tbDescription.Text.Length < 1) {
					tbDescription.Text = "S" + System.DateTime.Now.ToString("yyyyMMddHHmmss");
				}
				_mDT.Rows[lstList.SelectedIndex]["druh_siti"] = tbDescription.Text;
				// An empty table name clears the stored layer.
				if (tbTableName.Text.Length > 0) {
					_mDT.Rows[lstList.SelectedIndex]["vrstva"] = tbTableName.Text;
				} else {
					_mDT.Rows[lstList.SelectedIndex]["vrstva"] = System.DBNull.Value;
				}
				// Numbers are parsed with the current culture. A field that is empty or fails to
				// parse keeps the row's previous value.
				float tNum = 0;
				if (tbDepth.Text.Length > 0 && float.TryParse(tbDepth.Text, out tNum)) {
					_mDT.Rows[lstList.SelectedIndex]["hloubka"] = tNum;
				}
				if (tbDiameter.Text.Length > 0 && float.TryParse(tbDiameter.Text, out tNum)) {
					_mDT.Rows[lstList.SelectedIndex]["prumer"] = tNum;
				}
				if (tbCrossing.Text.Length > 0 && float.TryParse(tbCrossing.Text, out tNum)) {
					_mDT.Rows[lstList.SelectedIndex]["krizeni"] = tNum;
				}
				if (tbSideRun.Text.Length > 0 && float.TryParse(tbSideRun.Text, out tNum)) {
					_mDT.Rows[lstList.SelectedIndex]["soubeh"] = tNum;
				}
				// The rebuild resets the selection to the first item, so the edited row's index is
				// saved and restored.
				int tIndex = lstList.SelectedIndex;
				PrepareDialogForDisplaying();
				// Rebuilding and reselecting raise SelectedIndexChanged, which reloads the boxes
				// from the row. For example, typing "abc" as depth leaves hloubka unchanged, and
				// the box shows the old value again.
				lstList.SelectedIndex = tIndex;
			}
		}
		
		private void cmdCancel_Click(object sender, System.EventArgs e)
		{
			// Nothing here touches the DataTable, so rows already applied, added or deleted stay
			// changed.
			this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.Close();
		}
		
		private void btnFromNode_Click(object sender, System.EventArgs e)
		{
			try {
				// A new picker is created on each click and closed and disposed once the user
				// answers.
				sellaTia.Common.sellaTiaList tDialog = new sellaTiaList();
				tDialog.Text = unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.list_of_tables");
				// Only line-type tables are offered, and the current name is preselected when
				// there is one.
				tDialog.ListAllTableNames(true, sellaTia.TypeLib.enumFeatureType.Edge);
				if (tbTableName.Text.Length > 0) {
					tDialog.SetSelectedByListedText(tbTableName.Text);
				}
				tDialog.ShowDialog(this);
				if (tDialog.DialogResult == System.Windows.Forms.DialogResult.OK) {
					// Confirming with nothing selected clears the table name.
					if ((tDialog.SelectedIndex > -1)) {
						// The name is the picker's displayed text for its selected item.
						tbTableName.Text = tDialog.lstList.Items[tDialog.SelectedIndex].ToString();
					} else {
						tbTableName.Text = string.Empty;
					}
				}
				tDialog.Close();
				tDialog.Dispose();
			} catch (Exception ex) {
				unEdCommonMain.GlobalWriteError("unEdCrossing:btnFromNode_Click", ex, "");
			}
		}
		
		private void lstList_DrawItem(object sender, System.Windows.Forms.DrawItemEventArgs e)
		{
			// DrawItem can come with index -1, for example when the list is empty, and Items[-1]
			// would throw.
			if (e.Index < 0) {
				return;
			}
			try {
				e.DrawBackground();
				// The focus rectangle is drawn when the state holds Focus or Selected, alone or
				// combined with other states.
				if ((e.State & DrawItemState.Focus) == DrawItemState.Focus || (e.State & DrawItemState.Selected) == DrawItemState.Selected) {
					e.DrawFocusRectangle();
				}
				// The fill rectangle is 1 pixel smaller on each side. A 20-pixel item is filled 18
				// pixels high, so the background and focus edge stay visible around it.
				RectangleF tArea = e.Bounds;
				tArea.Inflate(-1.0F, -1.0F);
				// Rows alternate colours: odd indexes are white and even indexes light grey.
				if (System.Convert.ToBoolean(e.Index % 2)) {
					e.Graphics.FillRectangle(Brushes.White, tArea);
				} else {
					e.Graphics.FillRectangle(Brushes.LightGray, tArea);
				}
				string tText = lstList.Items[e.Index].ToString();
				if (tText.Length > 0) {
					SizeF tSizeF = e.Graphics.MeasureString(tText, this.Font);
					// The text starts 5 pixels in from each side and 2 pixels below the top, and
					// it is as tall as the measured text.
					tArea = RectangleF.FromLTRB(e.Bounds.Left + 5, e.Bounds.Top + 2, e.Bounds.Right - 5, e.Bounds.Top + 2 + tSizeF.Height);
					// The text area of the top visible item is 15 pixels narrower.
					if ((e.Index == lstList.TopIndex)) {
						tArea.Width = tArea.Width - 15;
					}
					StringFormat tFormat = new StringFormat();
					// Names too long for the area end in an ellipsis instead of wrapping or being
					// clipped mid-letter.
					tFormat.Trimming = StringTrimming.EllipsisCharacter;
					e.Graphics.DrawString(tText, this.Font, Brushes.Black, tArea, tFormat);
					tFormat.Dispose();
				}
			} catch (Exception ex) {
				unEdCommonMain.GlobalWriteError("unEdCrossing:lstList_DrawItem", ex, "");
			}
		}
		
		private void lstList_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if ((e.Button == MouseButtons.Right)) {
				// The menu opens at the click point in list coordinates, even with nothing
				// selected. This keeps New available, and Delete checks the selection itself.
				this.ContextMenuStrip1.Show(this.lstList, e.Location);
			}
		}
		
		private void lstList_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			try {
				if (lstList.SelectedIndex > -1 && _mDT != null && _mDT.Rows.Count > 0) {
					// If an unnamed row is shown with its OBJECTID and then applied, that OBJECTID
					// text is stored in druh_siti, because Apply saves whatever is in the box.
					if (_mDT.Rows[lstList.SelectedIndex]["druh_siti"].GetType() != typeof(System.DBNull)) {
						tbDescription.Text = _mDT.Rows[lstList.SelectedIndex]["druh_siti"].ToString();
					} else {
						tbDescription.Text = _mDT.Rows[lstList.SelectedIndex]["OBJECTID"].ToString();
					}
					if (_mDT.Rows[lstList.SelectedIndex]["vrstva"].GetType() != typeof(System.DBNull)) {
						tbTableName.Text = _mDT.Rows[lstList.SelectedIndex]["vrstva"].ToString();
					} else {
						tbTableName.Text = string.Empty;
					}
					if (_mDT.Rows[lstList.SelectedIndex]["hloubka"].GetType() != typeof(System.DBNull)) {
						tbDepth.Text = _mDT.Rows[lstList.SelectedIndex]["hloubka"].ToString();
					} else {
						tbDepth.Text = string.Empty;
					}
					if (_mDT.Rows[lstList.SelectedIndex]["prumer"].GetType() != typeof(System.DBNull)) {
						tbDiameter.Text = _mDT.Rows[lstList.SelectedIndex]["prumer"].ToString();
					} else {
						tbDiameter.Text = string.Empty;
					}
					if (_mDT.Rows[lstList.SelectedIndex]["krizeni"].GetType() != typeof(System.DBNull)) {
						tbCrossing.Text = _mDT.Rows[lstList.SelectedIndex]["krizeni"].ToString();
					} else {
						tbCrossing.Text = string.Empty;
					}
					if (_mDT.Rows[lstList.SelectedIndex]["soubeh"].GetType() != typeof(System.DBNull)) {
						tbSideRun.Text = _mDT.Rows[lstList.SelectedIndex]["soubeh"].ToString();
					} else {
						tbSideRun.Text = string.Empty;
					}
				} else {
					// With no selection or no rows, every box is emptied so no values from another
					// row remain.
					tbDescription.Text = string.Empty;
					tbTableName.Text = string.Empty;
					tbDepth.Text = string.Empty;
					tbDiameter.Text = string.Empty;
					tbCrossing.Text = string.Empty;
					tbSideRun.Text = string.Empty;
				}
			} catch (Exception ex) {
				unEdCommonMain.GlobalWriteError("unEdCrossing:lstList_SelectedIndexChanged", ex, "");
			}
		}
		
		private void tbTableName_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			// The table name box is read-only, so the Delete key is the only way to clear it by
			// keyboard.
			if (e.KeyCode == Keys.Delete) {
				// This empties only the box. The stored vrstva becomes DBNull only when Apply is
				// pressed.
				tbTableName.Text = string.Empty;
			}
		}
		
		private void ctxNew_Click(object sender, System.EventArgs e)
		{
			try {
				// Throws if the table was never loaded; the catch logs it.
				DataRow tNewRow = _mDT.NewRow();
				// The name has one-second resolution, so two rows created within the same second
				// get the same name. The other columns keep the table's defaults.
				tNewRow["druh_siti"] = "S" + System.DateTime.Now.ToString("yyyyMMddHHmmss");
				// Rows.Add appends the row at the end, which is why the last list item is selected
				// below.
				_mDT.Rows.Add(tNewRow);
				PrepareDialogForDisplaying();
				// The new row is appended, so it is the last item after the rebuild; scroll it
				// into view as well.
				lstList.SelectedIndex = lstList.Items.Count - 1;
				lstList.TopIndex = lstList.Items.Count - 1;
			} catch (Exception ex) {
				unEdCommonMain.GlobalWriteError("unEdFrmDataRelation:ctxNew_Click", ex, "");
			}
		}
		
		private void ctxDelete_Click(object sender, System.EventArgs e)
		{
			try {
				// The prompt text is translated, and the selected row's name is inserted into it
				// with string.Format.
				if (lstList.Items.Count > 0 && lstList.SelectedIndex > -1) {
					// The prompt names the row by its druh_siti value, which may be empty for an
					// unnamed row.
					if (System.Windows.Forms.MessageBox.Show(string.Format(unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_delete_record"),
                        _mDT.Rows[lstList.SelectedIndex]["druh_siti"].ToString()),
                        unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_attention"),
					    System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.Yes) {
						// The row is removed from the table, so every later row moves down one
						// index. This is why the list is rebuilt right after.
						_mDT.Rows.RemoveAt(lstList.SelectedIndex);
						PrepareDialogForDisplaying();
					}
				}
			} catch (Exception ex) {
				unEdCommonMain.GlobalWriteError("unEdFrmDataRelation:ctxDelete_Click", ex, "");
			}
		}


        /// <summary>
        /// Rebuilds the list with one item per row, in row order, then selects the first item so
        /// its fields load. Callers that need a different selection must set it afterwards.
        /// </summary>
        private void PrepareDialogForDisplaying()
		{
            try {
                if (_mDT == null) {
                    // The table is fetched only while _mDT is null, so later rebuilds reuse the
                    // same DataTable instance and its pending edits.
                    _mDT = unEdCommonMain.unEdService.get_Table("krizeni_soubeh").DataTable;
                }
                // Clearing first means a rebuild never duplicates items.
                lstList.Items.Clear();
                if (_mDT != null && _mDT.Rows.Count > 0) {
                    // tCount is the last row index and the loop includes it: with 3 rows, tCount
                    // is 2 and i takes the values 0, 1 and 2.
                    int tCount = _mDT.Rows.Count - 1;
                    for (int i = 0, loopTo = tCount; i <= loopTo; i++) {
                        // A row without a name is shown by its OBJECTID, matching the fallback in
                        // SelectedIndexChanged.
                        if (_mDT.Rows[i]["druh_siti"].GetType() != typeof(System.DBNull)) {
                            lstList.Items.Add(_mDT.Rows[i]["druh_siti"].ToString());
                        } else {
                            lstList.Items.Add(_mDT.Rows[i]["OBJECTID"].ToString());
                        }
                    }
                    if (lstList.Items.Count > 0) {
                        // Selecting item 0 raises SelectedIndexChanged, which loads that row into
                        // the boxes.
                        lstList.SelectedIndex = 0;
                    }
                }
            } catch (Exception ex) {
                unEdCommonMain.GlobalWriteError("unEdCrossing:PrepareDialogForDisplaying", ex, "");
            }
		}

    	/// <summary>
    	/// Loaded once, on first display. The list index is used as the row index throughout, so
    	/// row order must match list order.
    	/// </summary>
    	private System.Data.DataTable _mDT;

	}
}
