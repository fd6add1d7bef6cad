/*
 * A pick-list form that a caller fills with one of the List methods, may preselect an item in,
 * shows, and then reads through SelectedIndex or SelectedSellatiaID. Each row has two parts: the
 * shown text in lstList.Items and its id in list_of_ids. Both are added and cleared together, so
 * the same index points at one row in each. OK and a double-click both return DialogResult.OK and
 * hide the form. Cancel returns DialogResult.Cancel as the form's CancelButton.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using sellaTia.TypeLib;

namespace sellaTia.Common
{
    /// <summary>
    /// Pick-list dialog of the plug-ins. Each List method replaces the items; the id of item i is
    /// list_of_ids[i] (the listed text itself, or the file name of a data report pattern).
    /// </summary>
    public class sellaTiaList : System.Windows.Forms.Form
    {
        internal ListBox lstList;
        internal TableLayoutPanel TableLayoutPanel1;
        internal Button cmdOK;
        internal Button cmdCancel;
        /// <summary>
        /// Only AddItem and ClearItems change this list or lstList.Items, which keeps the two the
        /// same length and in the same order.
        /// </summary>
        private List<string> list_of_ids = new List<string>();

        public sellaTiaList()
        {
            InitializeComponent();
            // Runs before any List method, since they all reach unEdCommonMain.unEdService or
            // other unEdCommonMain members.
            unEdCommonMain.CreateInstanceOfUnEdService();
        }

        private void InitializeComponent()
        {
            this.lstList = new ListBox();
            this.TableLayoutPanel1 = new TableLayoutPanel();
            this.cmdOK = new Button();
            this.cmdCancel = new Button();
            this.TableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            this.TableLayoutPanel1.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.TableLayoutPanel1.ColumnCount = 2;
            this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.TableLayoutPanel1.Controls.Add(this.cmdOK, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.cmdCancel, 1, 0);
            this.TableLayoutPanel1.Location = new System.Drawing.Point(129, 322);
            this.TableLayoutPanel1.RowCount = 1;
            this.TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 50F));
            this.TableLayoutPanel1.Size = new System.Drawing.Size(146, 29);
            this.cmdOK.Anchor = AnchorStyles.None;
            this.cmdOK.Size = new System.Drawing.Size(67, 23);
            this.cmdOK.Text = "OK";
            this.cmdOK.Click += new EventHandler(this.cmdOK_Click);
            this.cmdCancel.Anchor = AnchorStyles.None;
            this.cmdCancel.DialogResult = DialogResult.Cancel;
            this.cmdCancel.Size = new System.Drawing.Size(67, 23);
            this.cmdCancel.Text = "Cancel";
            this.lstList.Location = new System.Drawing.Point(12, 12);
            this.lstList.Size = new System.Drawing.Size(263, 302);
            this.lstList.DoubleClick += new EventHandler(this.cmdOK_Click);
            this.AcceptButton = this.cmdOK;
            this.CancelButton = this.cmdCancel;
            this.ClientSize = new System.Drawing.Size(287, 363);
            this.Controls.Add(this.lstList);
            this.Controls.Add(this.TableLayoutPanel1);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "sellaTiaList";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.TableLayoutPanel1.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        private void cmdOK_Click(object sender, EventArgs e)
        {
            // Hidden, not closed, so the caller still reads the selection.
            this.DialogResult = DialogResult.OK;
            this.Hide();
        }

        public int SelectedIndex
        {
            get { return lstList.SelectedIndex; }
        }

        /// <summary>
        /// The id of the selected item, or an empty string when none is selected.
        /// </summary>
        public string SelectedSellatiaID
        {
            // A SelectedIndex of -1 means nothing is selected; any other value indexes list_of_ids
            // directly, which relies on the two lists staying in step.
            get { return (lstList.SelectedIndex > -1) ? list_of_ids[lstList.SelectedIndex] : string.Empty; }
        }

        private void AddItem(string text, string id)
        {
            lstList.Items.Add(text);
            list_of_ids.Add(id);
        }

        private void ClearItems()
        {
            lstList.Items.Clear();
            list_of_ids.Clear();
        }

        /// <summary>
        /// Lists column_name of the rows of table_name that pass filter, in the order of sort.
        /// </summary>
        public void ListAllFeatures(string table_name, string column_name, string filter = null, string sort = null)
        {
            try
            {
                ClearItems();
                IFeatureTable table = unEdCommonMain.unEdService.get_Table(table_name);
                // An unknown table name leaves the list empty instead of raising an error.
                if (table == null) { return; }
                foreach (DataRow row in table.DataTable.Select(filter, sort))
                {
                    // The id is the listed text, so SelectedSellatiaID returns the column value
                    // itself.
                    AddItem(row[column_name].ToString(), row[column_name].ToString());
                }
            }
            catch (Exception exception)
            {
                // The list is cleared first, so after an error it holds only the rows added before
                // the failure.
                unEdCommonMain.GlobalWriteError("sellaTiaList:ListAllFeatures", exception, table_name);
            }
        }

        /// <summary>
        /// Lists the feature tables of feature_type: only the system tables, or all of them.
        /// </summary>
        public void ListAllTableNames(bool only_system_tables, enumFeatureType feature_type)
        {
            ClearItems();
            // Unlike ListAllFeatures, this method has no try block, so exceptions reach the
            // caller.
            List<string> table_names = only_system_tables ? unEdCommonMain.unEdService.GetListOfSystemFeatureTableNames() : unEdCommonMain.unEdService.GetListOfFeatureTableNames();
            if (table_names == null) { return; }
            foreach (string table_name in table_names)
            {
                if (unEdCommonMain.unEdService.get_Table(table_name).FeatureType == feature_type)
                {
                    AddItem(table_name, table_name);
                }
            }
        }

        /// <summary>
        /// Lists the data report patterns; when there is none, one item with an empty id lets the
        /// caller open an XML file instead.
        /// </summary>
        public void ListDataReports()
        {
            ClearItems();
            List<string> file_names = null, pattern_names = null;
            unEdCommonMain.GetListOfDataReportPatterns(ref file_names, ref pattern_names);
            // file_names and pattern_names are read as parallel lists: row i shows
            // pattern_names[i] and stores file_names[i] as its id.
            for (int i = 0; i < file_names.Count; i++)
            {
                AddItem(pattern_names[i], file_names[i]);
            }
            if (list_of_ids.Count == 0)
            {
                // The empty id gives the same SelectedSellatiaID result as having no selection, so
                // callers must tell them apart by SelectedIndex.
                AddItem(unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.open_1_title"), string.Empty);
            }
        }

        public void ListData_ListOfString(List<string> list_of_data)
        {
            ClearItems();
            foreach (string data in list_of_data)
            {
                // A string that appears twice gets two rows, and SetSelectedByListedText or
                // SetSelectedBySellaTiaId then selects only the first one.
                AddItem(data, data);
            }
        }

        public void ListData_SellaTiaIDsOfListOfFeatures(List<IFeature> list_of_features)
        {
            ClearItems();
            foreach (IFeature feature in list_of_features)
            {
                AddItem(feature.sellaTiaID, feature.sellaTiaID);
            }
        }

        public void SetSelectedByListedText(string text)
        {
            // IndexOf returns -1 for text not in the list, and a SelectedIndex of -1 clears the
            // selection.
            lstList.SelectedIndex = lstList.Items.IndexOf(text);
        }

        public void SetSelectedBySellaTiaId(string id)
        {
            // This differs from selecting by text only for data reports, where the shown pattern
            // name and the stored file name are not the same.
            lstList.SelectedIndex = list_of_ids.IndexOf(id);
        }
    }
}
