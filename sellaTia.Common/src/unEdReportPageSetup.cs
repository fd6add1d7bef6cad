/*
 * A modal dialog for editing report page settings kept in a string dictionary: left, center and
 * right header and footer texts, plus six margins labelled in millimetres. The caller assigns the
 * dictionary through PageSetup, which copies its values into the text boxes at once; the Shown
 * handler copies them again. OK writes the boxes back into that same dictionary object, sets
 * DialogResult to OK and hides the form. Cancel hides the form without writing anything. Errors in
 * either copy are logged through unEdCommonMain.GlobalWriteError and are not rethrown.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace sellaTia.Common
{
    internal class unEdReportPageSetup : System.Windows.Forms.Form
    {
        private System.ComponentModel.IContainer components;
        internal TableLayoutPanel TableLayoutPanel1;
        internal Button btnOK;
        internal Button btnCancel;
        internal Label lblLeftHeader;
        internal GroupBox gbMargins;
        internal Label Label2;
        internal TextBox txtMarginsRight;
        internal TextBox txtMarginsLeft;
        internal TextBox txtMarginsBottom;
        internal TextBox txtMarginsTop;
        internal TextBox txtLeftHeader;
        internal GroupBox gbHeader;
        internal TextBox txtRightHeader;
        internal Label lblRightHeader;
        internal TextBox txtCenterHeader;
        internal Label lblCenterHeader;
        internal GroupBox gbFooter;
        internal TextBox txtRightFooter;
        internal Label lblRightFooter;
        internal TextBox txtCenterFooter;
        internal Label lblCenterFooter;
        internal TextBox txtLeftFooter;
        internal Label lblLeftFooter;
        internal TextBox txtMarginsHeader;
        internal TextBox txtMarginsFooter;
        /// <summary>
        /// Reference to the caller's dictionary, shared by both copy methods. While it is null,
        /// neither method reads or writes anything.
        /// </summary>
        private Dictionary<string, string> dictOfPageSetup;

        [DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                    components.Dispose();
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            TableLayoutPanel1 = new TableLayoutPanel();
            btnOK = new Button();
            btnOK.Click += new EventHandler(btnOK_Click);
            btnCancel = new Button();
            btnCancel.Click += new EventHandler(btnCancel_Click);
            lblLeftHeader = new Label();
            gbMargins = new GroupBox();
            txtMarginsFooter = new TextBox();
            txtMarginsHeader = new TextBox();
            Label2 = new Label();
            txtMarginsRight = new TextBox();
            txtMarginsLeft = new TextBox();
            txtMarginsBottom = new TextBox();
            txtMarginsTop = new TextBox();
            txtLeftHeader = new TextBox();
            gbHeader = new GroupBox();
            txtRightHeader = new TextBox();
            lblRightHeader = new Label();
            txtCenterHeader = new TextBox();
            lblCenterHeader = new Label();
            gbFooter = new GroupBox();
            txtRightFooter = new TextBox();
            lblRightFooter = new Label();
            txtCenterFooter = new TextBox();
            lblCenterFooter = new Label();
            txtLeftFooter = new TextBox();
            lblLeftFooter = new Label();
            TableLayoutPanel1.SuspendLayout();
            gbMargins.SuspendLayout();
            gbHeader.SuspendLayout();
            gbFooter.SuspendLayout();
            SuspendLayout();
            // 
            // TableLayoutPanel1
            // 
            TableLayoutPanel1.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            TableLayoutPanel1.ColumnCount = 2;
            TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50.0f));
            TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50.0f));
            TableLayoutPanel1.Controls.Add(btnOK, 0, 0);
            TableLayoutPanel1.Controls.Add(btnCancel, 1, 0);
            TableLayoutPanel1.Location = new Point(233, 281);
            TableLayoutPanel1.Name = "TableLayoutPanel1";
            TableLayoutPanel1.RowCount = 1;
            TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 50.0f));
            TableLayoutPanel1.Size = new Size(146, 29);
            TableLayoutPanel1.TabIndex = 1;
            // 
            // btnOK
            // 
            btnOK.Anchor = AnchorStyles.None;
            btnOK.FlatStyle = FlatStyle.Flat;
            btnOK.Location = new Point(3, 3);
            btnOK.Name = "btnOK";
            btnOK.Size = new Size(67, 23);
            btnOK.TabIndex = 0;
            btnOK.Text = "OK";
            // 
            // btnCancel
            // 
            btnCancel.Anchor = AnchorStyles.None;
            btnCancel.DialogResult = DialogResult.Cancel;
            btnCancel.FlatStyle = FlatStyle.Flat;
            btnCancel.Location = new Point(76, 3);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new Size(67, 23);
            btnCancel.TabIndex = 1;
            btnCancel.Text = "Zavřít";
            // 
            // lblLeftHeader
            // 
            lblLeftHeader.AutoSize = true;
            lblLeftHeader.Location = new Point(6, 16);
            lblLeftHeader.Name = "lblLeftHeader";
            lblLeftHeader.Size = new Size(34, 13);
            lblLeftHeader.TabIndex = 2;
            lblLeftHeader.Text = "Levá:";
            // 
            // gbMargins
            // 
            gbMargins.Controls.Add(txtMarginsFooter);
            gbMargins.Controls.Add(txtMarginsHeader);
            gbMargins.Controls.Add(Label2);
            gbMargins.Controls.Add(txtMarginsRight);
            gbMargins.Controls.Add(txtMarginsLeft);
            gbMargins.Controls.Add(txtMarginsBottom);
            gbMargins.Controls.Add(txtMarginsTop);
            gbMargins.Location = new Point(12, 156);
            gbMargins.Name = "gbMargins";
            gbMargins.Size = new Size(181, 157);
            gbMargins.TabIndex = 4;
            gbMargins.TabStop = false;
            gbMargins.Text = "Nastavení hranice papíru";
            // 
            // txtMarginsFooter
            // 
            txtMarginsFooter.BorderStyle = BorderStyle.FixedSingle;
            txtMarginsFooter.Location = new Point(65, 126);
            txtMarginsFooter.Name = "txtMarginsFooter";
            txtMarginsFooter.Size = new Size(50, 20);
            txtMarginsFooter.TabIndex = 28;
            // 
            // txtMarginsHeader
            // 
            txtMarginsHeader.BorderStyle = BorderStyle.FixedSingle;
            txtMarginsHeader.Location = new Point(65, 22);
            txtMarginsHeader.Name = "txtMarginsHeader";
            txtMarginsHeader.Size = new Size(50, 20);
            txtMarginsHeader.TabIndex = 27;
            // 
            // Label2
            // 
            Label2.AutoSize = true;
            Label2.Location = new Point(75, 76);
            Label2.Name = "Label2";
            Label2.Size = new Size(29, 13);
            Label2.TabIndex = 26;
            Label2.Text = "[mm]";
            // 
            // txtMarginsRight
            // 
            txtMarginsRight.BorderStyle = BorderStyle.FixedSingle;
            txtMarginsRight.Location = new Point(114, 74);
            txtMarginsRight.Name = "txtMarginsRight";
            txtMarginsRight.Size = new Size(50, 20);
            txtMarginsRight.TabIndex = 25;
            // 
            // txtMarginsLeft
            // 
            txtMarginsLeft.BorderStyle = BorderStyle.FixedSingle;
            txtMarginsLeft.Location = new Point(16, 74);
            txtMarginsLeft.Name = "txtMarginsLeft";
            txtMarginsLeft.Size = new Size(50, 20);
            txtMarginsLeft.TabIndex = 24;
            // 
            // txtMarginsBottom
            // 
            txtMarginsBottom.BorderStyle = BorderStyle.FixedSingle;
            txtMarginsBottom.Location = new Point(65, 100);
            txtMarginsBottom.Name = "txtMarginsBottom";
            txtMarginsBottom.Size = new Size(50, 20);
            txtMarginsBottom.TabIndex = 23;
            // 
            // txtMarginsTop
            // 
            txtMarginsTop.BorderStyle = BorderStyle.FixedSingle;
            txtMarginsTop.Location = new Point(65, 48);
            txtMarginsTop.Name = "txtMarginsTop";
            txtMarginsTop.Size = new Size(50, 20);
            txtMarginsTop.TabIndex = 22;
            // 
            // txtLeftHeader
            // 
            txtLeftHeader.BorderStyle = BorderStyle.FixedSingle;
            txtLeftHeader.Location = new Point(6, 32);
            txtLeftHeader.Name = "txtLeftHeader";
            txtLeftHeader.Size = new Size(169, 20);
            txtLeftHeader.TabIndex = 25;
            // 
            // gbHeader
            // 
            gbHeader.Controls.Add(txtRightHeader);
            gbHeader.Controls.Add(lblRightHeader);
            gbHeader.Controls.Add(txtCenterHeader);
            gbHeader.Controls.Add(lblCenterHeader);
            gbHeader.Controls.Add(txtLeftHeader);
            gbHeader.Controls.Add(lblLeftHeader);
            gbHeader.Location = new Point(12, 12);
            gbHeader.Name = "gbHeader";
            gbHeader.Size = new Size(181, 138);
            gbHeader.TabIndex = 26;
            gbHeader.TabStop = false;
            gbHeader.Text = "Nastavení hlavičky";
            // 
            // txtRightHeader
            // 
            txtRightHeader.BorderStyle = BorderStyle.FixedSingle;
            txtRightHeader.Location = new Point(6, 110);
            txtRightHeader.Name = "txtRightHeader";
            txtRightHeader.Size = new Size(169, 20);
            txtRightHeader.TabIndex = 29;
            // 
            // lblCenterHeader
            // 
            lblCenterHeader.AutoSize = true;
            lblCenterHeader.Location = new Point(6, 55);
            lblCenterHeader.Name = "lblCenterHeader";
            lblCenterHeader.Size = new Size(46, 13);
            lblCenterHeader.TabIndex = 26;
            lblCenterHeader.Text = "Střední:";
            // 
            // txtCenterHeader
            // 
            txtCenterHeader.BorderStyle = BorderStyle.FixedSingle;
            txtCenterHeader.Location = new Point(6, 71);
            txtCenterHeader.Name = "txtCenterHeader";
            txtCenterHeader.Size = new Size(169, 20);
            txtCenterHeader.TabIndex = 27;
            // 
            // lblRightHeader
            // 
            lblRightHeader.AutoSize = true;
            lblRightHeader.Location = new Point(6, 94);
            lblRightHeader.Name = "lblRightHeader";
            lblRightHeader.Size = new Size(38, 13);
            lblRightHeader.TabIndex = 28;
            lblRightHeader.Text = "Pravá:";
            // 
            // gbFooter
            // 
            gbFooter.Controls.Add(txtRightFooter);
            gbFooter.Controls.Add(lblRightFooter);
            gbFooter.Controls.Add(txtCenterFooter);
            gbFooter.Controls.Add(lblCenterFooter);
            gbFooter.Controls.Add(txtLeftFooter);
            gbFooter.Controls.Add(lblLeftFooter);
            gbFooter.Location = new Point(199, 12);
            gbFooter.Name = "gbFooter";
            gbFooter.Size = new Size(181, 138);
            gbFooter.TabIndex = 27;
            gbFooter.TabStop = false;
            gbFooter.Text = "Nastavení patičky";
            // 
            // txtRightFooter
            // 
            txtRightFooter.BorderStyle = BorderStyle.FixedSingle;
            txtRightFooter.Location = new Point(6, 110);
            txtRightFooter.Name = "txtRightFooter";
            txtRightFooter.Size = new Size(169, 20);
            txtRightFooter.TabIndex = 29;
            // 
            // lblCenterFooter
            // 
            lblCenterFooter.AutoSize = true;
            lblCenterFooter.Location = new Point(6, 55);
            lblCenterFooter.Name = "lblCenterFooter";
            lblCenterFooter.Size = new Size(46, 13);
            lblCenterFooter.TabIndex = 26;
            lblCenterFooter.Text = "Střední:";
            // 
            // txtCenterFooter
            // 
            txtCenterFooter.BorderStyle = BorderStyle.FixedSingle;
            txtCenterFooter.Location = new Point(6, 71);
            txtCenterFooter.Name = "txtCenterFooter";
            txtCenterFooter.Size = new Size(169, 20);
            txtCenterFooter.TabIndex = 27;
            // 
            // lblRightFooter
            // 
            lblRightFooter.AutoSize = true;
            lblRightFooter.Location = new Point(6, 94);
            lblRightFooter.Name = "lblRightFooter";
            lblRightFooter.Size = new Size(38, 13);
            lblRightFooter.TabIndex = 28;
            lblRightFooter.Text = "Pravá:";
            // 
            // txtLeftFooter
            // 
            txtLeftFooter.BorderStyle = BorderStyle.FixedSingle;
            txtLeftFooter.Location = new Point(6, 32);
            txtLeftFooter.Name = "txtLeftFooter";
            txtLeftFooter.Size = new Size(169, 20);
            txtLeftFooter.TabIndex = 25;
            // 
            // lblLeftFooter
            // 
            lblLeftFooter.AutoSize = true;
            lblLeftFooter.Location = new Point(6, 16);
            lblLeftFooter.Name = "lblLeftFooter";
            lblLeftFooter.Size = new Size(34, 13);
            lblLeftFooter.TabIndex = 2;
            lblLeftFooter.Text = "Levá:";
            // 
            // unEdReportPageSetup
            // 
            AutoScaleDimensions = new SizeF(6.0f, 13.0f);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(391, 322);
            Controls.Add(gbFooter);
            Controls.Add(gbHeader);
            Controls.Add(gbMargins);
            Controls.Add(TableLayoutPanel1);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "unEdReportPageSetup";
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "Nastavení stránky výstupu";
            TableLayoutPanel1.ResumeLayout(false);
            gbMargins.ResumeLayout(false);
            gbMargins.PerformLayout();
            gbHeader.ResumeLayout(false);
            gbHeader.PerformLayout();
            gbFooter.ResumeLayout(false);
            gbFooter.PerformLayout();
            Load += new EventHandler(unEdReportPageSetup_Load);
            Shown += new EventHandler(unEdObvebexReportPageSetup_Shown);
            ResumeLayout(false);
        }

        public unEdReportPageSetup()
        {
            InitializeComponent();
        }

        private void unEdReportPageSetup_Load(object sender, EventArgs e)
        {
            // A local variable is needed because C# cannot pass this by ref.
            Form currentForm = this;
            unEdCommonMain.UpdateLanguageOfForm(ref currentForm);
        }

        private void unEdObvebexReportPageSetup_Shown(object sender, EventArgs e)
        {
            // Runs after Load, so the dictionary values overwrite whatever the boxes held when the
            // form first appears.
            FillDialogueByPageSetupValues();
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // The dictionary is written before the result is set, so a caller that sees OK can
            // read the new values from PageSetup. If writing fails partway, the error is only
            // logged and the result is still OK.
            FillPageSetupByDialogueValues();
            this.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.Hide();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // The dictionary is not touched, so all edits made in the boxes are lost.
            this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.Hide();
        }

        public Dictionary<string, string> PageSetup
        {
            get { return dictOfPageSetup; }
            // Assigning the dictionary refills the boxes at once. Assigning null leaves the boxes
            // showing their earlier text.
            set
            {
                dictOfPageSetup = value;
                FillDialogueByPageSetupValues();
            }
        }

        private void FillDialogueByPageSetupValues()
        {
            try
            {
                if (dictOfPageSetup != null)
                {
                    // The indexer throws if a key is missing, and the catch below stops the copy
                    // there. For example, without "left_footer" only the three header boxes are
                    // filled, and the rest keep their earlier text.
                    txtLeftHeader.Text = dictOfPageSetup["left_header"];
                    txtCenterHeader.Text = dictOfPageSetup["center_header"];
                    txtRightHeader.Text = dictOfPageSetup["right_header"];
                    txtLeftFooter.Text = dictOfPageSetup["left_footer"];
                    txtCenterFooter.Text = dictOfPageSetup["center_footer"];
                    txtRightFooter.Text = dictOfPageSetup["right_footer"];
                    txtMarginsLeft.Text = dictOfPageSetup["left_margin"];
                    txtMarginsRight.Text = dictOfPageSetup["right_margin"];
                    txtMarginsTop.Text = dictOfPageSetup["top_margin"];
                    txtMarginsBottom.Text = dictOfPageSetup["bottom_margin"];
                    txtMarginsHeader.Text = dictOfPageSetup["header_margin"];
                    txtMarginsFooter.Text = dictOfPageSetup["footer_margin"];
                }
            }
            catch (Exception ex)
            {
                unEdCommonMain.GlobalWriteError("unEdReportPageSetup:FillDialogueByPageSetupValues", ex, "");
            }
        }

        private void FillPageSetupByDialogueValues()
        {
            try
            {
                if (dictOfPageSetup != null)
                {
                    // The indexer setter adds any key that is missing, so after a full run all
                    // twelve keys exist.
                    dictOfPageSetup["left_header"] = txtLeftHeader.Text;
                    dictOfPageSetup["center_header"] = txtCenterHeader.Text;
                    dictOfPageSetup["right_header"] = txtRightHeader.Text;
                    dictOfPageSetup["left_footer"] = txtLeftFooter.Text;
                    dictOfPageSetup["center_footer"] = txtCenterFooter.Text;
                    dictOfPageSetup["right_footer"] = txtRightFooter.Text;
                    // Margin text is passed through StringToNumber, and its string result is
                    // stored. Header and footer texts above are stored exactly as typed.
                    dictOfPageSetup["left_margin"] = unEdCommonMain.StringToNumber(txtMarginsLeft.Text);
                    dictOfPageSetup["right_margin"] = unEdCommonMain.StringToNumber(txtMarginsRight.Text);
                    dictOfPageSetup["top_margin"] = unEdCommonMain.StringToNumber(txtMarginsTop.Text);
                    dictOfPageSetup["bottom_margin"] = unEdCommonMain.StringToNumber(txtMarginsBottom.Text);
                    dictOfPageSetup["header_margin"] = unEdCommonMain.StringToNumber(txtMarginsHeader.Text);
                    dictOfPageSetup["footer_margin"] = unEdCommonMain.StringToNumber(txtMarginsFooter.Text);
                }
            }
            catch (Exception ex)
            {
                unEdCommonMain.GlobalWriteError("unEdReportPageSetup:FillPageSetupByDialogueValues", ex, "");
            }
        }
    }
}
