/*
 * Load takes the rows of c_data that pass the filter, sorted by nazev, and lists each one as its
 * name with its type. Selecting an entry fetches that row's curve by name and type through
 * GetRelationData and lays it out as one grid column per list of values. Apply reads the grid back
 * column by column into the same shape and stores it through SetRelationData under the same name
 * and type. The filter is read only at Load, so ShowSelectedByQuery must be called before the
 * dialog is shown.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

namespace sellaTia.Common
{
    /// <summary>
    /// Edits the relation data (curves) of table c_data: the list holds the rows that pass the
    /// filter, the grid the curve of the selected row, one column for each list of values as
    /// GetRelationData returns them. Apply stores the grid through SetRelationData.
    /// </summary>
    public class sellaTiaRelationData : System.Windows.Forms.Form
    {
        internal ListBox lstList;
        internal DataGridView DataGrid;
        internal Button cmdApply;
        internal Button cmdCancel;
        /// <summary>
        /// Used by default, so only enabled rows are listed unless ShowSelectedByQuery replaces it.
        /// </summary>
        private string filter = "ENABLED=True";
        /// <summary>
        /// Kept in the same order as lstList.Items, so the selected index picks its data row.
        /// </summary>
        private DataRow[] rows = new DataRow[0];

        public sellaTiaRelationData()
        {
            unEdCommonMain.CreateInstanceOfUnEdService();
            this.lstList = new ListBox();
            this.DataGrid = new DataGridView();
            this.cmdApply = new Button();
            this.cmdCancel = new Button();
            this.lstList.SetBounds(12, 12, 180, 300);
            this.lstList.Name = "lstList";
            this.lstList.SelectedIndexChanged += new EventHandler(this.lstList_SelectedIndexChanged);
            this.DataGrid.SetBounds(204, 12, 300, 300);
            this.DataGrid.Name = "DataGrid";
            this.DataGrid.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.cmdApply.SetBounds(356, 324, 70, 23);
            this.cmdApply.Name = "cmdApply";
            this.cmdApply.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.cmdApply.Click += new EventHandler(this.cmdApply_Click);
            this.cmdCancel.SetBounds(434, 324, 70, 23);
            this.cmdCancel.Name = "cmdCancel";
            this.cmdCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.cmdCancel.DialogResult = DialogResult.Cancel;
            this.cmdCancel.Click += (sender, e) => this.Close();
            this.CancelButton = this.cmdCancel;
            this.ClientSize = new System.Drawing.Size(516, 359);
            this.Controls.AddRange(new Control[] { this.lstList, this.DataGrid, this.cmdApply, this.cmdCancel });
            this.Name = "sellaTiaRelationData";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Load += new EventHandler(this.sellaTiaRelationData_Load);
        }

        /// <summary>
        /// Lists only the rows of c_data that pass query, e.g. "nazev='Q1' and typ=3".
        /// </summary>
        public void ShowSelectedByQuery(string query)
        {
            // Only stored here; a call made after Load has run leaves the list as it is.
            this.filter = query;
        }

        private void sellaTiaRelationData_Load(object sender, EventArgs e)
        {
            Form f = this;
            unEdCommonMain.UpdateLanguageOfForm(ref f);
            this.rows = unEdCommonMain.unEdService.get_Table("c_data").DataTable.Select(this.filter, "nazev");
            foreach (DataRow row in this.rows)
            {
                // The type is shown as its enumDataType member name; a typ value with no matching
                // member is shown as its number.
                this.lstList.Items.Add(string.Format("{0} ({1})", row["nazev"], (enumDataType)Convert.ToInt32(row["typ"])));
            }
            if (this.rows.Length > 0) this.lstList.SelectedIndex = 0;
        }

        private void lstList_SelectedIndexChanged(object sender, EventArgs e)
        {
            List<List<double>> data_list = null;
            // Clearing the columns also empties the grid, so a failed read leaves it blank.
            this.DataGrid.Columns.Clear();
            DataRow row = this.rows[this.lstList.SelectedIndex];
            if (unEdCommonMain.GetRelationData(row["nazev"].ToString(), (enumDataType)Convert.ToInt32(row["typ"]), ref data_list))
            {
                // Column names start at 0 and headers start at 1, so column "0" is headed "1".
                for (int j = 0; j < data_list.Count; j++) this.DataGrid.Columns.Add(j.ToString(), (j + 1).ToString());
                // The row count comes from the first list, and the other lists are indexed to the
                // same length: two lists of five values give five rows by two columns.
                for (int i = 0; i < data_list[0].Count; i++)
                {
                    // The new row goes before the placeholder row, so its index is i.
                    this.DataGrid.Rows.Add();
                    for (int j = 0; j < data_list.Count; j++) this.DataGrid[j, i].Value = data_list[j][i];
                }
            }
        }

        private void cmdApply_Click(object sender, EventArgs e)
        {
            if (this.lstList.SelectedIndex < 0) return;
            try
            {
                // One list per grid column, in column order, giving the same shape that
                // GetRelationData returned.
                List<List<double>> data_list = new List<List<double>>();
                for (int j = 0; j < this.DataGrid.Columns.Count; j++)
                {
                    data_list.Add(new List<double>());
                    foreach (DataGridViewRow grid_row in this.DataGrid.Rows)
                    {
                        // The placeholder row is skipped; an empty cell has a null Value and
                        // throws, and the catch logs it before anything is stored.
                        if (!grid_row.IsNewRow) data_list[j].Add(Convert.ToDouble(unEdCommonMain.StringToNumber(grid_row.Cells[j].Value.ToString())));
                    }
                }
                DataRow row = this.rows[this.lstList.SelectedIndex];
                // The curve is stored under the selected row's name and type, the same key it was
                // read with.
                unEdCommonMain.SetRelationData(row["nazev"].ToString(), (enumDataType)Convert.ToInt32(row["typ"]), data_list);
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("sellaTiaRelationData:cmdApply_Click", exception, "");
            }
        }
    }
}
