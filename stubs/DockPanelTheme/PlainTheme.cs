// Stand-in: DockPanelSuite 3.x shows no docked window until DockPanel.Theme is set, and its theme packages
// are not served. PlainTheme is the smallest theme over the served DockPanelSuite 3.1.1: it fills the
// Extender's factories with plain parts drawn in system colours (document and tool-window tabs, the tool-window
// caption, the auto-hide tabs, splitters, drag indicators and outline). The main window sets it once.
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using WeifenLuo.WinFormsUI.Docking;

namespace DockPanelTheme
{
    public class PlainTheme : ThemeBase
    {
        public PlainTheme()
        {
            var f = new Factories();
            Extender.DockWindowFactory = f;
            Extender.DockPaneCaptionFactory = f;
            Extender.DockPaneStripFactory = f;
            Extender.AutoHideStripFactory = f;
            Extender.AutoHideWindowFactory = f;
            Extender.PaneIndicatorFactory = f;
            Extender.PanelIndicatorFactory = f;
            Extender.DockOutlineFactory = f;
            Extender.DockIndicatorFactory = f;
            Extender.DockPaneSplitterControlFactory = f;
            Extender.WindowSplitterControlFactory = f;
            // DockPaneFactory and FloatWindowFactory have DockPanelSuite's own defaults.
        }

        // Shared drawing: a tab with its text, the selected one lighter; vertical text for side strips.
        internal static void DrawTab(Graphics g, Font font, Rectangle r, string text, bool selected, bool vertical = false)
        {
            g.FillRectangle(selected ? SystemBrushes.Window : SystemBrushes.ControlLight, r);
            g.DrawRectangle(SystemPens.ControlDark, r.X, r.Y, r.Width - 1, r.Height - 1);
            using (var sf = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center, Trimming = StringTrimming.EllipsisCharacter })
            {
                if (vertical) sf.FormatFlags = StringFormatFlags.DirectionVertical;
                g.DrawString(text, font, SystemBrushes.ControlText, r, sf);
            }
        }

        internal static void DrawClose(Graphics g, Rectangle r)
        {
            r.Inflate(-4, -4);
            g.DrawLine(SystemPens.ControlText, r.Left, r.Top, r.Right, r.Bottom);
            g.DrawLine(SystemPens.ControlText, r.Left, r.Bottom, r.Right, r.Top);
        }

        internal static int TextWidth(string text, Font font) => TextRenderer.MeasureText(text ?? "", font).Width + 12;

        class Factories : DockPanelExtender.IDockWindowFactory, DockPanelExtender.IDockPaneCaptionFactory,
            DockPanelExtender.IDockPaneStripFactory, DockPanelExtender.IAutoHideStripFactory,
            DockPanelExtender.IAutoHideWindowFactory, DockPanelExtender.IPaneIndicatorFactory,
            DockPanelExtender.IPanelIndicatorFactory, DockPanelExtender.IDockOutlineFactory,
            DockPanelExtender.IDockIndicatorFactory, DockPanelExtender.IDockPaneSplitterControlFactory,
            DockPanelExtender.IWindowSplitterControlFactory
        {
            public DockWindow CreateDockWindow(DockPanel dockPanel, DockState dockState) => new Window(dockPanel, dockState);
            public DockPaneCaptionBase CreateDockPaneCaption(DockPane pane) => new Caption(pane);
            public DockPaneStripBase CreateDockPaneStrip(DockPane pane) => new Strip(pane);
            public AutoHideStripBase CreateAutoHideStrip(DockPanel panel) => new AutoHideStrip(panel);
            public DockPanel.AutoHideWindowControl CreateAutoHideWindow(DockPanel panel) => new AutoHideWindow(panel);
            /// <summary>
            /// The theme argument is ignored by both indicator factories: every pane gets the same
            /// five-square cross and every panel side gets one square, all drawn by Indicator
            /// below.
            /// </summary>
            public DockPanel.IPaneIndicator CreatePaneIndicator(ThemeBase theme) => new Indicator(DockStyle.None);
            public DockPanel.IPanelIndicator CreatePanelIndicator(DockStyle style, ThemeBase theme) => new Indicator(style);
            public DockOutlineBase CreateDockOutline() => new Outline();
            public DockPanel.DockDragHandler.DockIndicator CreateDockIndicator(DockPanel.DockDragHandler handler) => new DockPanel.DockDragHandler.DockIndicator(handler);
            public DockPane.SplitterControlBase CreateSplitterControl(DockPane pane) => new DockPane.SplitterControlBase(pane);
            public SplitterBase CreateSplitterControl(ISplitterHost host) => new Splitter(host);
        }

