/*
 * Edits the stored trench pattern datasets: the list shows dataset names, and the grid shows the
 * selected dataset as rows of DN bands with width_add and bedding_depth. On Shown,
 * PrepareDialogForDisplaying fills the list and selects the first entry. That selection raises
 * SelectedIndexChanged, which loads the dataset's lists from unEdCalcTrench into the grid. Grid
 * edits stay local until Apply reads them back and writes them through unEdCalcTrench.
 * Right-clicking the list or a row header opens one shared context menu, and what_context records
 * which of the two opened it.
 */
using System;
using System.Collections.Generic;

using System.Windows.Forms;
using System.Drawing;

namespace sellaTia.Common
{
public partial class unEdTrenchData
{
	/// <summary>
	/// Menu source: 0 is none, 1 is the dataset list and 2 is a grid row header; ctxNew_Click and
	/// ctxDelete_Click branch on it and reset it to 0.
	/// </summary>
	private int what_context = 0;

	public unEdTrenchData()
	{
		InitializeComponent();
	}

	private void unEdTrenchData_Load(Object sender, EventArgs e)
	{
		Form tmpForm3E2B02AD3164446AA7F1D1ECA85D17F4 = this;
		// A local copy of this is needed because this cannot be passed by ref from a class.
		unEdCommonMain.UpdateLanguageOfForm(ref tmpForm3E2B02AD3164446AA7F1D1ECA85D17F4);
	}

	private void unEdTrenchData_Shown(Object sender, EventArgs e)
	{
		// Selecting index 0 inside this call raises SelectedIndexChanged, so the grid is filled as
		// well.
		PrepareDialogForDisplaying();
	}

	private void cmdApply_Click(Object sender, System.EventArgs e)
	{
		// Without a selected dataset Apply does nothing. When the grid has no rows,
		// FillListsFromDataGrid leaves the three lists null, and they are passed on as null.
		if (this.lstList.SelectedIndex > -1)
		{
			List<float> dn_max = null;
			List<float> width_add = null;
			List<float> bedding_depth = null;
			FillListsFromDataGrid(ref dn_max, ref width_add, ref bedding_depth);
			string tmpCurrLstItem = this.lstList.SelectedItem.ToString();
			unEdCalcTrench.SetTrenchPatternDataParameters(tmpCurrLstItem, dn_max, width_add, bedding_depth);
			// Rebuilding the list selects index 0, so the saved dataset is selected again by name;
			// IndexOf gives -1 if the name is gone, which clears the selection.
			PrepareDialogForDisplaying();
			this.lstList.SelectedIndex = this.lstList.Items.IndexOf(tmpCurrLstItem);
		}
	}

	private void cmdCancel_Click(Object sender, System.EventArgs e)
	{
		this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
		this.Close();
	}

	private void lstList_DrawItem(Object sender, System.Windows.Forms.DrawItemEventArgs e)
	{
		// An index of -1 is raised when the list has no items, so there is nothing to draw.
		if (e.Index < 0)
		{
			return;
		}
		try
		{
			e.DrawBackground();
			if ((e.State & DrawItemState.Focus) == DrawItemState.Focus || (e.State & DrawItemState.Selected) == DrawItemState.Selected)
			{
				e.DrawFocusRectangle();
			}
			RectangleF tmpRect = (RectangleF) e.Bounds;
			tmpRect.Inflate(-1f, -1f);
			// Rows alternate by parity: even indices such as 0 are light gray and odd ones are
			// white.
			if (System.Convert.ToBoolean(e.Index % 2))
			{
				e.Graphics.FillRectangle(Brushes.White, tmpRect);
			}
			else
			{
				e.Graphics.FillRectangle(Brushes.LightGray, tmpRect);
			}
			string tmpCurrLstItem = this.lstList.Items[e.Index].ToString();
			if (tmpCurrLstItem.Length > 0)
			{
				SizeF tmpSize = e.Graphics.MeasureString(tmpCurrLstItem, this.Font);
				// The text area is inset 5 px left and right and 2 px from the top, and is as tall
				// as the measured text; long names are trimmed with an ellipsis.
				tmpRect = RectangleF.FromLTRB(e.Bounds.Left + 5, e.Bounds.Top + 2, e.Bounds.Right - 5, e.Bounds.Top + 2 + tmpSize.Height);
				if (e.Index == this.lstList.TopIndex)
				{
					tmpRect.Width = tmpRect.Width - 15f;
				}
				StringFormat tmpStringFormat = new StringFormat();
				tmpStringFormat.Trimming = StringTrimming.EllipsisCharacter;
				e.Graphics.DrawString(tmpCurrLstItem, this.Font, Brushes.Black, tmpRect, tmpStringFormat);
				tmpStringFormat.Dispose();
			}
		}
		catch (Exception ex)
		{
			// Drawing errors are logged and not rethrown, so a bad item does not break painting of
			// the others.
			unEdCommonMain.GlobalWriteError("unEdTrenchData:lstList_DrawItem", ex, "");
		}
	}

