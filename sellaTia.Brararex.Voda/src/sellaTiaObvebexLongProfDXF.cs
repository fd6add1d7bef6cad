/*
 * Shows a fixed-size dialog that collects the options for exporting a long profile to DXF: an XML
 * template, whether to split the profile into parts of a maximum length, and whether to take
 * terrain breaks from the DMT. On Load, the form translates its texts, matches the length fields
 * to the split checkbox and fills the template list. Apply checks the length only when splitting
 * is on, then sets OK and hides the form. Cancel sets Cancel and hides it. The caller then reads
 * the internal properties, which read the controls' current state.
 */
using System;
using System.IO;
using System.Xml;
using System.Linq;
using System.Windows.Forms;
using sellaTia;
using System.Collections.Generic;

namespace sellaTia.Brararex.Voda
{
    public class sellaTiaObvebexLongProfDXF : System.Windows.Forms.Form
    {
        #region DECLARATION

        /// <summary>
        /// Full paths of the accepted templates, parallel to the items in cbDXFPattern. It is
        /// rebuilt by FillComboItems, so it stays null until the form has loaded.
        /// </summary>
        private List<String> m_ListOfLPFormatFileNames;

        #endregion VARIABLES

        #region WINDOWS FORM DESIGNER
        /// <summary>
        /// Only the controls are built here. Templates are listed in the Load handler, so
        /// DXFFormatFileName returns an empty name if it is read before the form is shown.
        /// </summary>
        public sellaTiaObvebexLongProfDXF()
        {
            InitializeComponent();
        }

