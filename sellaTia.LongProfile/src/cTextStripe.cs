/*
 * Holds a horizontal band of vertical text labels that share one font and are drawn at the band's
 * mid-height py. Callers fill list_of_text with cVerticalText items and set their widths, then
 * call AlignTextByPosition. That method sorts the labels by original stationing and pushes each
 * one right so it starts no earlier than the previous label ends.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using WeifenLuo.WinFormsUI.Docking;

namespace sellaTia.LongProfile
{
    internal class cTextStripe
    {
        private float m_py_upper;
        private float m_py_lower;
        private float m_py;
        private Font m_f;
        private List<cVerticalText> m_list_of_text;

        internal cTextStripe(float py_upper, float py_lower, Font f)
        {
            m_py_upper = py_upper;
            m_py_lower = py_lower;
            // py is the midpoint of the two bounds; for example, upper 100 and lower 140 give 120.
            m_py = (py_upper + py_lower) / 2;
            m_f = f;
            m_list_of_text = new List<cVerticalText>();
        }

        ~cTextStripe()
        {
            m_f.Dispose();
            m_f = null;
            m_list_of_text.Clear();
            m_list_of_text = null;
        }

        public float py
        {
            get { return m_py; }
        }
        public Font f
        {
            get { return m_f; }
        }
        public List<cVerticalText> list_of_text
        {
            get { return m_list_of_text; }
        }

        /// <summary>
        /// Labels are sorted by px_original rather than px, so the order stays tied to the stations
        /// even after earlier calls have shifted them.
        /// </summary>
        public void AlignTextByPosition()
        {
            // An empty list is left as is, since reading index 0 would otherwise fail.
            if (m_list_of_text.Count > 0)
            {
                m_list_of_text.Sort(CompareVerticalTextByPosition);
                float endln = m_list_of_text[0].right;
                for (int i = 1, loopTo = m_list_of_text.Count - 1; i <= loopTo; i++)
                {
                    // An overlapping label moves right by the overlap: a previous right of 50 and
                    // this left of 46 set left to 50, which moves px by 4. Later labels compare
                    // against this shifted right, so shifts cascade along the stripe, and labels
                    // only ever move right.
                    if (m_list_of_text[i].left < endln)
                    {
                        m_list_of_text[i].left = endln;
                    }
                    endln = m_list_of_text[i].right;
                }
            }
        }
        private int CompareVerticalTextByPosition(cVerticalText vt1, cVerticalText vt2)
        {
            // "Less than zero: This instance precedes obj in the sort order.
            // Zero: This instance occurs in the same position in the sort order as obj.
            // Greater than zero: This instance follows obj in the sort order."
            return vt1.px_original.CompareTo(vt2.px_original);
        }
    }
}
