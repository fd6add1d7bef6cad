/*
 * A docking window that hosts one picture box and forwards its paint, mouse, wheel and key events
 * to an attached canvas object, which does the drawing and input handling. The canvas is assigned
 * from outside through MyCanvas and starts as null; while it is null the handlers skip forwarding,
 * but the show, resize and key handlers still invalidate the picture box. Before a show, resize or
 * key event reaches the canvas, the picture box's current client size is passed to SetDrawingArea.
 */
using System;
using System.Windows.Forms;

using WeifenLuo.WinFormsUI.Docking;

namespace sellaTia.LongProfile
{
    public partial class unEdLPView : DockContent
    {
        internal PictureBox picPic;

        private sellaTiaLPCanvas m_Canvas;
        internal sellaTiaLPCanvas MyCanvas 
        { 
            get
            {
                return this.m_Canvas;
            } 
            set
            {
                this.m_Canvas = value;
            }
        }
        public unEdLPView()
        {
            InitializeComponent();
            // InitializeComponent attaches no wheel handler, so it is added here; the finalizer
            // detaches it.
            picPic.MouseWheel += new MouseEventHandler(picPic_MouseWheel);

            this.m_Canvas = null;
        }

        ~unEdLPView()
        {
            picPic.MouseWheel -= new MouseEventHandler(picPic_MouseWheel);

            this.m_Canvas = null;
        }

        private void unEdLPView_Shown(object sender, EventArgs e)
        {
            if(this.m_Canvas != null)
            {
                this.m_Canvas.SetDrawingArea(this.picPic.ClientRectangle.Width, this.picPic.ClientRectangle.Height);
                // On first show, after sizing, the canvas receives a Return key press with the
                // picture box as sender.
                this.m_Canvas.Event_KeyDown(this.picPic, new KeyEventArgs(Keys.Return));
            }
            this.picPic.Invalidate();
        }

        private void unEdLPView_Resize(object sender, EventArgs e)
        {
            if(this.m_Canvas != null)
            {
                this.m_Canvas.SetDrawingArea(this.picPic.ClientRectangle.Width, this.picPic.ClientRectangle.Height);
            }
            // The repaint is requested even with no canvas; picPic_Paint then draws only if one is
            // attached.
            this.picPic.Invalidate();
        }

        private void unEdLPView_KeyDown(object sender, KeyEventArgs e)
        {
            if(this.m_Canvas != null)
            {
                // KeyPreview, set in the designer, lets the form receive keys before its child
                // control does.
                this.m_Canvas.SetDrawingArea(this.picPic.ClientRectangle.Width, this.picPic.ClientRectangle.Height);
                this.m_Canvas.Event_KeyDown(sender, e);
            }
            this.picPic.Invalidate();
        }

        private void picPic_MouseDown(object sender, MouseEventArgs e)
        {
            if(this.m_Canvas != null)
                this.m_Canvas.Event_MouseDown(sender, e);
        }

        private void picPic_MouseHover(object sender, EventArgs e)
        {
            if(this.m_Canvas != null)
                this.m_Canvas.Event_MouseHover(sender, e);
        }

        private void picPic_MouseMove(object sender, MouseEventArgs e)
        {
            if(this.m_Canvas != null)
                this.m_Canvas.Event_MouseMove(sender, e);
        }

        private void picPic_MouseUp(object sender, MouseEventArgs e)
        {
            if (this.m_Canvas != null)
                this.m_Canvas.Event_MouseUp(sender, e);
        }

        private void picPic_MouseWheel(object sender, MouseEventArgs e)
        {
            if (this.m_Canvas != null)
                this.m_Canvas.Event_MouseWheel(sender, e);
        }

        private void picPic_Paint(object sender, PaintEventArgs e)
        {
            if (this.m_Canvas != null)
                this.m_Canvas.Event_Paint(sender, e);
        }
    }
}