	private void lstList_MouseUp(Object sender, System.Windows.Forms.MouseEventArgs e)
	{
		if (e.Button == System.Windows.Forms.MouseButtons.Right)
		{
			this.what_context = 1;
			this.ContextMenuStrip1.Show(this.lstList, e.Location);
		}
	}

	private void lstList_SelectedIndexChanged(Object sender, System.EventArgs e)
	{
		List<float> dn_max = null;
		List<float> width_add = null;
		List<float> bedding_depth = null;
		if (this.lstList.SelectedIndex > -1)
		{
			// With no selection the lists stay null, and FillDataGridFromLists then empties the
			// grid.
			unEdCalcTrench.GetTrenchPatternDataParameters(this.lstList.SelectedItem.ToString(), ref dn_max, ref width_add, ref bedding_depth);
		}
		FillDataGridFromLists(dn_max, width_add, bedding_depth);
	}

	private void DataGrid_CellValueChanged(Object sender, DataGridViewCellEventArgs e)
	{
		if (this.DataGrid.Rows.Count > 0 && e.RowIndex > -1)
		{
			string tmpValue = this.DataGrid[e.ColumnIndex, e.RowIndex].Value.ToString();
			// The typed text is replaced by the number StringToNumber makes of it, so later
			// Convert.ToSingle calls read a number.
			this.DataGrid[e.ColumnIndex, e.RowIndex].Value = unEdCommonMain.StringToNumber(tmpValue);
			if (this.DataGrid.Columns[e.ColumnIndex].Name.Equals("dn_max"))
			{
				if (e.RowIndex + 1 < this.DataGrid.Rows.Count)
				{
					// Keeps the bands contiguous, since dn_min is read-only in the grid. For
					// example, setting row 0 dn_max to 6 sets row 1 dn_min to 6.
					this.DataGrid["dn_min", e.RowIndex + 1].Value = this.DataGrid["dn_max", e.RowIndex].Value;
				}
			}
		}
	}

	private void DataGrid_KeyUp(Object sender, System.Windows.Forms.KeyEventArgs e)
	{
		if (e.KeyCode == System.Windows.Forms.Keys.C && e.Control)
		{
			unEdCommonMain.DataGridViewCopyData(this.DataGrid);
		}
		else if ((e.KeyCode == System.Windows.Forms.Keys.V && e.Control))
		{
			unEdCommonMain.DataGridViewPasteData(ref this.DataGrid, false);
		}
	}

	/// <summary>
	/// Opens the row menu: Mono raises only MouseClick for a click on a row header, Windows raises it
	/// as well as RowHeaderMouseClick, so the menu opens from here alone.
	/// </summary>
	private void DataGrid_MouseClick(Object sender, MouseEventArgs e)
	{
		DataGridView.HitTestInfo hit = this.DataGrid.HitTest(e.X, e.Y);
		if (hit.Type == DataGridViewHitTestType.RowHeader)
		{
			// Column -1 marks the row header. Coordinates are made relative to the header cell's
			// origin through ColumnX and RowY.
			DataGrid_RowHeaderMouseClick(sender, new DataGridViewCellMouseEventArgs(-1, hit.RowIndex, e.X - hit.ColumnX, e.Y - hit.RowY, e));
		}
	}

	private void DataGrid_RowHeaderMouseClick(Object sender, DataGridViewCellMouseEventArgs e)
	{
		if (e.Button == System.Windows.Forms.MouseButtons.Right)
		{
			if (this.DataGrid.SelectedRows.Count == 1)
			{
				var tmpLocation = new Point(e.X, e.Y);
				// The menu position starts at the cell-relative click and adds the heights of the
				// visible rows from the first displayed row down to the clicked one. For example,
				// a click at Y=5 on row 3 with 18 px rows from row 0 gives Y=59.
				for (int i = this.DataGrid.FirstDisplayedScrollingRowIndex; i < e.RowIndex; i++)
				{
					if (this.DataGrid.Rows[i].Visible == true)
					{
						tmpLocation.Y += this.DataGrid.Rows[i].Height;
					}
				}

				this.what_context = 2;
				this.ContextMenuStrip1.Show(this.DataGrid, tmpLocation);
			}
		}
	}

