using System;
using System.Windows.Forms;

namespace sellaTia.Common
{
    /// <summary>
    /// Edits the pipe materials of table c_material: the grid shows its DataTable and edits go
    /// straight into its rows, as unEdCrossing does with its table.
    /// </summary>
    public class sellaTiaMaterial : System.Windows.Forms.Form
    {
        internal DataGridView DataGrid;

        public sellaTiaMaterial()
        {
            unEdCommonMain.CreateInstanceOfUnEdService();
            this.DataGrid = new DataGridView();
            this.DataGrid.Dock = DockStyle.Fill;
            this.DataGrid.Name = "DataGrid";
            this.DataGrid.AllowUserToAddRows = false;
            this.DataGrid.AllowUserToDeleteRows = false;
            this.ClientSize = new System.Drawing.Size(600, 360);
            this.Controls.Add(this.DataGrid);
            this.Name = "sellaTiaMaterial";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Load += new EventHandler(this.sellaTiaMaterial_Load);
        }

        private void sellaTiaMaterial_Load(object sender, EventArgs e)
        {
            Form f = this;
            unEdCommonMain.UpdateLanguageOfForm(ref f);
            this.DataGrid.DataSource = unEdCommonMain.unEdService.get_Table("c_material").DataTable;
        }
    }
}
