using System;
using System.Data;
using System.Windows.Forms;
using System.Collections.Generic;
using sellaTia.TypeLib;

namespace sellaTia.Common
{
    /// <summary>
    /// Formul√°r pro p≈ôejmenov√°v√°n√≠ vybran√©ho prvku grafu
    /// </summary>
    public partial class unedRename : Form
    {
        private List<IFeature> lstFeatures;
        private List<string> lstOldNames;

        #region Constructor
        public unedRename()
        {
            InitializeComponent();
        }
        #endregion

        #region Form Events

        /// <summary>
        /// UpdateLanguage
        /// </summary>
        private void unedObvebexRename_Load(object sender, EventArgs e)
        {
            //UpdateLanguage
            Form frm = this;
            unEdCommonMain.UpdateLanguageOfForm(ref frm);

            //Fill cboBody
            this.cbBody.Items.Clear();
            cbBody.Items.Add(unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.number")); //0
            cbBody.Items.Add("OBJECTID"); //1
            cbBody.SelectedIndex = 0;

            // UpdateBody does nothing while no features are set, so the two default items added
            // here stay until the features property is assigned.
            UpdateBody();

            tbStart.Text = "X_";
            tbEnd.Text = "_Y";
        } //End unedObvebexRename_Load

        private void bOK_Click(object sender, EventArgs e)
        {
            // Without features, OK still returns OK but renames nothing and leaves the old-name
            // list unchanged.
            if (this.lstFeatures != null)
            {
                this.RenameFeatures();
            }

            DialogResult = System.Windows.Forms.DialogResult.OK;

            // The form is hidden, not closed, so the caller can still read ListofOldNames after
            // ShowDialog returns.
            Hide();
        } //End bOK_Click

        //''''''''''''''''''''''''''''''''
        //Cancel
        //''''''''''''''''''''''''''''''''
        private void bCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Hide();
        } //End bCancel_Click

        //''''''''''''''''''''''''
        //Start
        //''''''''''''''''''''''''
        private void tbStart_TextChanged(object sender, EventArgs e)
        {
            //''''''''''''''''''
            //ShowForm
            //''''''''''''''''''
            ShowNameForm();
        } //End tbStart_TextChanged

        //''''''''''''''''''''''''
        //End
        //''''''''''''''''''''''''
        private void tbEnd_TextChanged(object sender, EventArgs e)
        {
            //''''''''''''''''''
            //ShowForm
            //''''''''''''''''''
            ShowNameForm();
        } //tbEnd_TextChanged

        //''''''''''''''''''''
        //cbBody
        //''''''''''''''''''''
        private void cbBody_SelectedIndexChanged(object sender, EventArgs e)
        {
            //''''''''''''''''
            //ShowForm
            //''''''''''''''''
            ShowNameForm();
        } //End cboBody_SelectedIndexChanged

        //''''''''''''''''''''
        //StartBody
        //''''''''''''''''''''
        private void nudBodyStart_ValueChanged(object sender, EventArgs e)
        {
            //''''''''''''''''''
            //ShowForm
            //''''''''''''''''''
            this.ShowNameForm();
        } //End nudBodyStart_ValueChanged



        //''''''''''''''''''''
        //WidthBody
        //''''''''''''''''''''
        private void nudBodyWidth_ValueChanged(object sender, EventArgs e)
        {
            //''''''''''''''''
            //ShowForm
            //''''''''''''''''
            ShowNameForm();
        } //End nudBodyWidth_ValueChanged 
        #endregion

        #region Properties

        /// <summary>
        /// Nastavit p≈ôejmenov√°van√° data
        /// </summary>
        public List<IFeature> ListofFeaturesToRename
        {
            get
            {
                return this.lstFeatures;
            } //End Get
            set
            {
                this.lstFeatures = value;
                if (lstFeatures != null)
                {
                    // Both combos are rebuilt only for a non-null list; assigning null keeps the
                    // previous items.
                    FillSortBy();
                    UpdateBody();
                }
            } //End Set
        } //End ListofFeaturesToRename