        class Window : DockWindow
        {
            public Window(DockPanel dockPanel, DockState dockState) : base(dockPanel, dockState) { }
        }

        // The window an auto-hidden pane slides out in: the pane, and a splitter on its inner edge.
        class AutoHideWindow : DockPanel.AutoHideWindowControl
        {
            public AutoHideWindow(DockPanel panel) : base(panel) { }

            protected override void OnLayout(LayoutEventArgs e)
            {
                Rectangle pane = DisplayingRectangle, all = ClientRectangle;
                switch (DockState)
                {
                    case DockState.DockLeftAutoHide: m_splitter.Bounds = Rectangle.FromLTRB(pane.Right, 0, all.Right, all.Bottom); break;
                    case DockState.DockRightAutoHide: m_splitter.Bounds = Rectangle.FromLTRB(0, 0, pane.Left, all.Bottom); break;
                    case DockState.DockTopAutoHide: m_splitter.Bounds = Rectangle.FromLTRB(0, pane.Bottom, all.Right, all.Bottom); break;
                    default: m_splitter.Bounds = Rectangle.FromLTRB(0, 0, all.Right, pane.Top); break;
                }
                if (ActivePane != null) ActivePane.Bounds = pane;
                base.OnLayout(e);
            }
        }

        // Splitter between a docked window and the rest of the panel: dragging it resizes the window.
        class Splitter : SplitterBase
        {
            readonly ISplitterHost host;
            public Splitter(ISplitterHost host) { this.host = host; BackColor = SystemColors.Control; }
            protected override void StartDrag() => host.DockPanel.BeginDrag(host, RectangleToScreen(ClientRectangle));
        }

        // Tool-window caption: the caption text and a close button at the right.
        class Caption : DockPaneCaptionBase
        {
            public Caption(DockPane pane) : base(pane) { ResizeRedraw = true; }
            /// <summary>
            /// The caption offers only a close box, with no auto-hide pin or options button, so a
            /// tool window cannot be switched to auto-hide from its caption.
            /// </summary>
            Rectangle CloseBox => new Rectangle(Width - Height, 0, Height, Height);
            protected override int MeasureHeight() => Font.Height + 6;
            protected override void OnRefreshChanges() => Invalidate();

            protected override void OnPaint(PaintEventArgs e)
            {
                e.Graphics.FillRectangle(DockPane.IsActivated ? SystemBrushes.ActiveCaption : SystemBrushes.InactiveCaption, ClientRectangle);
                var text = new Rectangle(4, 0, Width - Height - 4, Height);
                TextRenderer.DrawText(e.Graphics, DockPane.CaptionText, Font, text, DockPane.IsActivated ? SystemColors.ActiveCaptionText : SystemColors.InactiveCaptionText,
                    TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis | TextFormatFlags.SingleLine);
                DrawClose(e.Graphics, CloseBox);
            }

            protected override void OnMouseUp(MouseEventArgs e)
            {
                if (e.Button == MouseButtons.Left && CloseBox.Contains(e.Location) && DockPane.ActiveContent != null) DockPane.CloseActiveContent();
                else base.OnMouseUp(e);
            }
        }

        // Tabs of a pane: documents along the top with a close button, tool windows along the bottom
        // (shown only when the pane holds more than one window).
        class Strip : DockPaneStripBase
        {
            public Strip(DockPane pane) : base(pane) { ResizeRedraw = true; }
            bool IsDocument => Appearance == DockPane.AppearanceStyle.Document;
            Rectangle CloseBox => new Rectangle(Width - Height, 0, Height, Height);
            protected override void OnRefreshChanges() => Invalidate();

            /// <summary>
            /// A tool-window pane holding a single window gets a strip of zero height, so no tab is
            /// shown. Document panes always show their strip.
            /// </summary>
            protected override int MeasureHeight() => IsDocument || Tabs.Count > 1 ? Font.Height + 8 : 0;
            /// <summary>
            /// Tabs never scroll: asking for a tab to be made visible only repaints, so a tab that
            /// does not fit stays clipped.
            /// </summary>
            protected override void EnsureTabVisible(IDockContent content) => Invalidate();

