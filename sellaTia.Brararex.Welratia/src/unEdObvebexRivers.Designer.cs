namespace sellaTia.Brararex.Welratia
{
    partial class unEdObvebexRivers
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.SplitContainer1 = new System.Windows.Forms.SplitContainer();
            this.lbRivers = new System.Windows.Forms.ListBox();
            this.bSelect = new System.Windows.Forms.Button();
            this.bRename = new System.Windows.Forms.Button();
            this.cbBasicTypeDescription = new System.Windows.Forms.ComboBox();
            this.lblBasicTypeDescription = new System.Windows.Forms.Label();
            this.lblName = new System.Windows.Forms.Label();
            this.txtName = new System.Windows.Forms.TextBox();
            this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.bApply = new System.Windows.Forms.Button();
            this.bCancel = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.SplitContainer1)).BeginInit();
            this.SplitContainer1.Panel1.SuspendLayout();
            this.SplitContainer1.Panel2.SuspendLayout();
            this.SplitContainer1.SuspendLayout();
            this.TableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // SplitContainer1
            // 
            this.SplitContainer1.Location = new System.Drawing.Point(12, 12);
            this.SplitContainer1.Name = "SplitContainer1";
            // 
            // SplitContainer1.Panel1
            // 
            this.SplitContainer1.Panel1.Controls.Add(this.lbRivers);
            // 
            // SplitContainer1.Panel2
            // 
            this.SplitContainer1.Panel2.Controls.Add(this.bSelect);
            this.SplitContainer1.Panel2.Controls.Add(this.bRename);
            this.SplitContainer1.Panel2.Controls.Add(this.cbBasicTypeDescription);
            this.SplitContainer1.Panel2.Controls.Add(this.lblBasicTypeDescription);
            this.SplitContainer1.Panel2.Controls.Add(this.lblName);
            this.SplitContainer1.Panel2.Controls.Add(this.txtName);
            this.SplitContainer1.Size = new System.Drawing.Size(402, 252);
            this.SplitContainer1.SplitterDistance = 145;
            this.SplitContainer1.TabIndex = 0;
            // 
            // lbRivers
            // 
            this.lbRivers.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lbRivers.FormattingEnabled = true;
            this.lbRivers.Location = new System.Drawing.Point(0, 0);
            this.lbRivers.Name = "lbRivers";
            this.lbRivers.Size = new System.Drawing.Size(145, 252);
            this.lbRivers.Sorted = true;
            this.lbRivers.TabIndex = 0;
            this.lbRivers.SelectedIndexChanged += new System.EventHandler(this.lbRivers_SelectedIndexChanged);
            // 
            // bSelect
            // 
            this.bSelect.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.bSelect.Location = new System.Drawing.Point(3, 82);
            this.bSelect.Name = "bSelect";
            this.bSelect.Size = new System.Drawing.Size(115, 23);
            this.bSelect.TabIndex = 48;
            this.bSelect.Text = "Vybrat";
            this.bSelect.Click += new System.EventHandler(this.bSelect_Click);
            // 
            // bRename
            // 
            this.bRename.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.bRename.Location = new System.Drawing.Point(3, 111);
            this.bRename.Name = "bRename";
            this.bRename.Size = new System.Drawing.Size(115, 23);
            this.bRename.TabIndex = 47;
            this.bRename.Text = "Přejmenovat";
            this.bRename.Click += new System.EventHandler(this.bRename_Click);
            // 
            // cbBasicTypeDescription
            // 
            this.cbBasicTypeDescription.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbBasicTypeDescription.Enabled = false;
            this.cbBasicTypeDescription.FormattingEnabled = true;
            this.cbBasicTypeDescription.Location = new System.Drawing.Point(3, 55);
            this.cbBasicTypeDescription.Name = "cbBasicTypeDescription";
            this.cbBasicTypeDescription.Size = new System.Drawing.Size(250, 21);
            this.cbBasicTypeDescription.TabIndex = 46;
            // 
            // lblBasicTypeDescription
            // 
            this.lblBasicTypeDescription.AutoSize = true;
            this.lblBasicTypeDescription.Location = new System.Drawing.Point(3, 39);
            this.lblBasicTypeDescription.Name = "lblBasicTypeDescription";
            this.lblBasicTypeDescription.Size = new System.Drawing.Size(110, 13);
            this.lblBasicTypeDescription.TabIndex = 45;
            this.lblBasicTypeDescription.Text = "Základní specifikace:";
            // 
            // lblName
            // 
            this.lblName.AutoSize = true;
            this.lblName.Location = new System.Drawing.Point(3, 0);
            this.lblName.Name = "lblName";
            this.lblName.Size = new System.Drawing.Size(65, 13);
            this.lblName.TabIndex = 43;
            this.lblName.Text = "Název toku:";
            // 
            // txtName
            // 
            this.txtName.Location = new System.Drawing.Point(3, 16);
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(250, 20);
            this.txtName.TabIndex = 44;
            // 
            // TableLayoutPanel1
            // 
            this.TableLayoutPanel1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.TableLayoutPanel1.ColumnCount = 2;
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.Controls.Add(this.bApply, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.bCancel, 1, 0);
            this.TableLayoutPanel1.Location = new System.Drawing.Point(263, 274);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 1;
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.Size = new System.Drawing.Size(146, 29);
            this.TableLayoutPanel1.TabIndex = 2;
            // 
            // bApply
            // 
            this.bApply.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.bApply.Enabled = false;
            this.bApply.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.bApply.Location = new System.Drawing.Point(3, 3);
            this.bApply.Name = "bApply";
            this.bApply.Size = new System.Drawing.Size(67, 23);
            this.bApply.TabIndex = 0;
            this.bApply.Text = "OK";
            this.bApply.Click += new System.EventHandler(this.bApply_Click);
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
            this.bCancel.Text = "Cancel";
            this.bCancel.Click += new System.EventHandler(this.bCancel_Click);
            // 
            // unEdObvebexRivers
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(421, 315);
            this.Controls.Add(this.TableLayoutPanel1);
            this.Controls.Add(this.SplitContainer1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "unEdObvebexRivers";
            this.ShowIcon = false;
            this.Text = "unEdObvebexRivers";
            this.Load += new System.EventHandler(this.unEdObvebexRivers_Load);
            this.Resize += new System.EventHandler(this.unEdObvebexRivers_Resize);
            this.SplitContainer1.Panel1.ResumeLayout(false);
            this.SplitContainer1.Panel2.ResumeLayout(false);
            this.SplitContainer1.Panel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.SplitContainer1)).EndInit();
            this.SplitContainer1.ResumeLayout(false);
            this.TableLayoutPanel1.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.SplitContainer SplitContainer1;
        internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;
        internal System.Windows.Forms.Button bApply;
        internal System.Windows.Forms.Button bCancel;
        private System.Windows.Forms.ListBox lbRivers;
        internal System.Windows.Forms.Label lblName;
        internal System.Windows.Forms.TextBox txtName;
        internal System.Windows.Forms.ComboBox cbBasicTypeDescription;
        internal System.Windows.Forms.Label lblBasicTypeDescription;
        internal System.Windows.Forms.Button bRename;
        internal System.Windows.Forms.Button bSelect;
    }
}
