namespace sellaTia.LongProfile
{
    partial class unEdLPView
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(unEdLPView));
            this.picPic = new System.Windows.Forms.PictureBox();
            ((System.ComponentModel.ISupportInitialize)(this.picPic)).BeginInit();
            this.SuspendLayout();
            // 
            // picPic
            // 
            this.picPic.Dock = System.Windows.Forms.DockStyle.Fill;
            this.picPic.Location = new System.Drawing.Point(0, 0);
            this.picPic.Name = "picPic";
            this.picPic.Size = new System.Drawing.Size(506, 327);
            this.picPic.TabIndex = 7;
            this.picPic.TabStop = false;
            this.picPic.Paint += new System.Windows.Forms.PaintEventHandler(this.picPic_Paint);
            this.picPic.MouseDown += new System.Windows.Forms.MouseEventHandler(this.picPic_MouseDown);
            this.picPic.MouseHover += new System.EventHandler(this.picPic_MouseHover);
            this.picPic.MouseMove += new System.Windows.Forms.MouseEventHandler(this.picPic_MouseMove);
            this.picPic.MouseUp += new System.Windows.Forms.MouseEventHandler(this.picPic_MouseUp);
            // 
            // unEdLPView
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(506, 327);
            this.Controls.Add(this.picPic);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.Margin = new System.Windows.Forms.Padding(2);
            this.Name = "unEdLPView";
            this.TabText = "";
            this.Text = "unEdLPView";
            this.Shown += new System.EventHandler(this.unEdLPView_Shown);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.unEdLPView_KeyDown);
            this.Resize += new System.EventHandler(this.unEdLPView_Resize);
            ((System.ComponentModel.ISupportInitialize)(this.picPic)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