            Rectangle TabRect(int index)
            {
                int x = 0, right = IsDocument ? Width - Height : Width;
                for (int i = 0; i < index; i++) x += TextWidth(Tabs[i].Content.DockHandler.TabText, Font);
                int w = TextWidth(Tabs[index].Content.DockHandler.TabText, Font);
                // The width is cut to the room left before the close box and never goes below
                // zero. For example, with right at 200, a tab at x 180 that measures 60 gets width
                // 20, and a tab at x 230 gets width 0, so HitTest can never find it.
                return new Rectangle(x, 0, System.Math.Max(0, System.Math.Min(w, right - x)), Height);
            }

            protected override int HitTest(Point point)
            {
                for (int i = 0; i < Tabs.Count; i++)
                    if (TabRect(i).Contains(point)) return i;
                return -1;
            }

            protected override Rectangle GetTabBounds(Tab tab) => TabRect(Tabs.IndexOf(tab));

            public override GraphicsPath GetOutline(int index)
            {
                var path = new GraphicsPath();
                path.AddRectangle(index < 0 ? DockPane.RectangleToScreen(DockPane.ClientRectangle) : RectangleToScreen(TabRect(index)));
                return path;
            }

            protected override void OnPaint(PaintEventArgs e)
            {
                e.Graphics.FillRectangle(SystemBrushes.Control, ClientRectangle);
                for (int i = 0; i < Tabs.Count; i++)
                    DrawTab(e.Graphics, Font, TabRect(i), Tabs[i].Content.DockHandler.TabText, Tabs[i].Content == DockPane.ActiveContent);
                if (IsDocument && Tabs.Count > 0) DrawClose(e.Graphics, CloseBox);
            }

            protected override void OnMouseUp(MouseEventArgs e)
            {
                // The single close box at the strip's right edge closes only the active document.
                // Tabs have no close button of their own.
                if (IsDocument && e.Button == MouseButtons.Left && CloseBox.Contains(e.Location) && DockPane.ActiveContent != null) DockPane.CloseActiveContent();
                else base.OnMouseUp(e);
            }
        }

        // Tabs of auto-hidden windows along the four edges of the dock panel.
        class AutoHideStrip : AutoHideStripBase
        {
            public AutoHideStrip(DockPanel panel) : base(panel) { ResizeRedraw = true; }
            protected override int MeasureHeight() => Font.Height + 8;
            protected override void OnRefreshChanges() => Invalidate();

            static readonly DockState[] States = { DockState.DockTopAutoHide, DockState.DockBottomAutoHide, DockState.DockLeftAutoHide, DockState.DockRightAutoHide };

            IEnumerable<KeyValuePair<Tab, Rectangle>> TabRects()
            {
                foreach (var state in States)
                {
                    Rectangle strip = GetTabStripRectangle(state);
                    bool vertical = state == DockState.DockLeftAutoHide || state == DockState.DockRightAutoHide;
                    int pos = vertical ? strip.Top : strip.Left;
                    foreach (Pane pane in GetPanes(state))
                        foreach (Tab tab in pane.AutoHideTabs)
                        {
                            int len = TextWidth(tab.Content.DockHandler.TabText, Font);
                            yield return new KeyValuePair<Tab, Rectangle>(tab, vertical
                                ? new Rectangle(strip.Left, pos, strip.Width, len)
                                : new Rectangle(pos, strip.Top, len, strip.Height));
                            pos += len + 2;
                        }
                }
            }

            protected override IDockContent HitTest(Point point)
            {
                foreach (var t in TabRects())
                    if (t.Value.Contains(point)) return t.Key.Content;
                return null;
            }

            protected override Rectangle GetTabBounds(Tab tab)
            {
                foreach (var t in TabRects())
                    if (t.Key == tab) return t.Value;
                return Rectangle.Empty;
            }