	private void ctxNew_Click(Object sender, EventArgs e)
	{
		if (this.what_context == 1)
		{
			// The user confirms first and then enters a name; a name that is empty after trimming
			// cancels the action.
			if (System.Windows.Forms.MessageBox.Show(string.Format(unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_run_function"), this.ctxNew.Text), unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_attention"), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.Yes)
			{
				string tmpDataset = "";
				unEdCommonMain.ShowInputDialog(unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_enter_trench_dataset_name"), unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_new_trench_dataset"), ref tmpDataset);
				tmpDataset = tmpDataset.Trim();
				if (tmpDataset.Length > 0)
				{
					sellaTia.TypeLib.IFeatureTable tmpTable = unEdCommonMain.unEdService.get_Table("trench_patterns_data");
					// Single quotes are doubled so the name stays a valid DataTable.Select string
					// literal.
					var tmpFilteredDTRows = tmpTable.DataTable.Select(string.Format("dataset='{0}'", tmpDataset.Replace("'", "''")));
					if ((tmpFilteredDTRows != null && tmpFilteredDTRows.Length > 0))
					{
						// A name that is already used gets "_" plus year, month, day, hour, minute
						// and second without zero padding. For example, 9:05:03 contributes "953".
						string tmpNewDataset = tmpDataset + string.Format("_{0}{1}{2}{3}{4}{5}", DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, DateTime.Now.Hour, DateTime.Now.Minute, DateTime.Now.Second);
						System.Windows.Forms.MessageBox.Show(string.Format(unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_trench_dataset_exists_will_be_changed"), tmpDataset, "\\n", tmpNewDataset), unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_attention"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
						tmpDataset = tmpNewDataset;
					}

					// A new dataset starts with one row: the band 0–5 with width_add 0.7 and
					// bedding_depth 0.1.
					var tmpDict = new Dictionary<string, object>();
					tmpDict.Add("dataset", tmpDataset);
					tmpDict.Add("sqn", 1);
					tmpDict.Add("dn_min", 0);
					tmpDict.Add("dn_max", 5);
					tmpDict.Add("width_add", 0.7);
					tmpDict.Add("bedding_depth", 0.1);
					tmpTable.RowAdd(tmpDict);
					PrepareDialogForDisplaying();
					this.lstList.SelectedIndex = this.lstList.Items.IndexOf(tmpDataset);
				}
			}
		}
		else if ((this.what_context == 2))
		{
			if (this.DataGrid.Rows.Count == 1)
			{
				// With one row, a second row continues the first. A dn_max of 5 gives a new band
				// 5–6 that copies width_add and bedding_depth.
				this.DataGrid.Rows.Add();
				this.DataGrid["dn_min", 1].Value = this.DataGrid["dn_max", 0].Value;
				this.DataGrid["dn_max", 1].Value = 1 + System.Convert.ToSingle(this.DataGrid["dn_max", 0].Value);
				this.DataGrid["width_add", 1].Value = this.DataGrid["width_add", 0].Value;
				this.DataGrid["bedding_depth", 1].Value = this.DataGrid["bedding_depth", 0].Value;
			}
			else
			{
				// Otherwise the new row goes in at the selected index, or at 1 if row 0 is
				// selected, so a previous row always exists. Its dn_max, width_add and
				// bedding_depth are the means of its neighbours; for example, neighbours with
				// dn_max 100 and 200 give 150. tmpNri is the row that held tmpCri before the
				// insert.
				int tmpCri = this.DataGrid.SelectedRows[0].Index;
				if (tmpCri == 0)
				{
					tmpCri = 1;
				}
				this.DataGrid.Rows.Insert(tmpCri);
				var tmpPri = tmpCri - 1;
				var tmpNri = tmpCri + 1;
				this.DataGrid["dn_min", tmpCri].Value = this.DataGrid["dn_max", tmpPri].Value;
				var tmpDbl = (System.Convert.ToSingle(this.DataGrid["dn_max", tmpPri].Value) + System.Convert.ToSingle(this.DataGrid["dn_max", tmpNri].Value)) / 2f;
				this.DataGrid["dn_max", tmpCri].Value = tmpDbl;
				tmpDbl = (System.Convert.ToSingle(this.DataGrid["width_add", tmpPri].Value) + System.Convert.ToSingle(this.DataGrid["width_add", tmpNri].Value)) / 2f;
				this.DataGrid["width_add", tmpCri].Value = tmpDbl;
				tmpDbl = (System.Convert.ToSingle(this.DataGrid["bedding_depth", tmpPri].Value) + System.Convert.ToSingle(this.DataGrid["bedding_depth", tmpNri].Value)) / 2f;
				this.DataGrid["bedding_depth", tmpCri].Value = tmpDbl;
			}
		}

		this.what_context = 0;
	}

	private void ctxDelete_Click(Object sender, EventArgs e)
	{
		if (this.what_context == 1)
		{
			if (lstList.SelectedIndex > -1)
			{
				if (System.Windows.Forms.MessageBox.Show(string.Format(unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_run_function"), this.ctxDelete.Text), unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_attention"), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.Yes)
				{
					sellaTia.TypeLib.IFeatureTable tmpTable = unEdCommonMain.unEdService.get_Table("trench_patterns_data");
					// Removes every stored row of the selected dataset. The table index is looked
					// up again for each row because each removal shifts later rows.
					var tmpFilteredTable = tmpTable.DataTable.Select(string.Format("dataset='{0}'", lstList.SelectedItem.ToString().Replace("'", "''")));
					if ((tmpFilteredTable != null && tmpFilteredTable.Length > 0))
					{
						int tmpRow = 0;
						for (int i = 0, loopTo = tmpFilteredTable.Length; i < loopTo; i++)
						{
							tmpRow = tmpTable.DataTable.Rows.IndexOf(tmpFilteredTable[i]);
							tmpTable.RowRemove(tmpRow);
						}
					}

					// The list is rebuilt first, so this runs on the list as it stands after the
					// delete.
					PrepareDialogForDisplaying();
					if (this.lstList.Items.Count > 0)
					{
						this.lstList.SelectedIndex = 0;
					}
					else
					{
						this.lstList.SelectedIndex = -1;
					}
				}
			}
		}
		else if ((this.what_context == 2))
		{
			// The grid always keeps at least one row. The deletion stays in the grid until Apply.
			if (this.DataGrid.Rows.Count > 1 && this.DataGrid.SelectedRows.Count == 1)
			{
				this.DataGrid.Rows.RemoveAt(this.DataGrid.SelectedRows[0].Index);
			}
		}

		this.what_context = 0;
	}

	private void PrepareDialogForDisplaying()
	{
		// The clear runs before the try, so the list is left empty if loading fails.
		this.lstList.Items.Clear();
		try
		{
			var tmpList = unEdCalcTrench.GetTrenchPatternsData_DatasetList();
			if (tmpList != null && tmpList.Count > 0)
			{
				for (int i = 0, loopTo = tmpList.Count; i < loopTo; i++)
				{
					this.lstList.Items.Add(tmpList[i]);
				}

				if (this.lstList.Items.Count > 0)
				{
					this.lstList.SelectedIndex = 0;
				}
			}
		}
		catch (Exception ex)
		{
			unEdCommonMain.GlobalWriteError("unEdTrenchData:PrepareDialogForDisplaying", ex, "");
		}
	}

	private void FillDataGridFromLists(List<float> list_dn_max, List<float> list_width_add, List<float> list_subbase_depth)
	{
		// The DataSource is detached and RowCount set to 0, so the grid is empty when no lists are
		// given and unbound when rows are added.
		this.DataGrid.DataSource = null;
		this.DataGrid.RowCount = 0;
		if (list_dn_max != null && list_dn_max.Count > 0)
		{
			this.DataGrid.RowCount = list_dn_max.Count;
			// Despite their names, loopTo is the row index running from 0 and i is the row count.
			// The width_add and bedding_depth lists must be at least as long as the dn_max list.
			for (int i = this.DataGrid.RowCount, loopTo = 0; loopTo < i; loopTo++)
			{
				int j = loopTo;
				this.DataGrid["sqn", j].Value = 1 + j;
				if (j == 0)
				{
					// dn_min is not stored but derived from the previous row's dn_max. For
					// example, dn_max [5, 10] shows the bands 0–5 and 5–10.
					this.DataGrid["dn_min", j].Value = 0;
				}
				else
				{
					this.DataGrid["dn_min", j].Value = list_dn_max[j - 1];
				}

				this.DataGrid["dn_max", j].Value = list_dn_max[j];
				this.DataGrid["width_add", j].Value = list_width_add[j];
				this.DataGrid["bedding_depth", j].Value = list_subbase_depth[j];
			}
		}
	}

	private void FillListsFromDataGrid(ref List<float> list_dn_max, ref List<float> list_width_add, ref List<float> list_subbase_depth)
	{
		// Only dn_max, width_add and bedding_depth are read back, because dn_min is rebuilt on
		// load and sqn is not stored. On an empty grid the ref lists are left unchanged.
		if (this.DataGrid.RowCount > 0)
		{
			list_dn_max = new List<float>();
			list_width_add = new List<float>();
			list_subbase_depth = new List<float>();
			var tmpCnt = this.DataGrid.RowCount;
			float tmpDbl = 0f;
			for (int i = 0; i < tmpCnt; i++)
			{
				// Convert.ToSingle turns an empty (null) cell into 0.
				tmpDbl = System.Convert.ToSingle(this.DataGrid["dn_max", i].Value);
				list_dn_max.Add(tmpDbl);
				tmpDbl = System.Convert.ToSingle(this.DataGrid["width_add", i].Value);
				list_width_add.Add(tmpDbl);
				tmpDbl = System.Convert.ToSingle(this.DataGrid["bedding_depth", i].Value);
				list_subbase_depth.Add(tmpDbl);
			}
		}
	}
}
}