        //Form overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
        {
            // InitializeComponent never assigns components, so the null check keeps Dispose from
            // throwing.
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
        internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel2;
        internal System.Windows.Forms.Button btnDXFApply;
        internal System.Windows.Forms.Button btnDXFCancel;
        internal System.Windows.Forms.CheckBox chbDXFTerrainBreaks;
        internal System.Windows.Forms.TextBox txtDXFMaxLength;
        internal System.Windows.Forms.Label lblDXFMaxLength;
        internal System.Windows.Forms.CheckBox chbDXFCutLongProf;
        internal System.Windows.Forms.ComboBox cbDXFPattern;
        internal System.Windows.Forms.Label lblDXFPattern;

        /// <summary>
        /// The length box starts disabled with the text "250". The dropdown is a DropDownList, so
        /// only listed templates can be chosen, which keeps SelectedIndex valid against the file
        /// list.
        /// </summary>
        void InitializeComponent()
        {
            TableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
            btnDXFApply = new System.Windows.Forms.Button();
            btnDXFCancel = new System.Windows.Forms.Button();
            chbDXFTerrainBreaks = new System.Windows.Forms.CheckBox();
            txtDXFMaxLength = new System.Windows.Forms.TextBox();
            lblDXFMaxLength = new System.Windows.Forms.Label();
            chbDXFCutLongProf = new System.Windows.Forms.CheckBox();
            cbDXFPattern = new System.Windows.Forms.ComboBox();
            lblDXFPattern = new System.Windows.Forms.Label();
            TableLayoutPanel2.SuspendLayout();
            this.SuspendLayout();
            // 
            // TableLayoutPanel2
            // 
            TableLayoutPanel2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            TableLayoutPanel2.ColumnCount = 2;
            TableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0f));
            TableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0f));
            TableLayoutPanel2.Controls.Add(btnDXFApply, 0, 0);
            TableLayoutPanel2.Controls.Add(btnDXFCancel, 1, 0);
            TableLayoutPanel2.Location = new System.Drawing.Point(182, 115);
            TableLayoutPanel2.Name = "TableLayoutPanel2";
            TableLayoutPanel2.RowCount = 1;
            TableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0f));
            TableLayoutPanel2.Size = new System.Drawing.Size(146, 29);
            TableLayoutPanel2.TabIndex = 21;
            // 
            // btnDXFApply
            // 
            btnDXFApply.Anchor = System.Windows.Forms.AnchorStyles.None;
            btnDXFApply.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            btnDXFApply.Location = new System.Drawing.Point(3, 3);
            btnDXFApply.Name = "btnDXFApply";
            btnDXFApply.Size = new System.Drawing.Size(67, 23);
            btnDXFApply.TabIndex = 0;
            btnDXFApply.Text = "Použít";
            btnDXFApply.Click += new System.EventHandler(btnDXFApply_Click);
            // 
            // btnDXFCancel
            // 
            btnDXFCancel.Anchor = System.Windows.Forms.AnchorStyles.None;
            btnDXFCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            btnDXFCancel.Location = new System.Drawing.Point(76, 3);
            btnDXFCancel.Name = "btnDXFCancel";
            btnDXFCancel.Size = new System.Drawing.Size(67, 23);
            btnDXFCancel.TabIndex = 1;
            btnDXFCancel.Text = "Zavřít";
            btnDXFCancel.Click += new System.EventHandler(btnDXFCancel_Click);
            // 
            // chbDXFTerrainBreaks
            // 
            chbDXFTerrainBreaks.AutoSize = true;
            chbDXFTerrainBreaks.Location = new System.Drawing.Point(12, 84);
            chbDXFTerrainBreaks.Name = "chbDXFTerrainBreaks";
            chbDXFTerrainBreaks.Size = new System.Drawing.Size(153, 17);
            chbDXFTerrainBreaks.TabIndex = 20;
            chbDXFTerrainBreaks.Text = "Převzít lomy terénu z DMT";
            chbDXFTerrainBreaks.UseVisualStyleBackColor = true;
            // 
            // txtDXFMaxLength
            // 
            txtDXFMaxLength.Enabled = false;
            txtDXFMaxLength.Location = new System.Drawing.Point(264, 56);
            txtDXFMaxLength.Name = "txtDXFMaxLength";
            txtDXFMaxLength.Size = new System.Drawing.Size(62, 20);
            txtDXFMaxLength.TabIndex = 19;
            txtDXFMaxLength.Text = "250";
            // 
            // lblDXFMaxLength
            // 
            lblDXFMaxLength.AutoSize = true;
            lblDXFMaxLength.Enabled = false;
            lblDXFMaxLength.Location = new System.Drawing.Point(12, 59);
            lblDXFMaxLength.Name = "lblDXFMaxLength";
            lblDXFMaxLength.Size = new System.Drawing.Size(213, 13);
            lblDXFMaxLength.TabIndex = 18;
            lblDXFMaxLength.Text = "Maximální délka části podélného profilu [m]:";
            // 
            // chbDXFCutLongProf
            // 
            chbDXFCutLongProf.AutoSize = true;
            chbDXFCutLongProf.Location = new System.Drawing.Point(12, 39);
            chbDXFCutLongProf.Name = "chbDXFCutLongProf";
            chbDXFCutLongProf.Size = new System.Drawing.Size(169, 17);
            chbDXFCutLongProf.TabIndex = 17;
            chbDXFCutLongProf.Text = "Rozdělit podélný profil na části";
            chbDXFCutLongProf.UseVisualStyleBackColor = true;
            chbDXFCutLongProf.CheckedChanged += new System.EventHandler(chbDXFCutLongProf_CheckedChanged);
            // 
            // cbDXFPattern
            // 
            cbDXFPattern.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            cbDXFPattern.FormattingEnabled = true;
            cbDXFPattern.Location = new System.Drawing.Point(110, 12);
            cbDXFPattern.Name = "cbDXFPattern";
            cbDXFPattern.Size = new System.Drawing.Size(216, 21);
            cbDXFPattern.TabIndex = 16;
            // 
            // lblDXFPattern
            // 
            lblDXFPattern.AutoSize = true;
            lblDXFPattern.Location = new System.Drawing.Point(12, 15);
            lblDXFPattern.Name = "lblDXFPattern";
            lblDXFPattern.Size = new System.Drawing.Size(81, 13);
            lblDXFPattern.TabIndex = 15;
            lblDXFPattern.Text = "Použít šablonu:";
            // 
            // sellaTiaObvebexLongProfDXF
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6.0f, 13.0f);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(340, 156);
            this.Controls.Add(TableLayoutPanel2);
            this.Controls.Add(chbDXFTerrainBreaks);
            this.Controls.Add(txtDXFMaxLength);
            this.Controls.Add(lblDXFMaxLength);
            this.Controls.Add(chbDXFCutLongProf);
            this.Controls.Add(cbDXFPattern);
            this.Controls.Add(lblDXFPattern);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "sellaTiaObvebexLongProfDXF";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Export do DXF";
            this.Load += new System.EventHandler(sellaTiaObvebexLongProfDXF_Load);
            TableLayoutPanel2.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion Windows Form Designer

        #region EVENT HANDLERS

        private void sellaTiaObvebexLongProfDXF_Load(object sender, System.EventArgs e)
        {
            unEdObvebexMain.UpdateLanguageOfForm(this);
            // CheckedChanged does not fire for the initial state, so the enabled state is synced
            // here.
            lblDXFMaxLength.Enabled = chbDXFCutLongProf.Checked;
            txtDXFMaxLength.Enabled = chbDXFCutLongProf.Checked;
            FillComboItems();
        }
        private void btnDXFApply_Click(object sender, EventArgs e)
        {
            // The length is parsed only when splitting is checked. If parsing fails, focus goes
            // back to the box and the dialog stays open with its DialogResult unchanged, so
            // MaxLengthOfLongSectionPart will not throw on that text afterwards.
            if (chbDXFCutLongProf.Checked && !Int32.TryParse(unEdObvebexMain.StringToNumber(txtDXFMaxLength.Text), out Int32 max_length))
            {
                txtDXFMaxLength.Focus();
                return;
            }
            this.DialogResult = DialogResult.OK;
            // Hide keeps the form and its controls alive, so the caller can read the properties
            // after the dialog returns.
            this.Hide();
        }
        private void btnDXFCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Hide();
        }
        /// <summary>
        /// Keeps the label and the box enabled only while splitting is checked. Their text is kept
        /// when they are disabled.
        /// </summary>
        private void chbDXFCutLongProf_CheckedChanged(object sender, System.EventArgs e)
        {
            lblDXFMaxLength.Enabled = chbDXFCutLongProf.Checked;
            txtDXFMaxLength.Enabled = chbDXFCutLongProf.Checked;
        }

        #endregion EVENT HANDLERS

        #region PROPERTIES
        /// <summary>
        /// The file list and the combo items are filled in the same order, so the selected index
        /// picks the matching file. With no template listed, the empty name makes the long profile
        /// use its own default format.
        /// </summary>
        internal String DXFFormatFileName => (m_ListOfLPFormatFileNames == null || cbDXFPattern.SelectedIndex < 0) ? String.Empty : m_ListOfLPFormatFileNames[cbDXFPattern.SelectedIndex];
        internal Boolean CutLongSectionIntoParts => chbDXFCutLongProf.Checked;
        internal Int32 MaxLengthOfLongSectionPart
        {
            get
            {
                if (chbDXFCutLongProf.Checked)
                {
                    // The text goes through StringToNumber before Int32.Parse, which throws if the
                    // result is not a whole number.
                    return Int32.Parse(unEdObvebexMain.StringToNumber(txtDXFMaxLength.Text));
                }
                else
                {
                    // -1 signals that the profile is not split.
                    return -1;
                }
            }
        }
        internal Boolean GetTerrainBreaks => chbDXFTerrainBreaks.Checked;

        #endregion PROPERTIES

        #region HELP METHODS

        /// <summary>
        /// Collects candidate paths (the default file first, then every file in the LongProf
        /// folder) and lists only those that parse as water long-profile XML with a format element.
        /// For example, a valid default file plus a LongProf folder holding one valid template and
        /// one text file gives two combo items at indexes 0 and 1, with index 0 preselected.
        /// </summary>
        private void FillComboItems()
        {
            List<String> fileLPFormatFullName = new List<String>();
            // The default template goes first, so when it is valid it takes index 0 and is
            // preselected below.
            fileLPFormatFullName.Add(Path.Combine(unEdObvebexMain.unEdService.GetDirectoryName_SpecialFolderApplicationData(), "sellaTiaLongProfileVoda.xml"));
            String dirCommon = Path.Combine(unEdObvebexMain.unEdService.GetDirectoryName_SpecialFolderMyDocuments(), "LongProf");
            if (Directory.Exists(dirCommon))
            {
                // GetFiles returns files of any extension from the top folder only. Subfolders are
                // not searched, and non-template files are filtered out later by their XML root.
                String[] fileLPFormatCommon = Directory.GetFiles(dirCommon);
                if ((fileLPFormatCommon != null) && (fileLPFormatCommon.Length > 0))
                {
                    foreach (String item in fileLPFormatCommon)
                    {
                        fileLPFormatFullName.Add(item);
                    }
                }
            }
            // The list stays null until the first accepted template, so it is null when none is
            // found.
            m_ListOfLPFormatFileNames = null;
            // Resetting the list and clearing the items together means a repeated call rebuilds
            // both from scratch instead of appending duplicates.
            cbDXFPattern.Items.Clear();
            XmlDocument xmlDocSchema = null; XmlNode xelemSchema = null; XmlNode xelemFormat = null;
            foreach (String fullName in fileLPFormatFullName.AsEnumerable())
            {
                if (File.Exists(fullName))
                {
                    xmlDocSchema = new XmlDocument();
                    try
                    {
                        xmlDocSchema.Load(fullName);
                    }
                    catch (XmlException)
                    {
                        // Only XML parse errors are caught here, so a malformed file is skipped
                        // and the next candidate is tried.
                        continue;
                    }
                    xelemSchema = xmlDocSchema.DocumentElement;
                    // Only a sellaTiaLongProfile root whose type is "water", in any letter case,
                    // is listed. Other files in the folder are skipped.
                    if ((xelemSchema != null) && xelemSchema.Name.Equals("sellaTiaLongProfile") && (sellaTiaObvebexVXML.GetElementAttributeValue(xelemSchema, "type").ToLower().Equals("water")))
                    {
                        xelemFormat = xelemSchema.SelectSingleNode("format");
                        // A matching root without a format element is not listed.
                        if (xelemFormat != null)
                        {
                            // name of pattern
                            String name = sellaTiaObvebexVXML.GetElementAttributeValue(xelemFormat, "name");
                            // add pattern name
                            if (m_ListOfLPFormatFileNames == null)
                            {
                                m_ListOfLPFormatFileNames = new List<String>();
                            }
                            // Keep these two additions together. Splitting or reordering them
                            // would misalign the combo indexes with the file list.
                            m_ListOfLPFormatFileNames.Add(fullName);
                            cbDXFPattern.Items.Add(name);
                        }
                    }
                }
            }
            // With no accepted template, SelectedIndex stays at -1, and DXFFormatFileName then
            // returns an empty name.
            if (cbDXFPattern.Items.Count > 0)
            {
                cbDXFPattern.SelectedIndex = 0;
            }
        }

        #endregion HELP METHODS
    }
}
