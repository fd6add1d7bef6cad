namespace sellaTia.Common
{
    partial class unedRename
    {

        private System.ComponentModel.IContainer components;

        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }
        internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;
        internal System.Windows.Forms.Button bOK;
        internal System.Windows.Forms.Button bCancel;
        internal System.Windows.Forms.Label lblStart;
        internal System.Windows.Forms.Label lblBody;
        internal System.Windows.Forms.Label lblEnd;
        internal System.Windows.Forms.TextBox tbStart;
        internal System.Windows.Forms.TextBox tbEnd;
        internal System.Windows.Forms.ComboBox cbBody;
        internal System.Windows.Forms.NumericUpDown nudBodyStart;
        internal System.Windows.Forms.NumericUpDown nudBodyWidth;
        internal System.Windows.Forms.Label lblBodyStart;
        internal System.Windows.Forms.Label lblBodyWidth;
        internal System.Windows.Forms.GroupBox gbBody;
        internal System.Windows.Forms.Label lblExmaple;
        private System.Windows.Forms.CheckBox chkbSort;
        internal System.Windows.Forms.ComboBox cbSort;

        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.bOK = new System.Windows.Forms.Button();
            this.bOK.Click += new System.EventHandler(this.bOK_Click);
            this.bCancel = new System.Windows.Forms.Button();
            this.bCancel.Click += new System.EventHandler(this.bCancel_Click);
            this.lblStart = new System.Windows.Forms.Label();
            this.lblBody = new System.Windows.Forms.Label();
            this.lblEnd = new System.Windows.Forms.Label();
            this.tbStart = new System.Windows.Forms.TextBox();
            this.tbStart.TextChanged += new System.EventHandler(this.tbStart_TextChanged);
            this.tbEnd = new System.Windows.Forms.TextBox();
            this.tbEnd.TextChanged += new System.EventHandler(this.tbEnd_TextChanged);
            this.cbBody = new System.Windows.Forms.ComboBox();
            this.cbBody.SelectedIndexChanged += new System.EventHandler(this.cbBody_SelectedIndexChanged);
            this.nudBodyStart = new System.Windows.Forms.NumericUpDown();
            this.nudBodyStart.ValueChanged += new System.EventHandler(this.nudBodyStart_ValueChanged);
            this.nudBodyWidth = new System.Windows.Forms.NumericUpDown();
            this.nudBodyWidth.ValueChanged += new System.EventHandler(this.nudBodyWidth_ValueChanged);
            this.lblBodyStart = new System.Windows.Forms.Label();
            this.lblBodyWidth = new System.Windows.Forms.Label();
            this.gbBody = new System.Windows.Forms.GroupBox();
            this.lblExmaple = new System.Windows.Forms.Label();
            this.chkbSort = new System.Windows.Forms.CheckBox();
            this.cbSort = new System.Windows.Forms.ComboBox();
            this.TableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)this.nudBodyStart).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.nudBodyWidth).BeginInit();
            this.gbBody.SuspendLayout();
            this.SuspendLayout();
            // 
            // TableLayoutPanel1
            // 
            this.TableLayoutPanel1.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            this.TableLayoutPanel1.ColumnCount = 2;
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0f));
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0f));
            this.TableLayoutPanel1.Controls.Add(this.bOK, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.bCancel, 1, 0);
            this.TableLayoutPanel1.Location = new System.Drawing.Point(136, 199);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 1;
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0f));
            this.TableLayoutPanel1.Size = new System.Drawing.Size(146, 29);
            this.TableLayoutPanel1.TabIndex = 0;
            // 
            // bOK
            // 
            this.bOK.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.bOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.bOK.Location = new System.Drawing.Point(3, 3);
            this.bOK.Name = "bOK";
            this.bOK.Size = new System.Drawing.Size(67, 23);
            this.bOK.TabIndex = 0;
            this.bOK.Text = "OK";
            // 
            // bCancel
            // 
            this.bCancel.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.bCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.bCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.bCancel.Location = new System.Drawing.Point(76, 3);
            this.bCancel.Name = "bCancel";
            this.bCancel.Size = new System.Drawing.Size(67, 23);
            this.bCancel.TabIndex = 1;
            this.bCancel.Text = "Zavřít";
            // 
            // lblStart
            // 
            this.lblStart.AutoSize = true;
            this.lblStart.Location = new System.Drawing.Point(12, 39);
            this.lblStart.Name = "lblStart";
            this.lblStart.Size = new System.Drawing.Size(80, 13);
            this.lblStart.TabIndex = 1;
            this.lblStart.Text = "Počáteční text:";
            // 
            // lblBody
            // 
            this.lblBody.AutoSize = true;
            this.lblBody.Location = new System.Drawing.Point(6, 22);
            this.lblBody.Name = "lblBody";
            this.lblBody.Size = new System.Drawing.Size(111, 13);
            this.lblBody.TabIndex = 2;
            this.lblBody.Text = "Numerická proměnná:";
            // 
            // lblEnd
            // 
            this.lblEnd.AutoSize = true;
            this.lblEnd.Location = new System.Drawing.Point(12, 169);
            this.lblEnd.Name = "lblEnd";
            this.lblEnd.Size = new System.Drawing.Size(72, 13);
            this.lblEnd.TabIndex = 3;
            this.lblEnd.Text = "Koncový text:";
            // 
            // tbStart
            // 
            this.tbStart.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.tbStart.Location = new System.Drawing.Point(187, 37);
            this.tbStart.Name = "tbStart";
            this.tbStart.Size = new System.Drawing.Size(82, 20);
            this.tbStart.TabIndex = 4;
            // 
            // tbEnd
            // 
            this.tbEnd.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.tbEnd.Location = new System.Drawing.Point(187, 167);
            this.tbEnd.Name = "tbEnd";
            this.tbEnd.Size = new System.Drawing.Size(82, 20);
            this.tbEnd.TabIndex = 5;
            // 
            // cbBody
            // 
            this.cbBody.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbBody.FormattingEnabled = true;
            this.cbBody.Location = new System.Drawing.Point(130, 19);
            this.cbBody.Name = "cbBody";
            this.cbBody.Size = new System.Drawing.Size(133, 21);
            this.cbBody.TabIndex = 7;
            // 
            // nudBodyStart
            // 
            this.nudBodyStart.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.nudBodyStart.Location = new System.Drawing.Point(205, 46);
            this.nudBodyStart.Maximum = new decimal(new int[] { 1000000, 0, 0, 0 });
            this.nudBodyStart.Name = "nudBodyStart";
            this.nudBodyStart.Size = new System.Drawing.Size(58, 20);
            this.nudBodyStart.TabIndex = 8;
            // 
            // nudBodyWidth
            // 
            this.nudBodyWidth.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.nudBodyWidth.Location = new System.Drawing.Point(205, 72);
            this.nudBodyWidth.Maximum = new decimal(new int[] { 10, 0, 0, 0 });
            this.nudBodyWidth.Name = "nudBodyWidth";
            this.nudBodyWidth.Size = new System.Drawing.Size(58, 20);
            this.nudBodyWidth.TabIndex = 9;
            // 
            // lblBodyStart
            // 
            this.lblBodyStart.AutoSize = true;
            this.lblBodyStart.Location = new System.Drawing.Point(6, 48);
            this.lblBodyStart.Name = "lblBodyStart";
            this.lblBodyStart.Size = new System.Drawing.Size(86, 13);
            this.lblBodyStart.TabIndex = 10;
            this.lblBodyStart.Text = "Počáteční číslo:";
            // 
            // lblBodyWidth
            // 
            this.lblBodyWidth.AutoSize = true;
            this.lblBodyWidth.Location = new System.Drawing.Point(6, 74);
            this.lblBodyWidth.Name = "lblBodyWidth";
            this.lblBodyWidth.Size = new System.Drawing.Size(132, 13);
            this.lblBodyWidth.TabIndex = 11;
            this.lblBodyWidth.Text = "Šířka zápisu (počet čísel):";
            // 
            // gbBody
            // 
            this.gbBody.Controls.Add(this.cbBody);
            this.gbBody.Controls.Add(this.lblBodyWidth);
            this.gbBody.Controls.Add(this.lblBody);
            this.gbBody.Controls.Add(this.lblBodyStart);
            this.gbBody.Controls.Add(this.nudBodyStart);
            this.gbBody.Controls.Add(this.nudBodyWidth);
            this.gbBody.Location = new System.Drawing.Point(6, 60);
            this.gbBody.Name = "gbBody";
            this.gbBody.Size = new System.Drawing.Size(273, 101);
            this.gbBody.TabIndex = 12;
            this.gbBody.TabStop = false;
            this.gbBody.Text = "Tělo";
            // 
            // lblExmaple
            // 
            this.lblExmaple.ForeColor = System.Drawing.SystemColors.Highlight;
            this.lblExmaple.Location = new System.Drawing.Point(12, 203);
            this.lblExmaple.Name = "lblExmaple";
            this.lblExmaple.Size = new System.Drawing.Size(111, 23);
            this.lblExmaple.TabIndex = 13;
            this.lblExmaple.Text = "Agent_007_Bond";
            this.lblExmaple.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // chkbSort
            // 
            this.chkbSort.AutoSize = true;
            this.chkbSort.Location = new System.Drawing.Point(6, 12);
            this.chkbSort.Name = "chkbSort";
            this.chkbSort.Size = new System.Drawing.Size(86, 17);
            this.chkbSort.TabIndex = 14;
            this.chkbSort.Text = "Sort data by:";
            this.chkbSort.UseVisualStyleBackColor = true;
            // 
            // cbSort
            // 
            this.cbSort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbSort.FormattingEnabled = true;
            this.cbSort.Location = new System.Drawing.Point(136, 10);
            this.cbSort.Name = "cbSort";
            this.cbSort.Size = new System.Drawing.Size(133, 21);
            this.cbSort.TabIndex = 15;
            // 
            // unedRename
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6.0f, 13.0f);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.bCancel;
            this.ClientSize = new System.Drawing.Size(294, 240);
            this.Controls.Add(this.cbSort);
            this.Controls.Add(this.chkbSort);
            this.Controls.Add(this.lblExmaple);
            this.Controls.Add(this.gbBody);
            this.Controls.Add(this.tbEnd);
            this.Controls.Add(this.tbStart);
            this.Controls.Add(this.lblEnd);
            this.Controls.Add(this.lblStart);
            this.Controls.Add(this.TableLayoutPanel1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "unedRename";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Definice vzoru přejmenování";
            this.Load += new System.EventHandler(this.unedObvebexRename_Load);
            this.TableLayoutPanel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)this.nudBodyStart).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.nudBodyWidth).EndInit();
            this.gbBody.ResumeLayout(false);
            this.gbBody.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

    }
}