        /// <summary>
        /// Star√© n√°zvy objektu-ji≈æ nezobrazuju atribut v n√°zvu
        /// </summary>
        public List<string> ListofOldNames
        {
            get
            {
                // This is null until the first rename that runs with at least one feature.
                return this.lstOldNames;
            } //End Get
        } //End ListofOldNames


        #endregion

        #region Private procedures
        /// <summary>
        /// Show information about new attributes
        /// </summary>
        private void ShowNameForm()
        {
            // The preview always formats the start value itself, even when an attribute is chosen
            // as the body.
            string start_format = this.tbStart.Text;
            string end_format = this.tbEnd.Text;
            int body_index = this.cbBody.SelectedIndex;
            // The up-down limits keep these conversions in range: the start value is 0 to
            // 1,000,000 and the width is 0 to 10.
            int body_start = Convert.ToInt32(this.nudBodyStart.Value);
            int body_width = Convert.ToInt32(this.nudBodyWidth.Value);

            //Create namething
            this.lblExmaple.Text = unEdCommonMain.GetFormatedStringByAttributes(body_start, body_width, start_format, end_format);
        } //End ShowNameForm

        /// <summary>
        /// Fill Sort By ComboBox by attribute table columns
        /// Only for attributes these can be used for sorting (numeric)
        /// </summary>
        private void FillSortBy()
        {
            //There is record in lstFeatures
            if (lstFeatures != null && lstFeatures.Count > 0)
            {
                //1.Clear combobox object
                cbSort.Items.Clear();

                //2.Create list of acceptable column names
                var table = lstFeatures[0].Parent.DataTable;
                var cols = lstFeatures[0].Parent.ColumnNames;
                for (int i = 0, loopTo = cols.Length; i < loopTo; i++)
                {
                    // A column is offered for sorting when its type is any integer, floating or
                    // decimal type.
                    TypeCode column_type_code = Type.GetTypeCode(table.Columns[cols[i]].DataType);
                    bool is_column_numeric = column_type_code == TypeCode.Int16 || column_type_code == TypeCode.UInt16 || column_type_code == TypeCode.Int32 || column_type_code == TypeCode.UInt32 ||
                        column_type_code == TypeCode.Int64 || column_type_code == TypeCode.UInt64 || column_type_code == TypeCode.Single || column_type_code == TypeCode.Double || column_type_code == TypeCode.Decimal;

                    if(is_column_numeric)
                    {
                        cbSort.Items.Add(cols[i]);
                    }
                }
                
                //3.Set Default Index
                if (cbSort.Items.Count > 0)
                {
                    cbSort.SelectedIndex = 0;
                }
            }
        }//End FillSortBy 