            // The strip spans the whole panel and relies on a Region to leave the docked windows uncovered,
            // which Mono's child windows do not honour: it stays behind them and paints the rest as the panel.
            protected override void OnParentChanged(System.EventArgs e)
            {
                base.OnParentChanged(e);
                // On each layout of the parent, the strip is sent to the back unless it is already
                // the last child, which is the bottom of the Windows Forms z-order. This keeps the
                // docked windows drawn over it.
                if (Parent != null) Parent.Layout += (s, a) => { if (Parent != null && Parent.Controls.GetChildIndex(this) != Parent.Controls.Count - 1) SendToBack(); };
            }

            protected override void OnPaint(PaintEventArgs e)
            {
                using (var back = new SolidBrush(DockPanel.DockBackColor)) e.Graphics.FillRectangle(back, ClientRectangle);
                foreach (var state in States) e.Graphics.FillRectangle(SystemBrushes.Control, GetTabStripRectangle(state));
                foreach (var t in TabRects())
                    DrawTab(e.Graphics, Font, t.Value, t.Key.Content.DockHandler.TabText, t.Key.Content == DockPanel.ActiveAutoHideContent, t.Value.Height > t.Value.Width);
            }
        }

        // Drop targets shown while a window is dragged (the main window allows no dragging, nor does DockPanelSuite
        // under Mono): one square for a panel side, or for a pane a cross of five squares (Top, Left, Fill, Right, Bottom).
        class Indicator : Control, DockPanel.IPaneIndicator, DockPanel.IPanelIndicator
        {
            const int Size1 = 32;
            readonly KeyValuePair<DockStyle, Rectangle>[] cells;
            DockStyle status = DockStyle.None;

            static KeyValuePair<DockStyle, Rectangle> Cell(DockStyle style, int column, int row) =>
                new KeyValuePair<DockStyle, Rectangle>(style, new Rectangle(column * Size1, row * Size1, Size1, Size1));

            public Indicator(DockStyle side)
            {
                cells = side != DockStyle.None ? new[] { Cell(side, 0, 0) } : new[] { Cell(DockStyle.Top, 1, 0),
                    Cell(DockStyle.Left, 0, 1), Cell(DockStyle.Fill, 1, 1), Cell(DockStyle.Right, 2, 1), Cell(DockStyle.Bottom, 1, 2) };
                Size = side != DockStyle.None ? new Size(Size1, Size1) : new Size(3 * Size1, 3 * Size1);
            }

            public GraphicsPath DisplayingGraphicsPath
            {
                get
                {
                    var path = new GraphicsPath();
                    foreach (var c in cells) path.AddRectangle(c.Value);
                    return path;
                }
            }

            public DockStyle Status { get => status; set { status = value; Invalidate(); } }

            public DockStyle HitTest(Point pt)
            {
                Point p = PointToClient(pt);
                foreach (var c in cells)
                    if (Visible && c.Value.Contains(p)) return c.Key;
                return DockStyle.None;
            }

            protected override void OnPaint(PaintEventArgs e)
            {
                foreach (var c in cells)
                {
                    e.Graphics.FillRectangle(c.Key == status ? SystemBrushes.Highlight : SystemBrushes.ControlLight, c.Value);
                    e.Graphics.DrawRectangle(SystemPens.ControlDark, c.Value.X, c.Value.Y, c.Value.Width - 1, c.Value.Height - 1);
                }
            }
        }

        // Where a dragged window would land: a translucent frame over that area.
        class Outline : DockOutlineBase
        {
            readonly Form frame = new Form
            {
                FormBorderStyle = FormBorderStyle.None, ShowInTaskbar = false, TopMost = true,
                StartPosition = FormStartPosition.Manual, BackColor = SystemColors.Highlight, Opacity = 0.4
            };

            protected override void OnShow()
            {
                Rectangle r;
                if (DockTo == null) r = FloatWindowBounds;
                else
                {
                    r = DockTo.RectangleToScreen(DockTo.ClientRectangle);
                    if (Dock == DockStyle.Left || Dock == DockStyle.Right) { r.Width /= 2; if (Dock == DockStyle.Right) r.X += r.Width; }
                    else if (Dock == DockStyle.Top || Dock == DockStyle.Bottom) { r.Height /= 2; if (Dock == DockStyle.Bottom) r.Y += r.Height; }
                }
                frame.Bounds = r;
                frame.Show();
            }

            protected override void OnClose() => frame.Hide();
        }
    }
}
