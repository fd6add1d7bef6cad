/*
 * Lists the profiles of c_profil_nazev sorted by name and loads the selected one into the name
 * box, the description box and an x/y grid through GetProfileParameters. Apply reads the grid back
 * into two parallel coordinate lists, stores them through SetProfileParameters, renames matching
 * pipe rows in k_usek and then rebuilds the list. The array rows is kept in the same order as the
 * list items, so a list index always points at its own data row. The profile's width and height
 * are kept in fields between selecting it and applying it.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

namespace sellaTia.Common
{
    /// <summary>
    /// Edits the profiles of table c_profil_nazev: name, description and the outline (x, y) of the
    /// selected profile, read by GetProfileParameters and stored as a polygon by
    /// SetProfileParameters, which also writes its width and height; a renamed profile's pipes follow it.
    /// </summary>
    public class sellaTiaProfileData : System.Windows.Forms.Form
    {
        internal ListBox lstList;
        internal TextBox tbName;
        internal TextBox tbDescription;
        internal DataGridView DataGrid;
        internal Button cmdApply;
        internal Button cmdCancel;
        /// <summary>
        /// Filled by PrepareDialogForDisplaying in the same name order as lstList.Items, so
        /// lstList.SelectedIndex indexes it directly; it stays empty until Load.
        /// </summary>
        private DataRow[] rows = new DataRow[0];
        /// <summary>
        /// Read on selection and passed back by ref on Apply, so the stored width and height come
        /// from the last profile that was read.
        /// </summary>
        private double width, height;

        public sellaTiaProfileData()
        {
            unEdCommonMain.CreateInstanceOfUnEdService();
            this.lstList = new ListBox();
            this.tbName = new TextBox();
            this.tbDescription = new TextBox();
            this.DataGrid = new DataGridView();
            this.cmdApply = new Button();
            this.cmdCancel = new Button();
            this.lstList.SetBounds(12, 12, 180, 300);
            this.lstList.Name = "lstList";
            this.lstList.SelectedIndexChanged += new EventHandler(this.lstList_SelectedIndexChanged);
            this.tbName.SetBounds(204, 12, 300, 20);
            this.tbName.Name = "tbName";
            this.tbDescription.SetBounds(204, 38, 300, 20);
            this.tbDescription.Name = "tbDescription";
            this.DataGrid.SetBounds(204, 64, 300, 248);
            this.DataGrid.Name = "DataGrid";
            this.DataGrid.Columns.Add("x", "x");
            this.DataGrid.Columns.Add("y", "y");
            this.cmdApply.SetBounds(356, 324, 70, 23);
            this.cmdApply.Name = "cmdApply";
            this.cmdApply.Click += new EventHandler(this.cmdApply_Click);
            this.cmdCancel.SetBounds(434, 324, 70, 23);
            this.cmdCancel.Name = "cmdCancel";
            this.cmdCancel.DialogResult = DialogResult.Cancel;
            this.cmdCancel.Click += (sender, e) => this.Close();
            this.CancelButton = this.cmdCancel;
            this.ClientSize = new System.Drawing.Size(516, 359);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.Controls.AddRange(new Control[] { this.lstList, this.tbName, this.tbDescription, this.DataGrid, this.cmdApply, this.cmdCancel });
            this.Name = "sellaTiaProfileData";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Load += new EventHandler(this.sellaTiaProfileData_Load);
        }

        private void sellaTiaProfileData_Load(object sender, EventArgs e)
        {
            Form f = this;
            unEdCommonMain.UpdateLanguageOfForm(ref f);
            this.PrepareDialogForDisplaying();
            // Setting the index raises SelectedIndexChanged, which fills the fields for the first
            // profile; with no rows, the fields stay empty.
            if (this.rows.Length > 0) this.lstList.SelectedIndex = 0;
        }

        private void PrepareDialogForDisplaying()
        {
            this.lstList.Items.Clear();
            DataTable table = unEdCommonMain.unEdService.get_Table("c_profil_nazev").DataTable;
            // A profile that an import added has no OBJECTID, by which the dialogue reads and stores
            // a profile: it gets the next one, as a row the host adds does.
            foreach (DataRow row in table.Select("OBJECTID IS NULL"))
            {
                object max_id = table.Compute("MAX(OBJECTID)", "");
                // MAX is computed again for each row, so every new id counts toward the next one:
                // with a highest id of 7, two rows without ids get 8 and 9; an empty column gives
                // 0 + 1 = 1.
                row["OBJECTID"] = (max_id is DBNull ? 0 : Convert.ToInt32(max_id)) + 1;
            }
            // The empty filter selects every row, so the list shows all profiles sorted by nazev.
            this.rows = table.Select("", "nazev");
            foreach (DataRow row in this.rows) this.lstList.Items.Add(row["nazev"].ToString());
        }

        private void lstList_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Clearing the list in PrepareDialogForDisplaying can raise this event with index -1,
            // and this check returns before any row is read.
            if (this.lstList.SelectedIndex < 0) return;
            string name = string.Empty, description = string.Empty;
            enumWKBGeometry wkbType = enumWKBGeometry.WKBNotSet;
            double[] x = new double[0], y = new double[0];
            // Both values are reset before the read, so a value the call leaves unset is
            // NULL_VALUE and not the previous profile's value.
            this.width = this.height = unEdCommonMain.NULL_VALUE;
            unEdCommonMain.GetProfileParameters(Convert.ToInt32(this.rows[this.lstList.SelectedIndex]["OBJECTID"]), ref name, ref description, ref this.width, ref this.height, ref wkbType, ref x, ref y);
            this.tbName.Text = name;
            this.tbDescription.Text = description;
            this.DataGrid.Rows.Clear();
            for (int i = 0; i < x.Length; i++) this.DataGrid.Rows.Add(x[i], y[i]);
        }

        private void cmdApply_Click(object sender, EventArgs e)
        {
            int index = this.lstList.SelectedIndex;
            if (index < 0) return;
            try
            {
                List<double> x = new List<double>(), y = new List<double>();
                foreach (DataGridViewRow grid_row in this.DataGrid.Rows)
                {
                    // The grid still allows adding rows, and its blank placeholder row at the end
                    // is skipped here.
                    if (grid_row.IsNewRow) continue;
                    // A cell left empty has a null Value, so this throws; the catch logs the error
                    // before anything is stored.
                    x.Add(Convert.ToDouble(unEdCommonMain.StringToNumber(grid_row.Cells[0].Value.ToString())));
                    y.Add(Convert.ToDouble(unEdCommonMain.StringToNumber(grid_row.Cells[1].Value.ToString())));
                }
                // old_name is filled by SetProfileParameters, and the reselect below uses the
                // value of name after the call.
                string name = this.tbName.Text.Trim(), old_name = string.Empty;
                unEdCommonMain.SetProfileParameters(this.rows[index]["OBJECTID"].ToString(), ref name, this.tbDescription.Text.Trim(), enumWKBGeometry.WKBPolygon, x.ToArray(), y.ToArray(), ref old_name, ref this.width, ref this.height);
                // The pipes that name the old profile name the new one, as the trench editor does for its pattern.
                sellaTia.TypeLib.IFeatureTable pipes = unEdCommonMain.unEdService.get_Table("k_usek");
                // Pipes are renamed only when there was a previous name and it differs by an
                // exact, case-sensitive comparison; a table without that column is left alone.
                if (pipes != null && pipes.DataTable.Columns.Contains("c_profil_nazev") && old_name.Length > 0 && !string.Equals(old_name, name))
                    foreach (DataRow pipe in pipes.DataTable.Rows)
                        if (string.Equals(pipe["c_profil_nazev"].ToString(), old_name)) pipe["c_profil_nazev"] = name;
                // The list is sorted by name, so the renamed profile is found again by its name.
                this.PrepareDialogForDisplaying();
                // IndexOf returns -1 when the name is not in the rebuilt list, which leaves
                // nothing selected; with duplicate names, the first one is selected.
                this.lstList.SelectedIndex = this.lstList.Items.IndexOf(name);
            }
            catch (Exception exception)
            {
                // The error is logged and the dialog stays open with its current contents.
                unEdCommonMain.GlobalWriteError("sellaTiaProfileData:cmdApply_Click", exception, "");
            }
        }
    }
}
