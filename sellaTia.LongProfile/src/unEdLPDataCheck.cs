/*
 * Shows the shared link and node check settings held in sellaTiaLPMain as one check box per entry
 * and writes the user's choices back. On load, one check box is built for each entry in the
 * FceLinkBool and FceNodeBool dictionaries, labelled from the matching FceLinkString or
 * FceNodeString entry. Each group box grows to fit its boxes, and then the form grows to fit both
 * groups. Apply copies every box's state back into the same dictionaries, while Cancel closes
 * without changing them.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace sellaTia.LongProfile
{
    public class unEdLPDataCheck : Form
    {
        private IContainer components;
        internal TableLayoutPanel TableLayoutPanel1;
        internal Button cmdApply;
        internal Button cmdCancel;
        private GroupBox gbLinks;
        private GroupBox gbNodes;

        // Form overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
        {
            if (disposing && components is object)
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            TableLayoutPanel1 = new TableLayoutPanel();
            cmdApply = new Button();
            cmdCancel = new Button();
            gbLinks = new GroupBox();
            gbNodes = new GroupBox();
            TableLayoutPanel1.SuspendLayout();
            SuspendLayout();
            // 
            // TableLayoutPanel1
            // 
            TableLayoutPanel1.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            TableLayoutPanel1.ColumnCount = 2;
            TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50f));
            TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50f));
            TableLayoutPanel1.Controls.Add(cmdApply, 0, 0);
            TableLayoutPanel1.Controls.Add(cmdCancel, 1, 0);
            TableLayoutPanel1.Location = new Point(246, 110);
            TableLayoutPanel1.Name = "TableLayoutPanel1";
            TableLayoutPanel1.RowCount = 1;
            TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 50f));
            TableLayoutPanel1.Size = new Size(146, 29);
            TableLayoutPanel1.TabIndex = 3;
            // 
            // cmdApply
            // 
            cmdApply.Anchor = AnchorStyles.None;
            cmdApply.FlatStyle = FlatStyle.Flat;
            cmdApply.Location = new Point(3, 3);
            cmdApply.Name = "cmdApply";
            cmdApply.Size = new Size(67, 23);
            cmdApply.TabIndex = 0;
            cmdApply.Text = "Apply";
            cmdApply.Click += new EventHandler(cmdApply_Click);
            // 
            // cmdCancel
            // 
            cmdCancel.Anchor = AnchorStyles.None;
            cmdCancel.DialogResult = DialogResult.Cancel;
            cmdCancel.FlatStyle = FlatStyle.Flat;
            cmdCancel.Location = new Point(76, 3);
            cmdCancel.Name = "cmdCancel";
            cmdCancel.Size = new Size(67, 23);
            cmdCancel.TabIndex = 1;
            cmdCancel.Text = "Cancel";
            cmdCancel.Click += new EventHandler(cmdCancel_Click);
            // 
            // gbLinks
            // 
            gbLinks.Location = new Point(12, 12);
            gbLinks.Name = "gbLinks";
            gbLinks.Size = new Size(380, 40);
            gbLinks.TabIndex = 5;
            gbLinks.TabStop = false;
            gbLinks.Text = "Links (conduits)";
            // 
            // gbNodes
            // 
            gbNodes.Location = new Point(12, 58);
            gbNodes.Name = "gbNodes";
            gbNodes.Size = new Size(380, 40);
            gbNodes.TabIndex = 6;
            gbNodes.TabStop = false;
            gbNodes.Text = "Nodes (manholes)";
            // 
            // unEdLPDataCheck
            // 
            AutoScaleDimensions = new SizeF(6f, 13f);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(402, 151);
            Controls.Add(gbNodes);
            Controls.Add(gbLinks);
            Controls.Add(TableLayoutPanel1);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "unEdLPDataCheck";
            ShowInTaskbar = false;
            Text = "Sewer data check";
            Load += new EventHandler(unEdLPDataCheckSewer_Load);
            TableLayoutPanel1.ResumeLayout(false);
            ResumeLayout(false);
        }

        public unEdLPDataCheck()
        {
            InitializeComponent();
        }
        private void unEdLPDataCheckSewer_Load(object sender, EventArgs e)
        {
            AddCheckBoxesForLinkDataCheck();
            // The node group can only be placed after the link group has been resized, so the link
            // boxes must be added first.
            gbNodes.Top = gbLinks.Top + gbLinks.Height + 5;
            AddCheckBoxesForNodeDataCheck();
            // The extra 90 pixels leave room below the nodes for the button panel, which is
            // anchored bottom-right and so moves down as the form grows.
            this.Height = gbNodes.Top + gbNodes.Height + 90;
        }
        /// <summary>
        /// Both dictionaries are updated before the result is set, so a caller that sees OK reads
        /// the new values.
        /// </summary>
        private void cmdApply_Click(object sender, EventArgs e)
        {
            GetResultsFromCheckBoxesForLinkDataCheck();
            GetResultsFromCheckBoxesForNodeDataCheck();
            DialogResult = DialogResult.OK;
            Close();
        }

        private void cmdCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }
        private void AddCheckBoxesForLinkDataCheck()
        {
            // If the dictionary is null, no boxes are added and the group keeps its designer
            // height of 40.
            if (sellaTiaLPMain.FceLinkBool != null)
            {
                System.Drawing.Point checkBoxLoc = new System.Drawing.Point(6, 19);
                // Each box is named with its key so the result methods can find it again through
                // Controls[key].
                foreach (KeyValuePair<string, bool> cb in sellaTiaLPMain.FceLinkBool)
                {
                    var checkBox = new CheckBox();
                    checkBox.Name = cb.Key;
                    checkBox.Checked = cb.Value;
                    checkBox.Text = sellaTiaLPMain.FceLinkString[cb.Key];
                    gbLinks.Controls.Add(checkBox);
                    checkBox.AutoSize = true;
                    checkBox.Visible = true;
                    checkBox.Location = checkBoxLoc;
                    checkBoxLoc.Y += checkBox.Height;
                }
                // For example, three boxes 17 pixels tall move Y from 19 to 70, giving a group
                // height of 75.
                gbLinks.Height = checkBoxLoc.Y + 5;
            }
        }
        private void AddCheckBoxesForNodeDataCheck()
        {
            if (sellaTiaLPMain.FceNodeBool != null)
            {
                System.Drawing.Point checkBoxLoc = new System.Drawing.Point(6, 19);
                foreach (KeyValuePair<string, bool> cb in sellaTiaLPMain.FceNodeBool)
                {
                    var checkBox = new CheckBox();
                    checkBox.Name = cb.Key;
                    checkBox.Checked = cb.Value;
                    checkBox.Text = sellaTiaLPMain.FceNodeString[cb.Key];
                    gbNodes.Controls.Add(checkBox);
                    checkBox.AutoSize = true;
                    checkBox.Visible = true;
                    checkBox.Location = checkBoxLoc;
                    checkBoxLoc.Y += checkBox.Height;
                }
                gbNodes.Height = checkBoxLoc.Y + 5;
            }
        }
        private void GetResultsFromCheckBoxesForLinkDataCheck()
        {
            if (sellaTiaLPMain.FceLinkBool != null)
            {
                foreach (var cb in sellaTiaLPMain.FceLinkString)
                {
                    // The box is looked up by the key it was given as its name when it was
                    // created.
                    sellaTiaLPMain.FceLinkBool[cb.Key] = ((CheckBox)gbLinks.Controls[cb.Key]).Checked;
                }
            }
        }
        private void GetResultsFromCheckBoxesForNodeDataCheck()
        {
            if (sellaTiaLPMain.FceNodeBool != null)
            {
                foreach (var cb in sellaTiaLPMain.FceNodeString)
                {
                    sellaTiaLPMain.FceNodeBool[cb.Key] = ((CheckBox)gbNodes.Controls[cb.Key]).Checked;
                }
            }
        }
    }
}
