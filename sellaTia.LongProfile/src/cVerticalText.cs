/*
 * Describes one vertical label at a station along the profile: its original stationing and
 * elevation, a movable x position px, its own copy of the alignment settings, and a brush. The
 * caller sets the width, which is floored to whole units. The width and sf.LineAlignment together
 * place the left and right edges around px: Near puts the left edge at px, Center centres the
 * label on px, and any other value puts the right edge at px. cTextStripe reads these edges and
 * sets left to shift overlapping labels.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using WeifenLuo.WinFormsUI.Docking;

namespace sellaTia.LongProfile
{
    internal class cVerticalText
    {
        private string m_text;
        private float m_px_original;
        private float m_py_original;
        private float m_px;
        private StringFormat m_sf;
        private Brush m_b;
        private float m_width;

        internal cVerticalText(string text, float stationing, float elevation, StringFormat sf, Brush b)
        {
            m_text = text;
            m_px_original = stationing;
            m_py_original = elevation;
            m_px = stationing;
            // The new StringFormat copies only Alignment and LineAlignment from the passed one, so
            // later changes to the caller's format do not reach this label.
            m_sf = new StringFormat();
            m_sf.Alignment = sf.Alignment;
            m_sf.LineAlignment = sf.LineAlignment;
            m_b = b;
            // Width starts at 0, so until it is set, left and right both equal px.
            m_width = 0;
        }

        ~cVerticalText()
        {
            sf.Dispose();
            sf = null;
        }

        public string text
        {
            get { return m_text; }
            set { m_text = value; }
        }
        internal float px_original
        {
            get { return m_px_original; }
        }
        internal float py_original
        {
            get { return m_py_original; }
        }
        public float px
        {
            get { return m_px; }
        }
        public StringFormat sf
        {
            get { return m_sf; }
            set { m_sf = value; }
        }
        public Brush b
        {
            get { return m_b; }
        }
        public float width
        {
            get { return m_width; }
            set
            {
                // Math.Floor drops the fraction, so 37.8 stores 37; Convert.ToInt32 throws an
                // OverflowException for values outside the int range.
                int width_int = Convert.ToInt32(Math.Floor(value));
                m_width = width_int;
            }
        }
        public float left
        {
            get
            {
                if (sf.LineAlignment == StringAlignment.Near)
                {
                    return m_px;
                }
                else if (sf.LineAlignment == StringAlignment.Center)
                {
                    return m_px - (m_width / 2);
                }
                else
                {
                    return m_px - m_width;
                }
            }
            // The setter inverts the getter: with Center alignment, setting left to 20 with a
            // width of 10 puts px at 25.
            set
            {
                if (sf.LineAlignment == StringAlignment.Near)
                {
                    m_px = value;
                }
                else if (sf.LineAlignment == StringAlignment.Center)
                {
                    m_px = value + (m_width / 2);
                }
                else
                {
                    m_px = value + m_width;
                }
            }
        }
        public float right
        {
            get
            {
                if (sf.LineAlignment == StringAlignment.Near)
                {
                    return m_px + m_width;
                }
                else if (sf.LineAlignment == StringAlignment.Center)
                {
                    return m_px + (m_width / 2);
                }
                else
                {
                    return m_px;
                }
            }
        }
    }
}
