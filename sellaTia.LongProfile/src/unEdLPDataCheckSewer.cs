/*
 * Shows link and node check flags from the shared sellaTiaLPMain maps as check boxes and writes
 * five of them back when Apply is pressed. Load first stacks one generated check box per link-map
 * entry, moves the node group below the resized link group, stacks the node-map boxes, sizes the
 * window, and only then loads the fixed boxes from fixed keys. Apply copies the five fixed boxes
 * into FceLinkBool and FceNodeBool and closes with OK. Cancel closes with Cancel and writes
 * nothing.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace sellaTia.LongProfile
{
    /// <summary>
    /// Dialog with fixed designer check boxes for the slope check and four manhole checks. It also
    /// adds check boxes generated from the shared maps, in the same way as the other dialog.
    /// </summary>
    public class unEdLPDataCheckSewer : Form
    {
        private IContainer components;
        internal TableLayoutPanel TableLayoutPanel1;
        internal Button cmdApply;
        internal Button cmdCancel;
        /// <summary>
        /// Each of these five boxes is read and written under one fixed key in Load and Apply,
        /// cbLinkSlope in the link map and the rest in the node map.
        /// </summary>
        internal CheckBox cbLinkSlope;
        private GroupBox gbLinks;
        private GroupBox gbNodes;
        internal CheckBox cbNodeInDepth;
        internal CheckBox cbNodeInOutDiameter;
        internal CheckBox cbNodeInOutDepth;
        internal CheckBox cbNodeOutDepth;

        // Form overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
        {
            if (disposing && components is object)
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Lays out the fixed node boxes 23 pixels apart at Y 19, 42, 65 and 88 in a node group 110
        /// high. Load replaces the group heights when the maps are non-null and always resets the
        /// window height.
        /// </summary>
        private void InitializeComponent()
        {
            TableLayoutPanel1 = new TableLayoutPanel();
            cmdApply = new Button();
            cmdCancel = new Button();
            cbLinkSlope = new CheckBox();
            gbLinks = new GroupBox();
            gbNodes = new GroupBox();
            cbNodeInOutDiameter = new CheckBox();
            cbNodeInOutDepth = new CheckBox();
            cbNodeOutDepth = new CheckBox();
            cbNodeInDepth = new CheckBox();
            TableLayoutPanel1.SuspendLayout();
            gbLinks.SuspendLayout();
            gbNodes.SuspendLayout();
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
            TableLayoutPanel1.Location = new Point(246, 172);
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
            // cbLinkSlope
            // 
            cbLinkSlope.AutoSize = true;
            cbLinkSlope.Location = new Point(6, 19);
            cbLinkSlope.Name = "cbLinkSlope";
            cbLinkSlope.Size = new Size(222, 17);
            cbLinkSlope.TabIndex = 4;
            cbLinkSlope.Text = "Warning: slope [‰] is less than 1/D [1/m]";
            cbLinkSlope.UseVisualStyleBackColor = true;
            // 
            // gbLinks
            // 
            gbLinks.Controls.Add(cbLinkSlope);
            gbLinks.Location = new Point(12, 12);
            gbLinks.Name = "gbLinks";
            gbLinks.Size = new Size(380, 40);
            gbLinks.TabIndex = 5;
            gbLinks.TabStop = false;
            gbLinks.Text = "Links (conduits)";
            // 
            // gbNodes
            // 
            gbNodes.Controls.Add(cbNodeInOutDiameter);
            gbNodes.Controls.Add(cbNodeInOutDepth);
            gbNodes.Controls.Add(cbNodeOutDepth);
            gbNodes.Controls.Add(cbNodeInDepth);
            gbNodes.Location = new Point(12, 58);
            gbNodes.Name = "gbNodes";
            gbNodes.Size = new Size(380, 110);
            gbNodes.TabIndex = 6;
            gbNodes.TabStop = false;
            gbNodes.Text = "Nodes (manholes)";
            // 
            // cbNodeInOutDiameter
            // 
            cbNodeInOutDiameter.AutoSize = true;
            cbNodeInOutDiameter.Location = new Point(6, 88);
            cbNodeInOutDiameter.Name = "cbNodeInOutDiameter";
            cbNodeInOutDiameter.Size = new Size(326, 17);
            cbNodeInOutDiameter.TabIndex = 8;
            cbNodeInOutDiameter.Text = "Warning: inflow link diameter is higher than outflow link diameter";
            cbNodeInOutDiameter.UseVisualStyleBackColor = true;
            // 
            // cbNodeInOutDepth
            // 
            cbNodeInOutDepth.AutoSize = true;
            cbNodeInOutDepth.Location = new Point(6, 65);
            cbNodeInOutDepth.Name = "cbNodeInOutDepth";
            cbNodeInOutDepth.Size = new Size(338, 17);
            cbNodeInOutDepth.TabIndex = 7;
            cbNodeInOutDepth.Text = "Error: inflow link connection is deeper than outflow link connection";
            cbNodeInOutDepth.UseVisualStyleBackColor = true;
            // 
            // cbNodeOutDepth
            // 
            cbNodeOutDepth.AutoSize = true;
            cbNodeOutDepth.Location = new Point(6, 42);
            cbNodeOutDepth.Name = "cbNodeOutDepth";
            cbNodeOutDepth.Size = new Size(305, 17);
            cbNodeOutDepth.TabIndex = 6;
            cbNodeOutDepth.Text = "Error: outflow link connection is deeper than manhole invert";
            cbNodeOutDepth.UseVisualStyleBackColor = true;
            // 
            // cbNodeInDepth
            // 
            cbNodeInDepth.AutoSize = true;
            cbNodeInDepth.Location = new Point(6, 19);
            cbNodeInDepth.Name = "cbNodeInDepth";
            cbNodeInDepth.Size = new Size(298, 17);
            cbNodeInDepth.TabIndex = 5;
            cbNodeInDepth.Text = "Error: inflow link connection is deeper than manhole invert";
            cbNodeInDepth.UseVisualStyleBackColor = true;
            // 
            // unEdLPDataCheckSewer
            // 
            AutoScaleDimensions = new SizeF(6f, 13f);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(402, 213);
            Controls.Add(gbNodes);
            Controls.Add(gbLinks);
            Controls.Add(TableLayoutPanel1);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "unEdLPDataCheckSewer";
            ShowInTaskbar = false;
            Text = "Sewer data check";
            Load += new EventHandler(unEdLPDataCheckSewer_Load);
            TableLayoutPanel1.ResumeLayout(false);
            gbLinks.ResumeLayout(false);
            gbLinks.PerformLayout();
            gbNodes.ResumeLayout(false);
            gbNodes.PerformLayout();
            ResumeLayout(false);
        }

        public unEdLPDataCheckSewer()
        {
            InitializeComponent();
        }
        private void unEdLPDataCheckSewer_Load(object sender, EventArgs e)
        {
            // If FceLinkBool is null this adds nothing and the link group keeps its height of 40,
            // which puts the node group at Y 57.
            AddCheckBoxesForLinkDataCheck();
            // The node group is placed only after the link group has been resized. For example, a
            // link group at Y 12 with height 58 puts the node group at 75.
            gbNodes.Top = gbLinks.Top + gbLinks.Height + 5;
            // The node boxes are placed relative to their group, so this generation does not
            // depend on the group's new Top.
            AddCheckBoxesForNodeDataCheck();
            // Here the margin is 100. For example, a node group at 75 with height 110 gives a
            // window height of 285.
            this.Height = gbNodes.Top + gbNodes.Height + 100;
            // These lookups need FceLinkBool and FceNodeBool to be non-null and to hold the keys
            // "slope", "in_depth", "out_depth", "in_out_depth" and "in_out_diameter". A missing
            // key throws KeyNotFoundException. The texts from FceNodeString replace the designer
            // texts.
            cbLinkSlope.Checked = sellaTiaLPMain.FceLinkBool["slope"];
            cbNodeInDepth.Checked = sellaTiaLPMain.FceNodeBool["in_depth"];
            cbNodeInDepth.Text = sellaTiaLPMain.FceNodeString["in_depth"];
            cbNodeOutDepth.Checked = sellaTiaLPMain.FceNodeBool["out_depth"];
            cbNodeOutDepth.Text = sellaTiaLPMain.FceNodeString["out_depth"];
            cbNodeInOutDepth.Checked = sellaTiaLPMain.FceNodeBool["in_out_depth"];
            cbNodeInOutDepth.Text = sellaTiaLPMain.FceNodeString["in_out_depth"];
            cbNodeInOutDiameter.Checked = sellaTiaLPMain.FceNodeBool["in_out_diameter"];
            cbNodeInOutDiameter.Text = sellaTiaLPMain.FceNodeString["in_out_diameter"];
        }
        /// <summary>
        /// Only the five designer check boxes are copied back; generated check boxes are not read
        /// here. Cancel leaves the shared maps unchanged.
        /// </summary>
        private void cmdApply_Click(object sender, EventArgs e)
        {
            sellaTiaLPMain.FceLinkBool["slope"] = cbLinkSlope.Checked;
            sellaTiaLPMain.FceNodeBool["in_depth"] = cbNodeInDepth.Checked;
            sellaTiaLPMain.FceNodeBool["out_depth"] = cbNodeOutDepth.Checked;
            sellaTiaLPMain.FceNodeBool["in_out_depth"] = cbNodeInOutDepth.Checked;
            sellaTiaLPMain.FceNodeBool["in_out_diameter"] = cbNodeInOutDiameter.Checked;
            // The maps are already updated at this point, and a ShowDialog caller can read OK to
            // tell an applied change from a cancel.
            DialogResult = DialogResult.OK;
            Close();
        }

        private void cmdCancel_Click(object sender, EventArgs e)
        {
            // The Cancel button also carries DialogResult Cancel from the designer, so the caller
            // sees the same result either way.
            DialogResult = DialogResult.Cancel;
            Close();
        }
        private void AddCheckBoxesForLinkDataCheck()
        {
            // Check box names come from the map keys, and every key must also exist in
            // FceLinkString. If the map is null, the group keeps its designer height of 40.
            if (sellaTiaLPMain.FceLinkBool != null)
            {
                System.Drawing.Point checkBoxLoc = new System.Drawing.Point(6, 19);
                foreach (KeyValuePair<string, bool> cb in sellaTiaLPMain.FceLinkBool)
                {
                    var checkBox = new CheckBox();
                    // AutoSize is set before the text and before the box joins the group, so the
                    // Height read below is the sized height used to step to the next row.
                    checkBox.AutoSize = true;
                    checkBox.Name = cb.Key;
                    checkBox.Checked = cb.Value;
                    checkBox.Text = sellaTiaLPMain.FceLinkString[cb.Key];
                    gbLinks.Controls.Add(checkBox);
                    checkBox.Location = checkBoxLoc;
                    checkBoxLoc.Y += checkBox.Height;
                }
                // For example, two 17-pixel rows starting at Y 19 end at 53, which gives a group
                // height of 58.
                gbLinks.Height = checkBoxLoc.Y + 5;
            }
        }
        private void AddCheckBoxesForNodeDataCheck()
        {
            if (sellaTiaLPMain.FceNodeBool != null)
            {
                // Rows start under the group caption at X 6, Y 19, and follow the map's
                // enumeration order.
                System.Drawing.Point checkBoxLoc = new System.Drawing.Point(6, 19);
                foreach (KeyValuePair<string, bool> cb in sellaTiaLPMain.FceNodeBool)
                {
                    var checkBox = new CheckBox();
                    checkBox.AutoSize = true;
                    checkBox.Name = cb.Key;
                    checkBox.Checked = cb.Value;
                    checkBox.Text = sellaTiaLPMain.FceNodeString[cb.Key];
                    gbNodes.Controls.Add(checkBox);
                    checkBox.Location = checkBoxLoc;
                    // For example, four 17-pixel rows from Y 19 end at 87, which is above the
                    // diameter box's bottom of 105, so the group height becomes 110.
                    checkBoxLoc.Y += checkBox.Height;
                }
                // The designer check boxes stay in the group too, so it also keeps room for the
                // lowest of them, the diameter check at Y 88.
                gbNodes.Height = Math.Max(checkBoxLoc.Y, cbNodeInOutDiameter.Bottom) + 5;
            }
        }
    }
}