        /// <summary>
        /// Update Combobox for body
        /// </summary>
        private void UpdateBody()
        {
            //There is record in lstFeatures
            if (lstFeatures != null && lstFeatures.Count > 0)
            {
                // The items are rebuilt from the first feature's parent table, so every feature in
                // the list is assumed to share that table's columns.
                this.cbBody.Items.Clear();
                this.cbBody.Items.Add(unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.number")); //0

                System.Data.DataTable count_table = null;
                count_table = this.lstFeatures[0].Parent.DataTable;
                string[] arr = this.lstFeatures[0].Parent.ColumnNames;

                for (int i = 0, loopTo = arr.Length; i < loopTo; i++)
                {
                    TypeCode column_type_code = Type.GetTypeCode(count_table.Columns[arr[i]].DataType);
                    // The body list offers integer columns only, because the value goes through
                    // Convert.ToInt32. The sort list also accepts floating and decimal columns.
                    bool is_column_numeric = column_type_code == TypeCode.Int16 || column_type_code == TypeCode.UInt16 || column_type_code == TypeCode.Int32 ||
                        column_type_code == TypeCode.UInt32 || column_type_code == TypeCode.Int64 || column_type_code == TypeCode.UInt64;
                    if (is_column_numeric)
                    {
                        this.cbBody.Items.Add(arr[i]);
                    }
                }
                
                // Index 0 is always the running counter, so each refill resets the body choice to
                // the counter.
                this.cbBody.SelectedIndex = 0;
            }
        } //End UpdateBody

        /// <summary>
        /// Rename Features
        /// </summary>
        private void RenameFeatures()
        {
            //ListofFeaturesToRename can not be black
            if (lstFeatures != null && lstFeatures.Count > 0)
            {
                string status = unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.status_renaming");
                unEdCommonMain.unEdService.StatusValue(status);
                unEdCommonMain.unEdService.StartProgress();
                string start_format = this.tbStart.Text;
                string end_format = this.tbEnd.Text;
                int body_index = this.cbBody.SelectedIndex;
                int body_start = Convert.ToInt32(this.nudBodyStart.Value);
                int body_width = Convert.ToInt32(this.nudBodyWidth.Value);

                if (this.lstOldNames == null)
                {
                    this.lstOldNames = new List<string>();
                }

                // Old names from any earlier rename are discarded, so the list holds only the
                // latest run.
                this.lstOldNames.Clear();

                string newID = string.Empty;
                int currentBody = 0;

                //Sort data by - 26.01.2026=========================================
                if (chkbSort.Checked == true) 
                {
                    string sort_by_field = cbSort.Text;

                    // Sorting reorders the caller's own list in place, so the counter and the
                    // old-name list both follow the sorted order rather than the order the list
                    // was passed in.
                    this.lstFeatures.Sort(
                       delegate (IFeature f1, IFeature f2)
                       {
                           // A feature with a null sort value gets double.MaxValue, so it sorts
                           // after every feature that has a value.
                           double value1 = double.MaxValue;
                           if (!f1.DataRow.IsNull(sort_by_field))
                               value1 = Convert.ToDouble(f1.DataRow[sort_by_field]);

                           double value2 = double.MaxValue;
                           if (!f2.DataRow.IsNull(sort_by_field))
                               value2 = Convert.ToDouble(f2.DataRow[sort_by_field]);

                           return value1.CompareTo(value2);
                       }
                       );
                }
                //==================================================================

                for (int i = 0, loopTo = lstFeatures.Count; i < loopTo; i++)
                {
                    if (body_index == 0)
                    {
                        // With the running counter, the number is the start value plus the
                        // feature's position. For example, a start value of 5 gives 5, 6, 7 for
                        // the first three features.
                        currentBody = body_start + i;
                    }
                    else if (body_index > 0)
                    {
                        // The attribute column is looked up by the combo's text, and the offset is
                        // added to its value. For example, an attribute value of 12 with an offset
                        // of 100 gives 112. A feature without a value in the column keeps its name.
                        if (this.lstFeatures[i].DataRow.IsNull(cbBody.Text))
                        {
                            this.lstOldNames.Add(this.lstFeatures[i].sellaTiaID);
                            continue;
                        }
                        currentBody = Convert.ToInt32(this.lstFeatures[i].DataRow[cbBody.Text]);
                        currentBody = currentBody + body_start;
                    }

                    //Create ID
                    newID = unEdCommonMain.GetFormatedStringByAttributes(currentBody, body_width, start_format, end_format);
                    //Add old ID
                    this.lstOldNames.Add(this.lstFeatures[i].sellaTiaID);
                    //Asign new ID
                    this.lstFeatures[i].sellaTiaID = newID;
                    //If ID is duplicite add value
                    if (!this.lstFeatures[i].sellaTiaID.Equals(newID))
                    {
                        // This runs only when the sellaTiaID setter did not keep the assigned value;
                        // the feature's value in the chosen body column is then appended after an
                        // underscore.
                        newID = newID + "_" + this.lstFeatures[i].DataRow[cbBody.Text].ToString();
                        this.lstFeatures[i].sellaTiaID = newID;
                    }
                }

                unEdCommonMain.unEdService.EndProgress();
                status = unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.status_renaming_completed");
                unEdCommonMain.unEdService.StatusValue(status);
            }
        } //End RenameFeatures
        #endregion
    }
}
