/*
 * Draws a longitudinal profile of a chain of links and nodes into a cached bitmap, and turns
 * keyboard and mouse input into zoom, pan, hover highlighting and edit or context-menu requests.
 * The host passes in the node list, the link chain and the table definitions through the setters,
 * then calls ShowAll or Refresh. Every view change ends in Redraw, which repaints m_Bmp;
 * Event_Paint then copies that bitmap to the control and draws the hovered and function-range
 * nodes on top. The visible window m_ZoomRect is kept in paper units, and RecalculateScaleRate
 * derives m_ScaleRate, the pixels per paper unit, from that window and the drawing area. Status
 * text, edit requests and context menus go back to the host through the events, and DXF export and
 * data checks reuse the same section data.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using System.Drawing.Drawing2D;

using System.Linq;

namespace sellaTia.LongProfile
{
    internal partial class sellaTiaLPCanvas
    {
        #region EventDeclaration
        /// <summary>
        /// Status texts raised from Event_MouseMove: stationing and elevation under the cursor, the
        /// paper position, and details of the hovered node or link, which is empty when nothing is
        /// hit.
        /// </summary>
        internal event EventType_Info OnEvent_ShowStatusInfo;
        internal event EventType_Info OnEvent_ShowStationingInfo;
        internal event EventType_Info OnEvent_ShowElevationInfo;
        internal event EventType_Info OnEvent_ShowPaperPositionInfo;
        /// <summary>
        /// Raised on left-button release with the hovered node or link; the node wins when both are
        /// set.
        /// </summary>
        internal event EventType_Edit_Object OnEvent_EditNode;
        internal event EventType_Edit_Object OnEvent_EditLink;
        /// <summary>
        /// Raised on right-button release with the release pixel, plus the name and parent table of
        /// the hovered node, or else of the hovered link.
        /// </summary>
        internal event EventType_ContextMenu OnEvent_ContextMenu; //(System.Drawing.Point Location, string SelectedName, string ParentTable)
        #endregion EventDeclaration

        #region variables

        /// <summary>
        /// Shared with the host through SetListOfNodes; Redraw does nothing while it is null or
        /// empty.
        /// </summary>
        private List<cNode> m_ListOfNodes;
        /// <summary>
        /// Ordered links of the section. ZoomAll starts at the EndNode of index 0 and walks back
        /// through LinkIn, and the last link's StartNode gives the final stationing used by the
        /// zoom and grid views.
        /// </summary>
        internal List<cLink> m_LongitudinalSectionDefinition;
        private string m_LongSectionCaption;
        /// <summary>
        /// Drawing-area size in pixels; it starts at the primary screen size until SetDrawingArea
        /// is called.
        /// </summary>
        private float m_width;
        private float m_height;
        private float m_px_in_mm;

        private cSettingsOfLP m_Settings;
        /// <summary>
        /// Visible window in paper units. Most rectangles assigned to it come from FromLTRB(left,
        /// upper, right, lower), so Top holds the greater vertical value and Height is negative;
        /// the code reads Top and Bottom rather than Y and Height.
        /// </summary>
        private RectangleF m_ZoomRect;
        /// <summary>
        /// Pixels per paper unit, set by RecalculateScaleRate. It stays 0 until then, and while it
        /// is 0 the wheel and middle-drag handlers do nothing.
        /// </summary>
        private double m_ScaleRate;
        /// <summary>
        /// Elevation extremes in metres, found by ZoomAll along the section.
        /// </summary>
        private float m_MinH;
        private float m_MaxH;

        /// <summary>
        /// Cached picture of the whole view, sized to the page size in the constructor and
        /// repainted by Redraw.
        /// </summary>
        private Bitmap m_Bmp;
        private Pen m_StandardPen;
        private SolidBrush m_StandardBrush;
        private Pen m_FunctionPen;
        private Pen m_DataCheckPen;

        /// <summary>
        /// Pixel where the middle button went down; it anchors the drag preview and the final pan.
        /// </summary>
        private Point m_HlpPoint;
        /// <summary>
        /// Node or link under the cursor at the last mouse move. Event_Paint draws it highlighted,
        /// and the edit and context-menu events use it.
        /// </summary>
        private cNode m_SelectedNode;
        private cLink m_SelectedLink;
        /// <summary>
        /// Link indices chosen for a function preview, with -1 meaning none; SetFunctionStartIndex
        /// and SetFunctionEndIndex give the accepted ranges.
        /// </summary>
        private int m_StartIndex;
        private int m_EndIndex;

        /// <summary>
        /// Grid extent in metres, with stationing across and elevation up; the zoom methods convert
        /// it to paper units.
        /// </summary>
        private RectangleF m_GridRect;
        private int m_Grid_VerticalStep;
        private int m_Grid_HorizontalStep;
        private float m_MaxHeightByTables;
        private float m_MinHeightByTables;

        private List<PointF> m_ListOfStationingReferencePlanePoints;
        private Dictionary<string, cTable> m_Def_NodeTables;
        private Dictionary<string, cTable> m_Def_LinkTables;

        /// <summary>
        /// Function type and value passed in with the start or end index; the constructor resets
        /// them to None and -1.
        /// </summary>
        private enumFunctionType m_DrawFuncionEffect;
        private float m_ValueOfFunctionEffect;

        /// <summary>
        /// Results of the last data check. They are emptied at the start of each check and by
        /// DataCheckClear, and drawn only when not printing.
        /// </summary>
        private List<string> m_DataCheckNodes;
        private List<string> m_DataCheckLinks;

        /// <summary>
        /// Legend text gathered while link tables are drawn; it is emptied at the start of each
        /// link-table pass in Redraw.
        /// </summary>
        private List<string> m_LegendOfLinkTableText;

        /// <summary>
        /// Vertical text gathered per integer key while node tables are drawn. It is cleared at the
        /// start of each Redraw's node pass and drawn after the node tables.
        /// </summary>
        private Dictionary<int, cTextStripe> m_DictionaryOfVerticalText;
        #endregion variables

        /// <summary>
        /// Sets defaults only; nothing is drawn until the setters and ShowAll or Refresh run. The
        /// zoom rectangle starts at the origin with the page width and height, and the cached
        /// bitmap takes that size.
        /// </summary>
        internal sellaTiaLPCanvas(cSettingsOfLP MySettings)
        {
            m_ListOfNodes = null;
            m_LongitudinalSectionDefinition = null;
            m_LongSectionCaption = string.Empty;
            m_width = Screen.PrimaryScreen.Bounds.Width;
            m_height = Screen.PrimaryScreen.Bounds.Height;
            // Pixels per millimetre from the main module; Redraw refreshes this value from the
            // bitmap's Graphics.
            m_px_in_mm = sellaTiaLPMain.Get_NoPxInMM_X();
            m_Settings = MySettings;

            m_ZoomRect.Width = m_Settings.PageSize.Width;
            m_ZoomRect.Height = m_Settings.PageSize.Height;
            m_Bmp = new Bitmap((int)m_ZoomRect.Width, (int)m_ZoomRect.Height);
            m_StandardPen = new Pen(System.Drawing.Color.Black, 1F);
            m_StandardBrush = new SolidBrush(Color.White);

            // Dashed magenta pen for the function preview; the red pen below draws the data-check
            // marks.
            m_FunctionPen = new Pen(System.Drawing.Color.Fuchsia, 2F);
            m_FunctionPen.DashStyle = DashStyle.Dash;

            m_DataCheckPen = new Pen(System.Drawing.Color.Red, 2F);

            m_SelectedNode = null;
            m_SelectedLink = null;
            m_StartIndex = -1;
            m_EndIndex = -1;
            m_ListOfStationingReferencePlanePoints = new List<PointF>();
            m_Def_NodeTables = null;
            m_Def_LinkTables = null;

            m_DrawFuncionEffect = enumFunctionType.None;
            m_ValueOfFunctionEffect = -1F;

            m_DataCheckNodes = new List<string>();
            m_DataCheckLinks = new List<string>();

            m_LegendOfLinkTableText = new List<string>();

            m_DictionaryOfVerticalText = new Dictionary<int, cTextStripe>();
        }
        /// <summary>
        /// Releases the GDI+ bitmap, pens and brush created in the constructor.
        /// </summary>
        ~sellaTiaLPCanvas()
        {
            m_Bmp.Dispose();
            m_Bmp = null;
            m_StandardPen.Dispose();
            m_StandardPen = null;
            m_StandardBrush.Dispose();
            m_StandardBrush = null;

            m_FunctionPen.Dispose();
            m_FunctionPen = null;
            m_DataCheckPen.Dispose();
            m_DataCheckPen = null;
        }

        #region public_members
        /// <summary>
        /// Keeps the caller's list itself, not a copy, because ref only changes how the reference
        /// is passed. Later edits by the host therefore show on the next Redraw. This setter does
        /// not redraw.
        /// </summary>
        internal void SetListOfNodes(ref List<cNode> ListOfNodes)
        {
            m_ListOfNodes = ListOfNodes;
        }

        /// <summary>
        /// Shares the caller's link list in the same way as SetListOfNodes; call ShowAll or Refresh
        /// afterwards to see it.
        /// </summary>
        internal void SetLongitudinalSectionDefinition(ref List<cLink> LongitudinalSectionDefinition)
        {
            m_LongitudinalSectionDefinition = LongitudinalSectionDefinition;
        }

        /// <summary>
        /// Unlike the list setters, this redraws at once; the caption is printed through the
        /// profile-name direct label when that label is shown.
        /// </summary>
        internal void SetLongitudinalSectionCaption(string caption_text)
        {
            m_LongSectionCaption = caption_text;
            Redraw();
        }

        /// <summary>
        /// The index is kept only while a node list is loaded; otherwise -1 turns the highlight
        /// off. It is not range-checked, and Event_Paint reads the EndNode of the link at this
        /// index, so it must lie between 0 and Count - 1 of the section.
        /// </summary>
        internal void SetFunctionStartIndex(int index, enumFunctionType function_type, float function_value)
        {
            if (m_ListOfNodes != null && m_ListOfNodes.Count > 0)
            {
                m_StartIndex = index;
            }
            else
            {
                m_StartIndex = -1;
            }
            m_DrawFuncionEffect = function_type;
            m_ValueOfFunctionEffect = function_value;
            Redraw();
        }

        /// <summary>
        /// Works like SetFunctionStartIndex, but Event_Paint reads the StartNode of the link at
        /// index - 1, so the end index must lie between 1 and Count. A value of Count marks the
        /// last link's StartNode.
        /// </summary>
        internal void SetFunctionEndIndex(int index, enumFunctionType function_type, float function_value)
        {
            if (m_ListOfNodes != null && m_ListOfNodes.Count > 0)
            {
                m_EndIndex = index;
            }
            else
            {
                m_EndIndex = -1;
            }
            m_DrawFuncionEffect = function_type;
            m_ValueOfFunctionEffect = function_value;
            Redraw();
        }

        /// <summary>
        /// Takes the new pixel size and redraws. The zoom window keeps its paper extent, and
        /// RecalculateScaleRate, run by Redraw, widens one axis to match the new proportions.
        /// </summary>
        internal void SetDrawingArea(float width, float height)
        {
            m_width = width;
            m_height = height;
            Redraw();
        }

        /// <summary>
        /// Replacing the settings redraws at once but keeps the current zoom window.
        /// </summary>
        internal cSettingsOfLP Settings
        {
            get { return m_Settings; }
            set
            {
                m_Settings = value;
                Redraw();
            }
        }

        /// <summary>
        /// Table definitions are shared, not copied. Redraw iterates both dictionaries, so both
        /// must be set before the first Redraw with nodes.
        /// </summary>
        internal void SetNodeTablesDef(ref Dictionary<string, cTable> Def_NodeTables)
        {
            m_Def_NodeTables = Def_NodeTables;
        }

        internal void SetLinkTablesDef(ref Dictionary<string, cTable> Def_LinkTables)
        {
            m_Def_LinkTables = Def_LinkTables;
        }

        /// <summary>
        /// Fits the view to the section and repaints the bitmap; with no links it does nothing and
        /// the old view stays. Neither this method nor Refresh invalidates the control, so the host
        /// must repaint it.
        /// </summary>
        internal void ShowAll()
        {
            if (m_LongitudinalSectionDefinition != null && m_LongitudinalSectionDefinition.Count > 0)
            {
                ZoomAll();
                Redraw();
            }
        }

        /// <summary>
        /// Repaints using the current zoom window.
        /// </summary>
        internal void Refresh()
        {
            if (m_LongitudinalSectionDefinition != null && m_LongitudinalSectionDefinition.Count > 0)
            {
                Redraw();
            }
        }

        internal void BitmapToClipboard()
        {
            if (m_LongitudinalSectionDefinition != null && m_LongitudinalSectionDefinition.Count > 0)
            {
                // The copy is sized to the drawing area while m_Bmp is drawn at its own size, so
                // the image is cropped, or left with an empty margin, when the two sizes differ.
                Bitmap mBmp = new Bitmap((int)m_width, (int)m_height);
                Graphics g = Graphics.FromImage(mBmp);
                Rectangle NewRect = Rectangle.FromLTRB(0, 0, m_Bmp.Width, m_Bmp.Height);
                g.DrawImage(m_Bmp, NewRect);
                g.Dispose();
                if (mBmp != null)
                {
                    Clipboard.Clear();
                    Clipboard.SetImage(mBmp);
                }
            }
        }

        /// <summary>
        /// Writes the profile as a DXF text file. The calls run in a fixed order: header with the
        /// layer table, start of the entity section, the entities from DXF_Redraw, end of the
        /// section, file finish, then save.
        /// </summary>
        internal void DXFToFile(string file_name)
        {
            StringBuilder m_FileContent = new StringBuilder();
            PointF m_CMax = new PointF(0F, 0F);
            PointF m_CMin = new PointF(100F, 100F);

            // Each of these names is declared as a layer in the header before any entity is
            // written.
            List<string> mDXFLayers = new List<string> { "PageEdgesAndMargins", "Grid", "AxisPlaneScale", "Node", "Link", "NodeLabel", "LinkLabel", "NodeTable", "LinkTable", "IndependentText" };
            sellaTiaLPDXF.CreateDXFRecord(ref m_FileContent, m_CMax, m_CMin, mDXFLayers);

            sellaTiaLPDXF.StartEntitySection(ref m_FileContent);

            DXF_Redraw(ref m_FileContent);

            sellaTiaLPDXF.EndEntitySection(ref m_FileContent);

            sellaTiaLPDXF.FinishDXFRecord(ref m_FileContent);
            sellaTiaLPDXF.SaveDataIntoFile(m_FileContent, file_name);
        }

        /// <summary>
        /// Opens the modal data-check settings dialog for a loaded section. A check definition for
        /// the current format is built only while FceLinkBool is still null, so an earlier
        /// definition is kept. For any other format no definition is built, but the dialog still
        /// opens.
        /// </summary>
        internal void DataCheckSettings()
        {
            if (m_LongitudinalSectionDefinition != null && m_LongitudinalSectionDefinition.Count > 0)
            {
                if (sellaTiaLPMain.FormatType == enumFormatType.SewerGravity ||
                    sellaTiaLPMain.FormatType == enumFormatType.SewerDelivery)
                {
                    if (sellaTiaLPMain.FceLinkBool == null)
                    {
                        sellaTiaLPMain.DataCheckDefinition_Sewer();
                    }
                }
                else if (sellaTiaLPMain.FormatType == enumFormatType.WaterSupply)
                {
                    if (sellaTiaLPMain.FceLinkBool == null)
                    {
                        sellaTiaLPMain.DataCheckDefinition_Water();
                    }
                }
                else if (sellaTiaLPMain.FormatType == enumFormatType.River)
                {
                    if (sellaTiaLPMain.FceLinkBool == null)
                    {
                        sellaTiaLPMain.DataCheckDefinition_River();
                    }
                }
                unEdLPDataCheck DataCheckDialog = new unEdLPDataCheck();
                DataCheckDialog.ShowDialog();
            }
        }

        /// <summary>
        /// Runs the check for the current format from scratch, then redraws so DrawDataCheckResult
        /// shows the marks. For a format other than the three handled here, the results stay empty.
        /// </summary>
        internal void DataCheckAndReport()
        {
            if (m_LongitudinalSectionDefinition != null && m_LongitudinalSectionDefinition.Count > 0)
            {
                m_DataCheckNodes.Clear();
                m_DataCheckLinks.Clear();

                if (sellaTiaLPMain.FormatType == enumFormatType.SewerGravity ||
                    sellaTiaLPMain.FormatType == enumFormatType.SewerDelivery)
                {
                    SewerDataCheck();
                }
                else if (sellaTiaLPMain.FormatType == enumFormatType.WaterSupply)
                {
                    WaterSupplyDataCheck();
                }
                else if(sellaTiaLPMain.FormatType == enumFormatType.River)
                {
                    RiverDataCheck();
                }
                Redraw();
            }
        }

        /// <summary>
        /// Clears the marks and redraws, even when no section is loaded.
        /// </summary>
        internal void DataCheckClear()
        {
            m_DataCheckNodes.Clear();
            m_DataCheckLinks.Clear();
            Redraw();
        }

        #region canvas_events
        /// <summary>
        /// Each key steps the view by a tenth of the current window. Minus zooms out and plus zooms
        /// in by a tenth on each side, the arrows and Page Up/Down slide the window, Enter fits
        /// everything, and Home or End jump to the grid's left or right end. For a window 2000
        /// units wide, each step is 200 units. Any other key changes nothing and skips the redraw.
        /// </summary>
        internal void Event_KeyDown(object sender, KeyEventArgs e)
        {
            bool bChanges = true;
            // Abs is needed because Top is greater than Bottom in the zoom rectangle.
            float dxPlus = (float)Math.Abs((m_ZoomRect.Right - m_ZoomRect.Left) / 10);
            float dyPlus = (float)Math.Abs((m_ZoomRect.Top - m_ZoomRect.Bottom) / 10);
            switch (e.KeyCode)
            {
                case Keys.Subtract:
                    // ChangeZoomByValue moves left and bottom by the first pair and right and top
                    // by the second. Opposite signs grow or shrink the window; equal signs slide
                    // it.
                    ChangeZoomByValue(-1F * dxPlus, -1F * dyPlus, dxPlus, dyPlus);
                    break;
                case Keys.Add:
                    ChangeZoomByValue(dxPlus, dyPlus, -1F * dxPlus, -1F * dyPlus);
                    break;
                case Keys.Down:
                case Keys.Next:
                    ChangeZoomByValue(0F, dyPlus, 0F, dyPlus);
                    break;
                case Keys.Up:
                case Keys.Prior:
                    ChangeZoomByValue(0F, -1F * dyPlus, 0F, -1F * dyPlus);
                    break;
                case Keys.Left:
                    ChangeZoomByValue(dxPlus, 0F, dxPlus, 0F);
                    break;
                case Keys.Right:
                    ChangeZoomByValue(-1F * dxPlus, 0F, -1F * dxPlus, 0F);
                    break;
                case Keys.Return:
                    ZoomAll();
                    break;
                case Keys.Home:
                    ZoomGridFromLeft();
                    // dxPlus and dyPlus were taken before the jump, so this widens the grid view
                    // by a fiftieth of the previous window on each side.
                    ChangeZoomByValue(-1F * dxPlus / 5, -1F * dyPlus / 5, dxPlus / 5, dyPlus / 5);
                    break;
                case Keys.End:
                    ZoomGridFromRight();
                    ChangeZoomByValue(-1F * dxPlus / 5, -1F * dyPlus / 5, dxPlus / 5, dyPlus / 5);
                    break;
                default:
                    bChanges = false;
                    break;
            }
            if (bChanges)
            {
                // ChangeZoomByValue leaves m_ScaleRate stale; Redraw recalculates it before
                // drawing.
                Redraw();
                InvalidateSender(sender);
            }
        }

        /// <summary>
        /// Only the middle button is recorded; it anchors the pan handled in Event_MouseMove and
        /// Event_MouseUp.
        /// </summary>
        internal void Event_MouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Middle)
            {
                m_HlpPoint = e.Location;
            }
        }

        internal void Event_MouseHover(object sender, EventArgs e)
        {
            FocusToSender(sender);
        }

        /// <summary>
        /// Converts the cursor pixel to paper units and then to metres, and reports both. A node
        /// hit takes priority; links are searched only when no node is under the cursor. The
        /// control is invalidated only when the hover target changed and no button is held, so
        /// Event_Paint redraws the highlight without a full Redraw.
        /// </summary>
        internal void Event_MouseMove(object sender, MouseEventArgs e)
        {
            PointF mPoint;
            mPoint = new PointF();
            float mpxx = 0F, mpxy = 0F;            
            RecalculatePixelsToUnits(e.Location.X, e.Location.Y, ref mpxx, ref mpxy);
            // Paper units are divided by 10 for display.
            OnEvent_ShowPaperPositionInfo(string.Format("paper position: {0:n0};{1:n0}", mpxx / 10F, mpxy / 10F));

            float mX2 = 0F, mY2 = 0F;
            Recalculate10MMToMeters(mpxx, mpxy, ref mX2, ref mY2);
            mPoint.X = mX2;
            mPoint.Y = mY2;
            OnEvent_ShowStationingInfo(string.Format("stationing: {0:n1}", mPoint.X));
            OnEvent_ShowElevationInfo(string.Format("elevation: {0:n2}", mPoint.Y));
            // Clears the status first; a hit below overwrites it.
            OnEvent_ShowStatusInfo(string.Empty);
            bool bInvalidate = false;
            cNode mTmpSelectedNode = GetNodeByPoint(mPoint);
            if (m_SelectedNode != mTmpSelectedNode)
            {
                bInvalidate = true;
                m_SelectedNode = mTmpSelectedNode;
            }
            if (m_SelectedNode != null)
            {
                OnEvent_ShowStatusInfo(GetInfo_Node(m_SelectedNode));
            }
            else
            {
                cLink mTmpSelectedLink = GetLinkByPoint(mPoint);
                if (m_SelectedLink != mTmpSelectedLink)
                {
                    bInvalidate = true;
                    m_SelectedLink = mTmpSelectedLink;
                }
                if (m_SelectedLink != null)
                {
                    OnEvent_ShowStatusInfo(GetInfo_Link(m_SelectedLink));
                }
            }
            if (e.Button == MouseButtons.None && bInvalidate)
            {
                InvalidateSender(sender);
            }
            else if (e.Button == MouseButtons.Middle)
            {
                // While the middle button drags, the cached bitmap is drawn offset by the drag
                // distance as a live preview; the window itself moves only on release.
                float x = e.Location.X - m_HlpPoint.X;
                float y = e.Location.Y - m_HlpPoint.Y;
                Graphics g = CreateGraphicFromSender(sender);
                if (g != null)
                {
                    g.DrawImage(m_Bmp, x, y, m_Bmp.Width, m_Bmp.Height);
                    g.Dispose();
                }
            }
        }

        /// <summary>
        /// Left release asks the host to edit the hovered object, right release opens its context
        /// menu, and middle release finishes the pan.
        /// </summary>
        internal void Event_MouseUp(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                if (m_SelectedNode != null)
                {
                    OnEvent_EditNode(m_SelectedNode);
                }
                else if (m_SelectedLink != null)
                {
                    OnEvent_EditLink(m_SelectedLink);
                }
            }
            else if (e.Button == MouseButtons.Middle)
            {
                if (m_ScaleRate != 0)
                {
                    // Converts the pixel drag to paper units with m_ScaleRate. Dragging 100 px
                    // right at 0.5 px per unit gives dX = -100 and moves both sides by -200 units,
                    // so the content follows the cursor. The vertical part is subtracted because
                    // paper Y grows upward while pixel Y grows downward.
                    float dX = m_HlpPoint.X - e.Location.X;
                    float dY = m_HlpPoint.Y - e.Location.Y;
                    float X2 = (float)(m_ZoomRect.Right + dX / m_ScaleRate);
                    float Y2 = (float)(m_ZoomRect.Top - dY / m_ScaleRate);
                    PointF mPointRB = new PointF(X2, Y2);
                    X2 = (float)(m_ZoomRect.Left + dX / m_ScaleRate);
                    Y2 = (float)(m_ZoomRect.Bottom - dY / m_ScaleRate);
                    PointF mPointLT = new PointF(X2, Y2);
                    m_ZoomRect = RectangleF.FromLTRB(mPointLT.X, mPointRB.Y, mPointRB.X, mPointLT.Y);
                    Redraw();
                    InvalidateSender(sender);
                }
            }
            else if (e.Button == MouseButtons.Right)
            {
                if (m_SelectedNode != null)
                {
                    OnEvent_ContextMenu(e.Location, m_SelectedNode.Name, m_SelectedNode.ParentTable);
                }
                else if (m_SelectedLink != null)
                {
                    OnEvent_ContextMenu(e.Location, m_SelectedLink.Name, m_SelectedLink.ParentTable);
                }
            }
        }

        /// <summary>
        /// Zooms by a tenth on each side around the window centre, then shifts the window so the
        /// point under the cursor stays in place. Nothing happens before a scale rate exists.
        /// </summary>
        internal void Event_MouseWheel(object sender, MouseEventArgs e)
        {
            if (m_ScaleRate != 0)
            {
                float mpxx = 0F, mpxy = 0F;
                RecalculatePixelsToUnits(e.Location.X, e.Location.Y, ref mpxx, ref mpxy);
                PointF myPoint = new PointF(mpxx, mpxy);
                float dxPlus = (float)Math.Abs((m_ZoomRect.Right - m_ZoomRect.Left) / 10);
                float dyPlus = (float)Math.Abs((m_ZoomRect.Top - m_ZoomRect.Bottom) / 10);
                if (e.Delta > 0)
                {
                    ChangeZoomByValue(dxPlus, dyPlus, -1F * dxPlus, -1F * dyPlus);
                }
                else
                {
                    ChangeZoomByValue(-1F * dxPlus, -1F * dyPlus, dxPlus, dyPlus);
                }
                {
                    // The scale rate is refreshed for the sender's size before the shift. GetType
                    // equality matches only an exact PictureBox or Form, not a subclass; for any
                    // other sender the old rate is used.
                    if (sender.GetType() == typeof(PictureBox))
                    {
                        RecalculateScaleRate(((PictureBox)sender).Width, ((PictureBox)sender).Height);
                    }
                    else if (sender.GetType() == typeof(Form))
                    {
                        RecalculateScaleRate(((Form)sender).Width, ((Form)sender).Height);
                    }
                }
                float left = m_ZoomRect.Left;
                float top = m_ZoomRect.Top;
                float right = m_ZoomRect.Right;
                float bottom = m_ZoomRect.Bottom;
                // Keeps the paper point under the cursor fixed while zooming. The point is taken
                // before the zoom, its new pixel position is computed with the new rate, and the
                // rectangle is then shifted by the difference between that position and the cursor
                // pixel.
                dxPlus = (float)((myPoint.X - left) * m_ScaleRate);
                dyPlus = (float)((top - myPoint.Y) * m_ScaleRate);
                // Example: at a rate of 0.5 with the cursor at x = 300 px, if myPoint now lands at
                // 340 px, both sides move right by (340 - 300) / 0.5 = 80 units, which brings the
                // point back under the cursor.
                right = (float)(right + (dxPlus - e.Location.X) / m_ScaleRate);
                top = (float)(top - (dyPlus - e.Location.Y) / m_ScaleRate);
                left = (float)(left + (dxPlus - e.Location.X) / m_ScaleRate);
                bottom = (float)(bottom - (dyPlus - e.Location.Y) / m_ScaleRate);
                m_ZoomRect = RectangleF.FromLTRB(left, top, right, bottom);
                Redraw();
                InvalidateSender(sender);
            }
        }
        /// <summary>
        /// Copies the cached bitmap to the control and draws the highlights directly on top, so a
        /// hover change needs only an invalidate, not a Redraw.
        /// </summary>
        internal void Event_Paint(object sender, PaintEventArgs e)
        {
            Rectangle mNewRect = Rectangle.FromLTRB(0, 0, m_Bmp.Width, m_Bmp.Height);
            e.Graphics.DrawImage(m_Bmp, mNewRect);
            if(m_SelectedNode != null)
            {
                DrawNode(e.Graphics, m_SelectedNode, true);
            }
            if (m_SelectedLink != null)
            {
                DrawLink(e.Graphics, m_SelectedLink, true);
            }
            // This is the same node Redraw highlights for the start index: the EndNode of the link
            // at m_StartIndex.
            if (m_StartIndex > -1)
            {
                DrawNode(e.Graphics, m_LongitudinalSectionDefinition[m_StartIndex].EndNode, true);
            }
            if (m_EndIndex > -1)
            {
                // m_EndIndex points one past the link whose StartNode it marks, as in the tools'
                // station lists and the function preview; Redraw marks the same node.
                DrawNode(e.Graphics, m_LongitudinalSectionDefinition[m_EndIndex - 1].StartNode, true);
            }
        }
        #endregion canvas_events
        #endregion public_members

        #region private_members

        #region zoom
        /// <summary>
        /// Fits the zoom window to the whole section. It walks from the EndNode of link 0 back
        /// through LinkIn until it reaches a node without LinkIn. Along the way it widens m_MinH
        /// and m_MaxH by each node's elevation range, every route vertex z, and the Z of the nodes
        /// connected to each link. The stationing of the node where the walk stops becomes
        /// mMaxStationing.
        /// </summary>
        private void ZoomAll()
        {
            if (m_LongitudinalSectionDefinition != null && m_LongitudinalSectionDefinition.Count > 0)
            {
                //-------------tady zjistím MinH a MaxH----------------
                List<cNode> mtemplistofnodes = null;
                cNode mTmpNode = m_LongitudinalSectionDefinition[0].EndNode;
                m_MinH = mTmpNode.GetMinElevation();
                m_MaxH = mTmpNode.GetMaxElevation();
                while (mTmpNode.LinkIn != null)//podél výpočtové osy
                {
                    if (mTmpNode.LinkIn.Route != null && mTmpNode.LinkIn.Route.Count > 0)//trasa kanálu
                    {
                        for (int i = mTmpNode.LinkIn.Route.Count, j = 0; j < i; j++)
                        {
                            if (mTmpNode.LinkIn.Route[j].z < m_MinH)
                            {
                                m_MinH = mTmpNode.LinkIn.Route[j].z;
                            }
                            if (mTmpNode.LinkIn.Route[j].z > m_MaxH)
                            {
                                m_MaxH = mTmpNode.LinkIn.Route[j].z;
                            }
                        }
                    }

                    mtemplistofnodes = mTmpNode.LinkIn.ConnectedNode_GetList();

                    if (mtemplistofnodes != null && mtemplistofnodes.Count > 0)
                    {
                        for (int i = mtemplistofnodes.Count, j = 0; j < i; j++)
                        {
                            cNode mtmpnode = mtemplistofnodes[j];
                            if (mtmpnode.Z < m_MinH)
                            {
                                m_MinH = mtmpnode.Z;
                            }
                            if (mtmpnode.Z > m_MaxH)
                            {
                                m_MaxH = mtmpnode.Z;
                            }
                        }
                    }
                    mTmpNode = mTmpNode.LinkIn.StartNode;
                    if (mTmpNode.GetMinElevation() < m_MinH)
                    {
                        m_MinH = mTmpNode.GetMinElevation();
                    }
                    if (mTmpNode.GetMaxElevation() > m_MaxH)
                    {
                        m_MaxH = mTmpNode.GetMaxElevation();
                    }
                }
                float mMaxStationing = mTmpNode.Stationing;


                // With page display on, the window is the page, enlarged when the profile would
                // not fit beyond the PageEdgeToZero offset. Example: page height 2970, offset 300,
                // and a 30 m range at vertical scale 100 give 10000 * 30 / 100 = 3000, which
                // exceeds 2670, so the height becomes 3300.
                if (m_Settings.PageShow)
                {
                    int mY = m_Settings.PageSize.Height;
                    float ElevationRangeY = 10000F * (m_MaxH - m_MinH) / m_Settings.ScaleVertical;//v mm
                    if (ElevationRangeY > (m_Settings.PageSize.Height - m_Settings.PageEdgeToZero.Y))
                    {
                        mY = (int)(m_Settings.PageEdgeToZero.Y + ElevationRangeY);
                    }
                    int mX = m_Settings.PageSize.Width;
                    float MaxStationingX = 10000F * mMaxStationing / m_Settings.ScaleHorizontal;
                    if (MaxStationingX > (m_Settings.PageSize.Width - m_Settings.PageEdgeToZero.X))
                    {
                        mX = (int)(m_Settings.PageEdgeToZero.X + MaxStationingX);
                    }
                    m_ZoomRect = RectangleF.FromLTRB(0, mY, mX, 0);
                }
                else
                {
                    // Without page display, the window spans from the origin to the grid top and
                    // to the last link's StartNode stationing, both converted from metres.
                    float mMaxX = 0F;
                    float mMaxY = 0F;
                    RecalculateMetersTo10MM(0F, m_GridRect.Top, ref mMaxX, ref mMaxY);
                    float _X = 0F, _Y = 0F;
                    float mLastStationing = m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1].StartNode.Stationing;
                    RecalculateMetersTo10MM(mLastStationing, 0F, ref _X, ref _Y);
                    m_ZoomRect = RectangleF.FromLTRB(0, mMaxY, _X, 0);
                }

            }
            else
            {
                // With no section loaded, the view shows the bare page.
                m_ZoomRect = RectangleF.FromLTRB(0, m_Settings.PageSize.Height, m_Settings.PageSize.Width, 0);
            }
            // The scale step may enlarge the window to the area's proportions. The lines below
            // keep the resulting height, move the bottom and the left to 0, and set the width from
            // the area's aspect ratio plus 5 percent. Example: a 1200x600 area and a height of
            // 3300 give a width of 2 * 3300 * 1.05 = 6930. The next Redraw recomputes m_ScaleRate
            // for this final window.
            RecalculateScaleRate((int)m_width, (int)m_height);

            float x = m_ZoomRect.Left;
            float y = m_ZoomRect.Top;
            float x2 = m_ZoomRect.Right;
            float y2 = m_ZoomRect.Bottom;
            y -= y2;
            y2 = 0F;
            x = 0F;
            x2 = x + m_width / m_height * (y - y2) * 1.05F;
            m_ZoomRect = RectangleF.FromLTRB(x, y, x2, y2);
        }

        /// <summary>
        /// Shows the grid's left end at full grid height, leaving VerticalScaleOffset of room for
        /// the vertical scale.
        /// </summary>
        private void ZoomGridFromLeft()
        {
            if (m_LongitudinalSectionDefinition != null && m_LongitudinalSectionDefinition.Count > 0)
            {
                float X1 = 0F, Y1 = 0F, X2 = 0F, Y2 = 0F;
                RecalculateMetersTo10MM(m_GridRect.Left, m_GridRect.Top, ref X1, ref Y1);
                RecalculateMetersTo10MM(m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1].StartNode.Stationing, m_GridRect.Bottom, ref X2, ref Y2);

                // This first rectangle only feeds RecalculateScaleRate. The window is then
                // replaced by one whose width is the area's aspect ratio times the grid height.
                if (m_height > m_width)
                {
                    m_ZoomRect = RectangleF.FromLTRB(X1 - m_Settings.VerticalScaleOffset, Y1, X1 - m_Settings.VerticalScaleOffset + (X2 - X1 - m_Settings.VerticalScaleOffset) * (m_width / m_height), Y2);
                }
                else
                {
                    m_ZoomRect = RectangleF.FromLTRB(X1 - m_Settings.VerticalScaleOffset, Y1, X1 - m_Settings.VerticalScaleOffset + (X2 - X1 - m_Settings.VerticalScaleOffset) * (m_height / m_width), Y2);
                }
                RecalculateScaleRate((int)m_width, (int)m_height);

                float x = m_ZoomRect.Left;
                float y = m_ZoomRect.Top;
                float x2 = m_ZoomRect.Right;
                float y2 = m_ZoomRect.Bottom;
                y = Y1;
                y2 = Y2;
                x = X1 - m_Settings.VerticalScaleOffset;
                x2 = x + m_width / m_height * (y - y2);
                m_ZoomRect = RectangleF.FromLTRB(x, y, x2, y2);          
            }
            else
            {
                m_ZoomRect = RectangleF.FromLTRB(0, m_Settings.PageSize.Height, m_Settings.PageSize.Width, 0);
            }
        }

        /// <summary>
        /// Mirror of ZoomGridFromLeft: the right edge sits twice VerticalScaleOffset past the last
        /// stationing, and the left edge one window width before it.
        /// </summary>
        private void ZoomGridFromRight()
        {
            if (m_LongitudinalSectionDefinition != null && m_LongitudinalSectionDefinition.Count > 0)
            {
                float X1 = 0F, Y1 = 0F, X2 = 0F, Y2 = 0F;
                RecalculateMetersTo10MM(m_GridRect.Left, m_GridRect.Top, ref X1, ref Y1);
                RecalculateMetersTo10MM(m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1].StartNode.Stationing, m_GridRect.Bottom, ref X2, ref Y2);

                if (m_height > m_width)
                {
                    m_ZoomRect = RectangleF.FromLTRB(X2 + m_Settings.VerticalScaleOffset - (X2 + m_Settings.VerticalScaleOffset - X1) * (m_width / m_height), Y1, X2 + m_Settings.VerticalScaleOffset, Y2);
                }
                else
                {
                    m_ZoomRect = RectangleF.FromLTRB(X2 + m_Settings.VerticalScaleOffset - (X2 + m_Settings.VerticalScaleOffset - X1) * (m_height / m_width), Y1, X2 + m_Settings.VerticalScaleOffset, Y2);
                }
                RecalculateScaleRate((int)m_width, (int)m_height);

                float x = m_ZoomRect.Left;
                float y = m_ZoomRect.Top;
                float x2 = m_ZoomRect.Right;
                float y2 = m_ZoomRect.Bottom;
                y = Y1;
                y2 = Y2;
                x2 = X2 + 2 * m_Settings.VerticalScaleOffset;
                x = x2 - m_width / m_height * (y - y2);
                m_ZoomRect = RectangleF.FromLTRB(x, y, x2, y2);
            }
            else
            {
                m_ZoomRect = RectangleF.FromLTRB(0, m_Settings.PageSize.Height, m_Settings.PageSize.Width, 0);
            }
        }

        /// <summary>
        /// D0X and D0Y move left and bottom; D1X and D1Y move right and top. Example: (-200, -100,
        /// 200, 100) applied to a window from 0 to 2000 across and 1000 down to 0 gives -200 to
        /// 2200 across and 1100 down to -100.
        /// </summary>
        private void ChangeZoomByValue(float D0X, float D0Y, float D1X, float D1Y)
        {
            m_ZoomRect = RectangleF.FromLTRB(m_ZoomRect.Left + D0X, m_ZoomRect.Top + D1Y,
                          m_ZoomRect.Right + D1X, m_ZoomRect.Bottom + D0Y);
        }
        #endregion zoom
        #region drawing

        /// <summary>
        /// Repaints m_Bmp from scratch. It first refreshes the pixels per mm, the scale rate, the
        /// grid and the reference-plane points. It then draws the page, labels, grid, nodes and
        /// links, node tables, link tables with their legend, reference plane and vertical scale,
        /// and last the function preview and data-check marks. With bPrintPlot set, the clear, the
        /// page edges, the preview and the marks are skipped.
        /// </summary>
        private void Redraw(bool bPrintPlot = false)
        {
            if (m_Bmp == null)
            {
                return;
            }

            // Only the node list is checked here. The steps below also index the link list, which
            // needs at least one link, and iterate both table dictionaries, so all of them must be
            // set before a Redraw with nodes.
            if (m_ListOfNodes != null && m_ListOfNodes.Count > 0)
            {
                Graphics g = Graphics.FromImage(m_Bmp);
                m_px_in_mm = sellaTiaLPMain.Get_NoPxInMM_X(g);
                RecalculateScaleRate((int)m_width, (int)m_height);
                RecalculateGridSpecification();
                RecalculateListOfStationingReferencePlanePoints();

                GraphicsPath mGrPa = new GraphicsPath();
                // Clips to the drawing area inset by a few pixels; the page edges are drawn before
                // the clip is applied.
                RectangleF mRect = RectangleF.FromLTRB(2, 2, m_width - 4, m_height - 4);
                mGrPa.AddRectangle(mRect);

                if (!bPrintPlot)
                {
                    g.Clear(Color.White);
                    DrawPageEdgesAndMargins(g);
                }
                g.SetClip(mGrPa);

                if (m_Settings.ScaleDirectLabel.Show)
                {
                    // The label's TableName is used as a format string, with the horizontal and
                    // vertical scales as arguments 0 and 1.
                    DrawDirectLabel(g, m_Settings.ScaleDirectLabel, m_Settings.ScaleFont, m_Settings.ScaleFontColor, string.Format(m_Settings.ScaleDirectLabel.TableName, m_Settings.ScaleHorizontal, m_Settings.ScaleVertical));
                }
                if (m_Settings.ProfileNameDirectLabel.Show)
                {
                    DrawDirectLabel(g, m_Settings.ProfileNameDirectLabel, m_Settings.ProfileNameFont, m_Settings.ProfileNameFontColor, m_LongSectionCaption);
                }
                if (m_Settings.GridShow)
                {
                    DrawGrid(g);
                }

                ClearDictionaryOfVerticalText();
                int mPos = 0;
                // Each link draws its EndNode and then itself, highlighting the EndNode at the
                // start or end index.
                for (int i = 0; i < m_LongitudinalSectionDefinition.Count; i++)
                {
                    mPos = i;
                    if (mPos == m_StartIndex)
                    {
                        DrawNode(g, m_LongitudinalSectionDefinition[i].EndNode, true);
                    }
                    else if (mPos == m_EndIndex)
                    {
                        DrawNode(g, m_LongitudinalSectionDefinition[i].EndNode, true);
                    }
                    else
                    {
                        DrawNode(g, m_LongitudinalSectionDefinition[i].EndNode, false);
                    }
                    DrawLink(g, m_LongitudinalSectionDefinition[i], false);
                }

                // The StartNode of the last link is drawn after the loop; an end index equal to
                // Count highlights it.
                mPos = m_LongitudinalSectionDefinition.Count;
                if (mPos == m_EndIndex)
                {
                    DrawNode(g, m_LongitudinalSectionDefinition[mPos - 1].StartNode, true);
                }
                else
                {
                    DrawNode(g, m_LongitudinalSectionDefinition[mPos - 1].StartNode, false);
                }


                DrawNodeLabelDirectly(g);
                foreach (KeyValuePair<string, cTable> kvp in m_Def_NodeTables)
                {
                    DrawNodeTable(g, kvp.Value, false);
                }
                DrawVerticalTextDictionary(g);

                DrawLinkLabelDirectly(g);
                m_LegendOfLinkTableText.Clear();
                foreach (KeyValuePair<string, cTable> kvp in m_Def_LinkTables)
                {
                 DrawLinkTable(g, kvp.Value, false);
                }
                DrawLinkTableLegend(g);

                if (m_Settings.ReferencePlaneShow)
                {
                    DrawReferencePlane(g);
                }
                if (m_Settings.VerticalScaleShow)
                {
                    DrawVerticalScale(g);
                }

                if (!bPrintPlot)
                {
                    DrawFunctionEffect(g);
                }

                if (!bPrintPlot)
                {
                    DrawDataCheckResult(g);
                }
                g.ResetClip();
                mGrPa.Dispose();
                g.Dispose();
            }           
        }

        /// <summary>
        /// Sets m_ScaleRate to the smaller of the two axis scales so the whole window fits, then
        /// grows the other axis evenly on both sides so the window matches the pixel area's
        /// proportions. Example: a 1000x500 px area over a window 2000 wide and 500 high gives
        /// scales of 0.5 and 1, so the rate is 0.5 and the height grows to 500 / 0.5 = 1000, adding
        /// 250 above and 250 below. A window with zero width or height is left unchanged, and so is
        /// the rate.
        /// </summary>
        private void RecalculateScaleRate(int px_width, int px_height)
        {
            float x = m_ZoomRect.Left;
            float y = m_ZoomRect.Top;
            float x2 = m_ZoomRect.Right;
            float y2 = m_ZoomRect.Bottom;
            if (x2 - x != 0 && y - y2 != 0)
            {
                double dbScaleX = px_width / (x2 - x);
                double dbScaleY = px_height / (y - y2);
                if (dbScaleX <= dbScaleY)
                {
                    m_ScaleRate = (dbScaleX != 0) ? dbScaleX : 0.0001;
                    dbScaleX = y - y2;
                    dbScaleY = px_height / m_ScaleRate;
                    y2 = (float)(y2 - (dbScaleY - dbScaleX) / 2);
                    y = (float)(y + (dbScaleY - dbScaleX) / 2);
                }
                else
                {
                    m_ScaleRate = ((dbScaleY != 0) ? dbScaleY : 0.0001);
                    dbScaleX = x2 - x;
                    dbScaleY = px_width / m_ScaleRate;
                    x = (float)(x - (dbScaleY - dbScaleX) / 2);
                    x2 = (float)(x2 + (dbScaleY - dbScaleX) / 2);
                }
            }
            m_ZoomRect = RectangleF.FromLTRB(x, y, x2, y2);
        }
        #endregion drawing

        #endregion private_members
    }
}
