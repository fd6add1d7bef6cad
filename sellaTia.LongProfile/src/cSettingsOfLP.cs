/*
 * Holds the drawing settings of one long profile and lets a property grid edit them. The settings
 * cover the page, the drawing scales, the profile name, the reference plane, the grid, the
 * vertical scale, per-type node and link styles, table fonts and the text legend. FillPropertyBag
 * builds a fresh bag whose item keys are the private field names or dotted member paths.
 * UpdateProperty maps each grid change back by those same strings, so both sides must keep them
 * identical. The table show/hide flags live in dictionaries handed over by SetNodeTablesDef and
 * SetLinkTablesDef, and these must be set before FillPropertyBag or any table edit, because both
 * enumerate them. Fonts and pens are GDI+ objects: replacing one through a property disposes the
 * old one, and the finalizer disposes those still held.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel;



namespace sellaTia.LongProfile
{

    // definition, all data of what layers are to be created on each profile as well as style and pretty much all other settings

    class cSettingsOfLP  // settings of long profile
    {
        #region FIELDS

        private bool m_PageShow = true;
        private Size m_PageSize = new Size(2970,2100); // default paper: A4   | mm unit
        private Size m_PageMargins = new Size(50, 50); // default size: 50mm each side
        private Point m_PageEdgeToZero=new Point(500, 1000); // x - left margin for first column of node table | not showable because it is not relevant in one long profile stretch

        /// <summary>
        /// Profile name label. The constructor moves its Shift to (100, 1500), and the grid edits
        /// its Show, TableName, Shift, IsHorizontal and both Format alignments as separate members.
        /// </summary>
        private cDirectLabel m_ProfileNameDirectLabel = new cDirectLabel();
        private Font m_ProfileNameFont = new Font("Arial",50, FontStyle.Regular, GraphicsUnit.Pixel); // pixel, not mm, to be possible use in graphics text drawing func.
        private Color m_ProfileNameFontColor = Color.Black;

        private int m_ScaleHorizontal = 1000; // m_ScaleHorizontal:m_ScaleVertical - scale of long profile drawing  / horizontal is used also for vertical scales, while vertical not
        /// <summary>
        /// Divisor in LatLongScaleRate. UpdateProperty_ScaleDefinition refuses zero for it, while
        /// the ScaleVertical property setter stores whatever it is given.
        /// </summary>
        private int m_ScaleVertical = 100;
        /// <summary>
        /// Scale label. The constructor moves its Shift to (200, 1500), which is 100 units to the
        /// right of the profile name label at the same height.
        /// </summary>
        private cDirectLabel m_ScaleDirectLabel = new cDirectLabel(false, "{0}/{1}");
        private Font m_ScaleFont = new Font("Arial", 40, FontStyle.Regular, GraphicsUnit.Pixel); // pixel, not mm, to be possible use in graphics text drawing func.
        private Color m_ScaleFontColor = Color.Black;


        private bool m_ReferencePlaneShow = true;
        private bool m_ReferencePlaneShowScaleLabels = false;
        /// <summary>
        /// Shown in the grid as the reference plane line's offset from the grid's left edge. The
        /// update path accepts any integer that parses, negative ones included.
        /// </summary>
        private int m_ReferencePlaneOffset = 100;
        private eReferencePlaneStyle m_ReferencePlaneStyle = eReferencePlaneStyle.SpotHeight;
        private string m_ReferencePlaneFormat = "{0:n2}"; // 2 decimals are default
        private Font m_ReferencePlaneFont = new Font("Arial", 20, FontStyle.Regular, GraphicsUnit.Pixel);
        private Pen m_ReferencePlanePen = new Pen(Color.Black, 1);
        private bool m_GridShow = true;
        private bool m_GridShowVerticalLabels = true;
        private bool m_GridShowHorizontalLabels = true;
        private Font m_GridFont = new Font("Arial", 20, FontStyle.Regular, GraphicsUnit.Pixel);
        /// <summary>
        /// The constructor makes this pen dashed, so by default the grid is drawn gray, 1 wide and
        /// dashed, while every other pen here starts solid.
        /// </summary>
        private Pen m_GridPen = new Pen(Color.Gray, 1);
        private bool m_VerticalScaleShow = false;
        private bool m_VerticalScaleShowLabels = true;
        private int m_VerticalScaleOffset = 50;
        private eVerticalScaleStyle m_VerticalScaleStyle = eVerticalScaleStyle.Simple;
        private Font m_VerticalScaleFont = new Font("Arial", 20, FontStyle.Regular, GraphicsUnit.Pixel);
        private Pen m_VerticalScalePen = new Pen(Color.Black,1);
        /// <summary>
        /// Null until the user edits it. The grid update stores the edited text trimmed of leading
        /// and trailing white space.
        /// </summary>
        private string m_VerticalScaleCaption = null;
        
        /// <summary>
        /// The constructor gives each of these four dictionaries one entry per eNodeType value. A
        /// lookup by any defined node type therefore finds an entry, and each entry is its own
        /// object, so changing one type's label or pen leaves the other types unchanged.
        /// </summary>
        public Dictionary<eNodeType, cDirectLabel> NodeTypeDirectLabel = new Dictionary<eNodeType, cDirectLabel>();
        public Dictionary<eNodeType, cElevationLabel> NodeTypeElevationLabel = new Dictionary<eNodeType, cElevationLabel>();
        public Dictionary<eNodeType, cNodeTypeAxis> NodeTypeAxis = new Dictionary<eNodeType, cNodeTypeAxis>();
        public Dictionary<eNodeType, Pen> NodeTypePen = new Dictionary<eNodeType, Pen>();

        /// <summary>
        /// Created in the constructor, so it is not null once construction has finished.
        /// </summary>
        public cNodeConnectedLink NodeConnectedLink;
        /// <summary>
        /// The constructor gives every eConnectedObjectType a style. A breakpoint gets an arrow head,
        /// HouseConnection a rectangle and all others a cross.
        /// </summary>
        public Dictionary<eConnectedObjectType, eConnectedObjectStyle> NodeType_ConnectedObject_Style = new Dictionary<eConnectedObjectType, eConnectedObjectStyle>();

        /// <summary>
        /// Filled in the constructor with one label and one pen per eLinkType value, each a
        /// separate instance.
        /// </summary>
        public Dictionary<eLinkType, cDirectLabel> LinkTypeDirectLabel = new Dictionary<eLinkType, cDirectLabel>();
        public Dictionary<eLinkType, Pen> LinkTypePen = new Dictionary<eLinkType, Pen>();



        // node tables -- visibility definition is in m_Def_NodeTables
        private Font m_NodeTableTextFont;
        /// <summary>
        /// Both node table fonts are created in the constructor, 20 px for text and 40 px for
        /// captions, rather than in their declarations.
        /// </summary>
        private Font m_NodeTableCaptionFont;
        private StringAlignment m_NodeTableCaptionAlignment = StringAlignment.Near;

        // link tables -- visibility definition is in m_Def_LinkTables
        private Font m_LinkTableTextFont;
        /// <summary>
        /// Both link table fonts are created in the constructor with the same sizes as the node
        /// table fonts.
        /// </summary>
        private Font m_LinkTableCaptionFont;
        private StringAlignment m_LinkTableCaptionAlignment = StringAlignment.Near;

        /// <summary>
        /// Holds the caller's dictionary itself, so the Show flags that UpdateProperty sets on its
        /// cTable values are seen by every other holder of that dictionary.
        /// </summary>
        private Dictionary<string, cTable> m_Def_NodeTables = null; // link to settings.Settings_LP.cDef_NodeTables ... not created here
        /// <summary>
        /// Shared with the caller in the same way as m_Def_NodeTables, and set by SetLinkTablesDef.
        /// </summary>
        private Dictionary<string, cTable> m_Def_LinkTables = null; // link to settings.Settings_LP.cDef_LinkTables ... not created here


        /// <summary>
        /// X backs TextLegendHorizontalShift and Y backs TextLegendVerticalPosition.
        /// ResetTextLegend fills both.
        /// </summary>
        private Point m_TextLegend_Position = new Point();
        /// <summary>
        /// Set to the legend caption by ResetTextLegend during construction, so it is not null
        /// afterwards unless a caller assigns null.
        /// </summary>
        private string m_TextLegend_Label = null;
        #endregion FIELDS


        #region CTOR_DTOR
        /// <summary>
        /// Fills every per-type dictionary with one entry per enum value and sets the default label
        /// positions and the dashed grid pen. It then creates the table fonts and finishes by
        /// setting the text legend defaults.
        /// </summary>
        internal cSettingsOfLP()
        {
            FontStyle fs = FontStyle.Regular;

            // default label positions
            m_ProfileNameDirectLabel.Shift.X = 100;
            // Shift is set member by member. The language allows this only because Shift is a
            // field that can be assigned in place, not a value returned by a property.
            m_ProfileNameDirectLabel.Shift.Y = 1500;
            m_ScaleDirectLabel.Shift.X = 200;
            m_ScaleDirectLabel.Shift.Y = 1500;

            // Only the grid pen is changed from the solid style a new Pen has.
            m_GridPen.DashStyle = DashStyle.Dash;

            // node types
            foreach (eNodeType nt in Enum.GetValues(typeof(eNodeType)))
            {
                // label
                cDirectLabel dl = new cDirectLabel();
                // Each node type gets a new cDirectLabel, so the loop never shares one label
                // object between types.
                NodeTypeDirectLabel.Add(nt, dl);

                // elevation
                cElevationLabel elb = null;
                // Breakpoint and terrain elevations are drawn as lines, while every other node type
                // keeps the default cElevationLabel.
                if (nt == eNodeType.ElevationDirectionalBreakpoint || nt == eNodeType.Terrain )
                {
                    elb = new cElevationLabel(false, eElevationLabel.Line, "{0}"); // (false, eElevationLabel.Line), because this are link to bpContinued point !!!
                }
                else // node object
                {
                    elb = new cElevationLabel();
                }
                // Exactly one elevation label is added per node type. Terrain and the directional
                // breakpoint get the line variant, and every other type gets the default object.
                NodeTypeElevationLabel.Add(nt, elb);


                // axis -- this is definition how each object is drawn into LP (especially: bpTerrain, bpRoad, bpRoad_SurfaceEdge)
                cNodeTypeAxis ax = new cNodeTypeAxis();
                NodeTypeAxis.Add(nt, ax);

                // pen
                Pen p = new Pen(Color.Black, 1);
                // Each node type gets its own black pen, 1 wide. The finalizer later disposes
                // these by looking up every enum value again.
                NodeTypePen.Add(nt, p);
            }

            // Created after the node loop and independent of it. The finalizer sets it to null.
            NodeConnectedLink = new cNodeConnectedLink();

            // bpConnectedObjects ... this are off-roads like: accesses, driveways, house connections, exits, entries, etc.
            foreach (eConnectedObjectType t in Enum.GetValues(typeof(eConnectedObjectType)))
            {
                // The continue after each special case keeps the loop to a single Add per type,
                // because a second Add with the same key would throw.
                if (t == eConnectedObjectType.ElevationDirectionalBreakpoint) { NodeType_ConnectedObject_Style.Add(t, eConnectedObjectStyle.ArrowHead); continue; }

                // change for specific type
                if (t == eConnectedObjectType.HouseConnection) { NodeType_ConnectedObject_Style.Add(t, eConnectedObjectStyle.Rectangle); continue; }

                // default for all others
                NodeType_ConnectedObject_Style.Add(t, eConnectedObjectStyle.Cross);
            }


            // link types
            foreach (eLinkType lt in Enum.GetValues(typeof(eLinkType)))
            {
                // label
                cDirectLabel dl = new cDirectLabel();
                // Link types follow the node pattern: one new label and one new black pen, 1 wide,
                // for each eLinkType value.
                LinkTypeDirectLabel.Add(lt, dl);

                // pen
                Pen p = new Pen(Color.Black, 1);
                LinkTypePen.Add(lt, p);
            }

            // node tables
            m_NodeTableTextFont = new Font("Arial", 20, FontStyle.Regular, GraphicsUnit.Pixel);
            // Table fonts use pixel units like the other fonts here, so they can be used directly
            // in the graphics text drawing calls.
            m_NodeTableCaptionFont = new Font("Arial", 40, FontStyle.Regular, GraphicsUnit.Pixel);
            // Both caption alignments keep their declared default of Near.
            m_NodeTableCaptionAlignment = StringAlignment.Near;

            // link tables
            m_LinkTableTextFont = new Font("Arial", 20, FontStyle.Regular, GraphicsUnit.Pixel);
            m_LinkTableCaptionFont = new Font("Arial", 40, FontStyle.Regular, GraphicsUnit.Pixel);
            m_LinkTableCaptionAlignment = StringAlignment.Near;

            // The table definitions start null, so FillPropertyBag and the table branch of
            // UpdateProperty can only work after SetNodeTablesDef and SetLinkTablesDef have
            // supplied the dictionaries.
            m_Def_NodeTables = null;
            m_Def_LinkTables = null;

            // text-legend
            ResetTextLegend(); // default text
        }

        /// <summary>
        /// Runs when the garbage collector finalizes the object, on the finalizer thread. It
        /// disposes the fonts and pens held at that moment, including any assigned through the
        /// properties, because those setters hand ownership to this object.
        /// </summary>
        ~cSettingsOfLP()
        {
            // we have to eliminate unmanaged resources
            m_ProfileNameFont.Dispose(); m_ProfileNameFont = null;
            m_ScaleFont.Dispose(); m_ScaleFont = null;
            m_ReferencePlaneFont.Dispose(); m_ReferencePlaneFont = null;
            m_ReferencePlanePen.Dispose(); m_ReferencePlanePen = null;
            m_GridFont.Dispose(); m_GridFont = null;
            m_GridPen.Dispose(); m_GridPen = null;
            m_VerticalScaleFont.Dispose(); m_VerticalScaleFont = null;
            m_VerticalScalePen.Dispose(); m_VerticalScalePen = null;

            // dictionaries
            foreach (eNodeType nt in Enum.GetValues(typeof(eNodeType))) { NodeTypePen[nt].Dispose(); NodeTypePen[nt] = null; }
            // The pen loop just above reads each enum value through the indexer. It relies on the
            // constructor's rule of one entry per value still holding, since a key removed from
            // these public dictionaries would make that lookup throw.
            NodeTypeElevationLabel.Clear(); NodeTypeElevationLabel = null;
            NodeTypeAxis.Clear(); NodeTypeAxis = null;
            NodeTypePen.Clear(); NodeTypePen = null;
            NodeConnectedLink = null;
            NodeType_ConnectedObject_Style.Clear(); NodeType_ConnectedObject_Style = null;
            // Link pens are disposed in the same way, one lookup per eLinkType value, before the
            // dictionary is cleared.
            foreach (eLinkType lt in Enum.GetValues(typeof(eLinkType))) { LinkTypePen[lt].Dispose(); LinkTypePen[lt] = null; }
            LinkTypePen.Clear(); LinkTypePen = null;

            // node tables
            m_NodeTableTextFont.Dispose(); m_NodeTableTextFont = null;
            // The table fonts are disposed last, both node and link.
            m_NodeTableCaptionFont.Dispose(); m_NodeTableCaptionFont = null;

            // link tables
            m_LinkTableTextFont.Dispose(); m_LinkTableTextFont = null;
            m_LinkTableCaptionFont.Dispose(); m_LinkTableCaptionFont = null;
        }
        #endregion CTOR_DTOR

        #region PROPERTIES

        public bool PageShow
        {
            get { return m_PageShow; }
            set { m_PageShow = value; }
        }

        public Size PageSize
        {
            get { return m_PageSize; }
            set { m_PageSize = value; }
        }

        public Size PageMargins
        {
            get { return m_PageMargins; }
            set { m_PageMargins = value; }
        }

        public Point PageEdgeToZero
        {
            get { return m_PageEdgeToZero; }
            set { m_PageEdgeToZero = value; }
        }

        public cDirectLabel ProfileNameDirectLabel
        {
            get { return m_ProfileNameDirectLabel; }
            set { m_ProfileNameDirectLabel = value; }
        }

        /// <summary>
        /// The setter disposes the current font before storing the new one. The passed font then
        /// belongs to this object, and no other code may keep drawing with the replaced font.
        /// </summary>
        public Font ProfileNameFont
        {
            get { return m_ProfileNameFont; }
            set { if (m_ProfileNameFont != null) { m_ProfileNameFont.Dispose(); m_ProfileNameFont = null; } m_ProfileNameFont = value; }
        }

        public Color ProfileNameFontColor
        {
            get { return m_ProfileNameFontColor; }
            set { m_ProfileNameFontColor = value; }
        }

        public int ScaleHorizontal
        {
            get { return m_ScaleHorizontal; }
            set { m_ScaleHorizontal = value; }
        }

        public int ScaleVertical
        {
            get { return m_ScaleVertical; }
            set { m_ScaleVertical = value; }
        }

        public cDirectLabel ScaleDirectLabel
        {
            get { return m_ScaleDirectLabel; }
            set { m_ScaleDirectLabel = value; }
        }

        public Font ScaleFont
        {
            get { return m_ScaleFont; }
            set { if (m_ScaleFont != null) { m_ScaleFont.Dispose(); m_ScaleFont = null; } m_ScaleFont = value; }
        }

        public Color ScaleFontColor
        {
            get { return m_ScaleFontColor; }
            set { m_ScaleFontColor = value; }
        }

        /// <summary>
        /// Read-only and recomputed on every read from the two scale fields, so it reflects a scale
        /// edit immediately.
        /// </summary>
        public int LatLongScaleRate
        {// cela v metrov
            // This is integer division, so the fraction is dropped: 1000/100 gives 10, while
            // 1000/300 gives 3. The property grid refuses a vertical scale of 0.
            get { return (m_ScaleHorizontal / m_ScaleVertical); }
        }

        public bool ReferencePlaneShow
        {
            get { return m_ReferencePlaneShow; }
            set { m_ReferencePlaneShow = value; }
        }

        public bool ReferencePlaneShowScaleLabels
        {// horizontal scales
            get { return m_ReferencePlaneShowScaleLabels; }
            set { m_ReferencePlaneShowScaleLabels = value; }
        }

        public int ReferencePlaneOffset
        {
            get { return m_ReferencePlaneOffset; }
            set { m_ReferencePlaneOffset = value; }
        }

        public eReferencePlaneStyle ReferencePlaneStyle
        {
            get { return m_ReferencePlaneStyle; }
            set { m_ReferencePlaneStyle = value; }
        }

        /// <summary>
        /// The setter ignores text that has no {0} placeholder. For example "{0:n3} m" is stored,
        /// while "height" silently keeps the previous format. A null value throws inside Contains.
        /// </summary>
        public string ReferencePlaneFormat
        {
            get { return m_ReferencePlaneFormat; }
            set { if (value.Contains("{0}") || value.Contains("{0:")) { m_ReferencePlaneFormat = value; } }
        }

        public Font ReferencePlaneFont
        {
            get { return m_ReferencePlaneFont; }
            set { if (m_ReferencePlaneFont != null) { m_ReferencePlaneFont.Dispose(); m_ReferencePlaneFont = null; } m_ReferencePlaneFont = value; }
        }

        /// <summary>
        /// The pen setters follow the font setters: the current pen is disposed and the given pen
        /// is kept.
        /// </summary>
        public Pen ReferencePlanePen
        {
            get { return m_ReferencePlanePen; }
            set { if (m_ReferencePlanePen != null) { m_ReferencePlanePen.Dispose(); m_ReferencePlanePen = null; } m_ReferencePlanePen = value; }
        }

        public bool GridShow
        {
            get { return m_GridShow; }
            set { m_GridShow = value; }
        }

        public bool GridShowVerticalLabels
        {// horizontal scales
            get { return m_GridShowVerticalLabels; }
            set { m_GridShowVerticalLabels = value; }
        }

        public bool GridShowHorizontalLabels
        {// vertical scales
            get { return m_GridShowHorizontalLabels; }
            set { m_GridShowHorizontalLabels = value; }
        }

        public Font GridFont
        {
            get { return m_GridFont; }
            set { if (m_GridFont != null) { m_GridFont.Dispose(); m_GridFont = null; } m_GridFont = value; }
        }

        public Pen GridPen
        {
            get { return m_GridPen; }
            set { if (m_GridPen != null) { m_GridPen.Dispose(); m_GridPen = null; } m_GridPen = value; }
        }

        public bool VerticalScaleShow
        {
            get { return m_VerticalScaleShow; }
            set { m_VerticalScaleShow = value; }
        }

        public bool VerticalScaleShowLabels
        {
            get { return m_VerticalScaleShowLabels; }
            set { m_VerticalScaleShowLabels = value; }
        }

        public int VerticalScaleOffset
        {
            get { return m_VerticalScaleOffset; }
            set { m_VerticalScaleOffset = value; }
        }

        public eVerticalScaleStyle VerticalScaleStyle
        {
            get { return m_VerticalScaleStyle; }
            set { m_VerticalScaleStyle = value; }
        }

        public Font VerticalScaleFont
        {
            get { return m_VerticalScaleFont; }
            set { if (m_VerticalScaleFont != null) { m_VerticalScaleFont.Dispose(); m_VerticalScaleFont = null; } m_VerticalScaleFont = value; }
        }

        public Pen VerticalScalePen
        {
            get { return m_VerticalScalePen; }
            set { if (m_VerticalScalePen != null) { m_VerticalScalePen.Dispose(); m_VerticalScalePen = null; } m_VerticalScalePen = value; }
        }

        /// <summary>
        /// Accepts any value, including null. Only the grid update path trims the text.
        /// </summary>
        public string VerticalScaleCaption
        {
            get { return m_VerticalScaleCaption; }
            set { m_VerticalScaleCaption = value;  }
        }

        public Font NodeTableTextFont
        {
            get { return m_NodeTableTextFont; }
            set { if (m_NodeTableTextFont != null) { m_NodeTableTextFont.Dispose(); m_NodeTableTextFont = null; } m_NodeTableTextFont = value; }
        }

        public Font NodeTableCaptionFont
        {
            get { return m_NodeTableCaptionFont; }
            set { if (m_NodeTableCaptionFont != null) { m_NodeTableCaptionFont.Dispose(); m_NodeTableCaptionFont = null; } m_NodeTableCaptionFont = value; }
        }

        public StringAlignment NodeTableCaptionAlignment
        {
            get { return m_NodeTableCaptionAlignment; }
            set { m_NodeTableCaptionAlignment = value; }
        }

        public Font LinkTableTextFont
        {
            get { return m_LinkTableTextFont; }
            set { if (m_LinkTableTextFont != null) { m_LinkTableTextFont.Dispose(); m_LinkTableTextFont = null; } m_LinkTableTextFont = value; }
        }

        public Font LinkTableCaptionFont
        {
            get { return m_LinkTableCaptionFont; }
            set { if (m_LinkTableCaptionFont != null) { m_LinkTableCaptionFont.Dispose(); m_LinkTableCaptionFont = null; } m_LinkTableCaptionFont = value; }
        }

        public StringAlignment LinkTableCaptionAlignment
        {
            get { return m_LinkTableCaptionAlignment; }
            set { m_LinkTableCaptionAlignment = value; }
        }

        public string TextLegendLabel
        {
            get { return m_TextLegend_Label; } set { m_TextLegend_Label = value; }
        }

        /// <summary>
        /// Reads and writes Y of the m_TextLegend_Position field in place. After ResetTextLegend it
        /// returns int.MinValue until a new value is set.
        /// </summary>
        public int TextLegendVerticalPosition
        {
            get { return m_TextLegend_Position.Y; } set { m_TextLegend_Position.Y = value; }
        }

        /// <summary>
        /// Reads and writes X of the same field. ResetTextLegend sets it to 300.
        /// </summary>
        public int TextLegendHorizontalShift
        {
            get { return m_TextLegend_Position.X; } set { m_TextLegend_Position.X = value; }
        }
        #endregion PROPERTIES

        #region METHODS
        /// <summary>
        /// Keeps the dictionary object the caller passed. Assigning a different dictionary to the
        /// caller's variable afterwards does not change what is stored here.
        /// </summary>
        internal void SetNodeTablesDef(ref Dictionary<string, cTable> Def_NodeTables)
        {
            m_Def_NodeTables = Def_NodeTables;
        }

        /// <summary>
        /// Same as SetNodeTablesDef, for the link table definitions.
        /// </summary>
        internal void SetLinkTablesDef(ref Dictionary<string, cTable> Def_LinkTables)
        {
            m_Def_LinkTables = Def_LinkTables;
        }


        /// <summary>
        /// Replaces whatever bag the caller's variable held with a new one tied to this object
        /// through EditedObject. It then adds the groups A to H in this order.
        /// </summary>
        public void FillPropertyBag(ref sellaTiaPropertyBag pb)
        {
            pb = new sellaTiaPropertyBag();
            pb.EditedObject = this;

            // Each item gets Count + 1 as its Position, so positions follow the order of
            // insertion. Starting from an empty list, the page items get 1 to 4, the scale items 5
            // to 14, the profile name items 15 to 22, the reference plane items 23 to 29, the grid
            // items 30 to 34 and the vertical scale items 35 to 41.
            FillPropertyBag_PageArrangements(ref pb);
            FillPropertyBag_ScaleDefinition(ref pb);
            FillPropertyBag_ProfileName(ref pb);
            FillPropertyBag_ReferencePlane(ref pb);
            FillPropertyBag_Grid(ref pb);
            FillPropertyBag_VerticalScale(ref pb);

            // These two groups come last because their item counts depend on how many tables the
            // shared dictionaries hold.
            FillPropertyBag_NodeTables(ref pb);
            FillPropertyBag_LinkTables(ref pb);
        }

        /// <summary>
        /// The grid raises the change either for a whole property or for one sub-property, such as
        /// Width inside a Size. The item's name, or its parent's name when the parent is a
        /// sellaTiaPropertyDescriptor, is matched against the m_ field names used as keys in
        /// FillPropertyBag.
        /// </summary>
        public void UpdateProperty(PropertyValueChangedEventArgs e)
        {
            // True means the edited item is a top-level bag property, so its Value is the whole
            // new object. False means Value is a single member of that object, and the handlers
            // then patch only that member.
            bool valueIsWholeObject = true;

            // Example: editing Width under the page Size item gives a changed item named Width
            // whose parent is the m_PageSize item. name_to_find then becomes m_PageSize and
            // valueIsWholeObject becomes false. Toggling the page Show item instead gives
            // m_PageShow directly, with valueIsWholeObject true.
            string name_to_find = e.ChangedItem.PropertyDescriptor.Name;
            // The parent descriptor's type must be exactly sellaTiaPropertyDescriptor, because
            // GetType equality does not match a derived type. Items nested under other descriptors
            // keep their own name.
            if (e.ChangedItem.Parent != null && e.ChangedItem.Parent.PropertyDescriptor != null &&
                e.ChangedItem.Parent.PropertyDescriptor.GetType() == typeof(sellaTiaPropertyDescriptor))
            {
                valueIsWholeObject = false;
                name_to_find = e.ChangedItem.Parent.PropertyDescriptor.Name;
            }








            // Prefixes are tested with Contains, and the first match wins, so a new key containing
            // an earlier prefix would go to that group. None of the current keys crosses groups:
            // m_VerticalScale does not contain m_Scale, because Vertical stands between m_ and
            // Scale.
            if (name_to_find.Contains("m_Page"))
            {
                UpdateProperty_PageArrangements(e, name_to_find, valueIsWholeObject);
                return;
            }


            // Also catches the dotted m_ScaleDirectLabel members and m_ScaleFont and
            // m_ScaleFontColor, all of which UpdateProperty_ScaleDefinition handles.
            if (name_to_find.Contains("m_Scale"))
            {
                UpdateProperty_ScaleDefinition(e, name_to_find, valueIsWholeObject);
                return;
            }

            // Catches the dotted m_ProfileNameDirectLabel members as well as the profile name font
            // and color.
            if (name_to_find.Contains("m_ProfileName"))
            {
                UpdateProperty_ProfileName(e, name_to_find, valueIsWholeObject);
                return;
            }

            // Covers the show flags, offset, style, format, font and pen of the reference plane.
            if (name_to_find.Contains("m_ReferencePlane"))
            {
                UpdateProperty_ReferencePlane(e, name_to_find, valueIsWholeObject);
                return;
            }

            if (name_to_find.Contains("m_Grid"))
            {
                UpdateProperty_Grid(e, name_to_find, valueIsWholeObject);
                return;
            }



            // This test follows the m_Scale test, but the two never overlap for the current keys.
            if (name_to_find.Contains("m_VerticalScale"))
            {
                UpdateProperty_VerticalScale(e, name_to_find, valueIsWholeObject);
                return;
            }




            // Only the node table fonts and caption alignment reach this handler. The node table
            // Show flags carry dictionary keys and are handled in the loops below.
            if (name_to_find.Contains("m_NodeTable"))
            {
                UpdateProperty_NodeTables(e, name_to_find, valueIsWholeObject);
                return;
            }

            // Link table fonts and caption alignment. The link table Show flags are handled by the
            // second loop below.
            if (name_to_find.Contains("m_LinkTable"))
            {
                UpdateProperty_LinkTables(e, name_to_find, valueIsWholeObject);
                return;
            }








            // No field prefix matched, so the name is taken as a table key from the node or link
            // definitions. valueIsWholeObject is reused here to hold the parsed Show flag.
            foreach (KeyValuePair<string, cTable> node_table in this.m_Def_NodeTables)
            {
                // Compares the edited item's own name with the table key. Boolean.TryParse accepts
                // True or False in any letter case, and any other text leaves Show unchanged.
                if (string.Equals(e.ChangedItem.PropertyDescriptor.Name, node_table.Key))
                {
                    // resolve: axis, vscale, ... etc.
                    if (!Boolean.TryParse(e.ChangedItem.Value.ToString(), out valueIsWholeObject)) { break; }
                    // Show is set on the shared cTable, so whoever owns the table definitions sees
                    // the new flag without another call.
                    node_table.Value.Show = valueIsWholeObject;
                    break;
                }
            }

            // The link loop runs even after a node match, so a key present in both dictionaries
            // sets Show in both. A failed parse here returns, which ends the method, since this
            // loop is last.
            foreach (KeyValuePair<string, cTable> link_table in this.m_Def_LinkTables)
            {
                if (string.Equals(e.ChangedItem.PropertyDescriptor.Name, link_table.Key))
                {
                    // resolve: axis, vscale, ... etc.
                    if (!Boolean.TryParse(e.ChangedItem.Value.ToString(), out valueIsWholeObject)) { return; }
                    link_table.Value.Show = valueIsWholeObject;
                    break;
                }
            }

        }

        /// <summary>
        /// Called from the constructor, and can be called later to restore the legend defaults. It
        /// writes the fields directly, giving the caption text and the position X 300 and Y
        /// int.MinValue.
        /// </summary>
        public void ResetTextLegend()
        {
            m_TextLegend_Label = "LEGENDA:";
            m_TextLegend_Position.Y = int.MinValue;
            m_TextLegend_Position.X = 300;
        }
        #endregion METHODS


        #region REMPTY_CODE

        #region FillPropertyBag

        private void FillPropertyBag_PageArrangements(ref sellaTiaPropertyBag pb)
        {
            // The letter prefix in each group name keeps the groups in A to H order when the grid
            // sorts categories by name.
            string gr = "A) Page arrangement";

            // The first argument is the key that UpdateProperty matches. It must equal a case
            // label in UpdateProperty_PageArrangements, or an edit to the item changes nothing.
            sellaTiaPropertyItem pi = new sellaTiaPropertyItem("m_PageShow", "Show", "Show/hide page edges", gr, m_PageShow);
            pi.CustomTypeConverter = new BooleanConverter();
            pi.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi);

            sellaTiaPropertyItem pi1 = new sellaTiaPropertyItem("m_PageSize", "Size", "Page size", gr, m_PageSize);
            // Width and Height edits made inside this item come back as sub-property changes,
            // which UpdateProperty_PageArrangements applies to a single member of m_PageSize.
            pi1.CustomTypeConverter = new PageSizeConverter();
            pi1.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi1);

            sellaTiaPropertyItem pi2 = new sellaTiaPropertyItem("m_PageMargins", "Margins", "Margins size", gr, m_PageMargins);
            pi2.CustomTypeConverter = new MarginsSizeConverter();
            pi2.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi2);

            sellaTiaPropertyItem pi3 = new sellaTiaPropertyItem("m_PageEdgeToZero", "Edge to zero", "Distance from left/bottom edge to zero point (datum x zero stationing)", gr, m_PageEdgeToZero);
            // PointConverter lets the grid expand X and Y, and each member edit arrives with
            // valueIsWholeObject false.
            pi3.CustomTypeConverter = new PointConverter();
            pi3.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi3);
        }

        private void FillPropertyBag_ScaleDefinition(ref sellaTiaPropertyBag pb)
        {
            string gr = "B) Section drawing scale";

            // Edited as an integer, and UpdateProperty_ScaleDefinition parses the value again with
            // Int32.TryParse before storing it.
            sellaTiaPropertyItem pi0 = new sellaTiaPropertyItem("m_ScaleHorizontal", "Horizontal", "Horizontal scale", gr, m_ScaleHorizontal);
            pi0.CustomTypeConverter = new Int32Converter();
            pi0.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi0);

            sellaTiaPropertyItem pi1 = new sellaTiaPropertyItem("m_ScaleVertical", "Vertical", "Vertical scale", gr, m_ScaleVertical);
            pi1.CustomTypeConverter = new Int32Converter();
            pi1.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi1);

            // Dotted keys are not field names but paths to a member of the label. The switch in
            // UpdateProperty_ScaleDefinition matches them as whole strings.
            sellaTiaPropertyItem pi3 = new sellaTiaPropertyItem("m_ScaleDirectLabel.Show", "Show label", "Show scale label", gr, m_ScaleDirectLabel.Show);
            pi3.CustomTypeConverter = new BooleanConverter();
            pi3.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi3);

            sellaTiaPropertyItem pi4 = new sellaTiaPropertyItem("m_ScaleDirectLabel.TableName", "Label format", "Scale label format", gr, m_ScaleDirectLabel.TableName);
            pi4.CustomTypeConverter = new StringConverter();
            pi4.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi4);

            // Both the whole Point and single X or Y edits are handled for this key.
            sellaTiaPropertyItem pi5 = new sellaTiaPropertyItem("m_ScaleDirectLabel.Shift", "Label position", "Scale label position", gr, m_ScaleDirectLabel.Shift);
            pi5.CustomTypeConverter = new PointConverter();
            pi5.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi5);

            sellaTiaPropertyItem pi6 = new sellaTiaPropertyItem("m_ScaleDirectLabel.IsHorizontal", "Is horizontal", "Scale label is horizontaly oriented", gr, m_ScaleDirectLabel.IsHorizontal);
            pi6.CustomTypeConverter = new BooleanConverter();
            pi6.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi6);

            sellaTiaPropertyItem pi7 = new sellaTiaPropertyItem("m_ScaleDirectLabel.Format.Alignment", "Horizontal alignment", "Scale label horizontal alignment", gr, m_ScaleDirectLabel.Format.Alignment);
            // The data source lists every StringAlignment value. The update path maps the chosen
            // value back by its name: Near, Center or Far.
            pi7.Datasource = System.Enum.GetValues(typeof(StringAlignment));
            pi7.CustomTypeConverter = new EnumStringConverter();
            pi7.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi7);

            sellaTiaPropertyItem pi8 = new sellaTiaPropertyItem("m_ScaleDirectLabel.Format.LineAlignment", "Vertical alignment", "Scale label vertical alignment", gr, m_ScaleDirectLabel.Format.LineAlignment);
            pi8.Datasource = System.Enum.GetValues(typeof(StringAlignment));
            pi8.CustomTypeConverter = new EnumStringConverter();
            pi8.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi8);

            sellaTiaPropertyItem pi9 = new sellaTiaPropertyItem("m_ScaleFont", "Label font", "Scale label font", gr, m_ScaleFont);
            // Font edits come back either as a whole Font or as a single member; a Name or Size
            // change rebuilds the font.
            pi9.CustomTypeConverter = new FontConverterAdjustment();
            pi9.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi9);

            sellaTiaPropertyItem pi10 = new sellaTiaPropertyItem("m_ScaleFontColor", "Label color", "Scale label font color", gr, m_ScaleFontColor);
            // The update path casts the edited value straight to Color.
            pi10.CustomTypeConverter = new ColorConverter();
            pi10.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi10);
        }

        /// <summary>
        /// Mirrors the scale label group item by item, with the profile name text in place of the
        /// label format and without the two scale numbers.
        /// </summary>
        private void FillPropertyBag_ProfileName(ref sellaTiaPropertyBag pb)
        {
            string gr = "C) Section profile name";

            sellaTiaPropertyItem pi3 = new sellaTiaPropertyItem("m_ProfileNameDirectLabel.Show", "Show label", "Show profile name label", gr, m_ProfileNameDirectLabel.Show);
            pi3.CustomTypeConverter = new BooleanConverter();
            pi3.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi3);

            // TableName holds the displayed profile name here and is stored from the edited value
            // as plain text.
            sellaTiaPropertyItem pi4 = new sellaTiaPropertyItem("m_ProfileNameDirectLabel.TableName", "Label text", "Profile name text", gr, m_ProfileNameDirectLabel.TableName);
            pi4.CustomTypeConverter = new StringConverter();
            pi4.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi4);

            sellaTiaPropertyItem pi5 = new sellaTiaPropertyItem("m_ProfileNameDirectLabel.Shift", "Label position", "Profile name label position", gr, m_ProfileNameDirectLabel.Shift);
            pi5.CustomTypeConverter = new PointConverter();
            pi5.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi5);

            sellaTiaPropertyItem pi6 = new sellaTiaPropertyItem("m_ProfileNameDirectLabel.IsHorizontal", "Is horizontal", "Profile name label is horizontaly oriented", gr, m_ProfileNameDirectLabel.IsHorizontal);
            pi6.CustomTypeConverter = new BooleanConverter();
            pi6.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi6);

            sellaTiaPropertyItem pi7 = new sellaTiaPropertyItem("m_ProfileNameDirectLabel.Format.Alignment", "Horizontal alignment", "Profile name label horizontal alignment", gr, m_ProfileNameDirectLabel.Format.Alignment);
            pi7.Datasource = System.Enum.GetValues(typeof(StringAlignment));
            pi7.CustomTypeConverter = new EnumStringConverter();
            pi7.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi7);

            sellaTiaPropertyItem pi8 = new sellaTiaPropertyItem("m_ProfileNameDirectLabel.Format.LineAlignment", "Vertical alignment", "Profile name label vertical alignment", gr, m_ProfileNameDirectLabel.Format.LineAlignment);
            pi8.Datasource = System.Enum.GetValues(typeof(StringAlignment));
            pi8.CustomTypeConverter = new EnumStringConverter();
            pi8.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi8);

            sellaTiaPropertyItem pi9 = new sellaTiaPropertyItem("m_ProfileNameFont", "Label font", "Profile name label font", gr, m_ProfileNameFont);
            pi9.CustomTypeConverter = new FontConverterAdjustment();
            pi9.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi9);

            sellaTiaPropertyItem pi10 = new sellaTiaPropertyItem("m_ProfileNameFontColor", "Label color", "Profile name label font color", gr, m_ProfileNameFontColor);
            pi10.CustomTypeConverter = new ColorConverter();
            pi10.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi10);
        }

        private void FillPropertyBag_ReferencePlane(ref sellaTiaPropertyBag pb)
        {
            string gr = "D) Reference plane";

            // Group D holds seven items in the order show, scale labels, offset, style, format,
            // font and pen.
            sellaTiaPropertyItem pi = new sellaTiaPropertyItem("m_ReferencePlaneShow", "Show", "Show/hides reference plane", gr, m_ReferencePlaneShow);
            pi.CustomTypeConverter = new BooleanConverter();
            pi.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi);

            sellaTiaPropertyItem pi1 = new sellaTiaPropertyItem("m_ReferencePlaneShowScaleLabels", "Show scale labels", "Show/hides reference plane scale labels", gr, m_ReferencePlaneShowScaleLabels);
            pi1.CustomTypeConverter = new BooleanConverter();
            pi1.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi1);

            sellaTiaPropertyItem pi2 = new sellaTiaPropertyItem("m_ReferencePlaneOffset", "Offset", "Reference plane line offset from grid left edge", gr, m_ReferencePlaneOffset);
            pi2.CustomTypeConverter = new Int32Converter();
            pi2.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi2);

            sellaTiaPropertyItem pi3 = new sellaTiaPropertyItem("m_ReferencePlaneStyle", "Style", "Reference plane label style", gr, m_ReferencePlaneStyle);
            pi3.Position = pb.Properties.Count + 1;
            // Only the eReferencePlaneStyle names Text and SpotHeight are mapped back by
            // UpdateProperty_ReferencePlane.
            pi3.Datasource = Enum.GetValues(typeof(eReferencePlaneStyle));
            pi3.CustomTypeConverter = new EnumStringConverter();
            pb.Properties.Add(pi3);

            // The update path writes this field directly and does not use the ReferencePlaneFormat
            // setter's placeholder test.
            sellaTiaPropertyItem pi4 = new sellaTiaPropertyItem("m_ReferencePlaneFormat", "Format", "Reference plane label format", gr, m_ReferencePlaneFormat);
            pi4.CustomTypeConverter = new StringConverter();
            pi4.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi4);

            sellaTiaPropertyItem pi5 = new sellaTiaPropertyItem("m_ReferencePlaneFont", "Font", "Reference plane label font", gr, m_ReferencePlaneFont);
            pi5.CustomTypeConverter = new FontConverterAdjustment();
            pi5.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi5);

            sellaTiaPropertyItem pi6 = new sellaTiaPropertyItem("m_ReferencePlanePen", "Pen", "Reference plane pen", gr, m_ReferencePlanePen);
            // Pen member edits for Color, DashStyle and Width change the current pen in place when
            // they come back.
            pi6.CustomTypeConverter = new PenConverter();
            pi6.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi6);
        }

        private void FillPropertyBag_Grid(ref sellaTiaPropertyBag pb)
        {
            string gr = "E) Grid";

            // Group E exposes the grid on/off flag, both label flags, the label font and the pen.
            sellaTiaPropertyItem pi = new sellaTiaPropertyItem("m_GridShow", "Show", "Show/hide grid", gr, m_GridShow);
            pi.CustomTypeConverter = new BooleanConverter();
            pi.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi);

            sellaTiaPropertyItem pi1 = new sellaTiaPropertyItem("m_GridShowVerticalLabels", "Show vert. labels", "Show/hide grid vertical labels", gr, m_GridShowVerticalLabels);
            pi1.CustomTypeConverter = new BooleanConverter();
            pi1.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi1);

            sellaTiaPropertyItem pi2 = new sellaTiaPropertyItem("m_GridShowHorizontalLabels", "Show horiz. labels", "Show/hide grid horizontal labels", gr, m_GridShowHorizontalLabels);
            pi2.CustomTypeConverter = new BooleanConverter();
            pi2.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi2);

            sellaTiaPropertyItem pi3 = new sellaTiaPropertyItem("m_GridFont", "Label font", "Grid label font", gr, m_GridFont);
            pi3.CustomTypeConverter = new FontConverterAdjustment();
            pi3.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi3);

            sellaTiaPropertyItem pi4 = new sellaTiaPropertyItem("m_GridPen", "Pen", "Grid pen", gr, m_GridPen);
            // Grid pen edits come back through the same in-place member handling as the reference
            // plane pen.
            pi4.CustomTypeConverter = new PenConverter();
            pi4.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi4);
        }

        private void FillPropertyBag_VerticalScale(ref sellaTiaPropertyBag pb)
        {
            string gr = "F) Vertical scale";

            // Group F holds seven items, ending with the caption, which may still be null when the
            // bag is built.
            sellaTiaPropertyItem pi = new sellaTiaPropertyItem("m_VerticalScaleShow", "Show", "Show/hide vertical scale", gr, m_VerticalScaleShow);
            pi.CustomTypeConverter = new BooleanConverter();
            pi.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi);

            sellaTiaPropertyItem pi1 = new sellaTiaPropertyItem("m_VerticalScaleShowLabels", "Show labels", "Show/hide vertical scale labels", gr, m_VerticalScaleShowLabels);
            pi1.CustomTypeConverter = new BooleanConverter();
            pi1.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi1);

            sellaTiaPropertyItem pi2 = new sellaTiaPropertyItem("m_VerticalScaleOffset", "Offset", "Vertical scale offset from grid left edge", gr, m_VerticalScaleOffset);
            pi2.CustomTypeConverter = new Int32Converter();
            pi2.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi2);

            sellaTiaPropertyItem pi3 = new sellaTiaPropertyItem("m_VerticalScaleStyle", "Style", "Vertical scale style", gr, m_VerticalScaleStyle);
            pi3.Position = pb.Properties.Count + 1;
            // The data source lists every eVerticalScaleStyle value, but only the five names in
            // UpdateProperty_VerticalScale are mapped back.
            pi3.Datasource = Enum.GetValues(typeof(eVerticalScaleStyle));
            pi3.CustomTypeConverter = new EnumStringConverter();
            pb.Properties.Add(pi3);

            sellaTiaPropertyItem pi4 = new sellaTiaPropertyItem("m_VerticalScaleFont", "Labels font", "Vertical scale labels font", gr, m_VerticalScaleFont);
            pi4.CustomTypeConverter = new FontConverterAdjustment();
            pi4.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi4);

            sellaTiaPropertyItem pi5 = new sellaTiaPropertyItem("m_VerticalScalePen", "Pen", "Vertical scale pen", gr, m_VerticalScalePen);
            pi5.CustomTypeConverter = new PenConverter();
            pi5.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi5);

            sellaTiaPropertyItem pi6 = new sellaTiaPropertyItem("m_VerticalScaleCaption", "Caption", "Vertical scale caption", gr, m_VerticalScaleCaption);
            pi6.CustomTypeConverter = new StringConverter();
            pi6.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi6);
        }

        private void FillPropertyBag_NodeTables(ref sellaTiaPropertyBag pb)
        {
            string gr = "G) Node tables";

            // The two table fonts and the caption alignment use fixed m_NodeTable keys, which the
            // prefix test in UpdateProperty sends to UpdateProperty_NodeTables.
            sellaTiaPropertyItem pi1 = new sellaTiaPropertyItem("m_NodeTableTextFont", "Text font", "Node table text font", gr, m_NodeTableTextFont);
            pi1.CustomTypeConverter = new FontConverterAdjustment();
            pi1.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi1);

            sellaTiaPropertyItem pi2 = new sellaTiaPropertyItem("m_NodeTableCaptionFont", "Caption font", "Node table caption font", gr, m_NodeTableCaptionFont);
            pi2.CustomTypeConverter = new FontConverterAdjustment();
            pi2.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi2);

            sellaTiaPropertyItem pi3 = new sellaTiaPropertyItem("m_NodeTableCaptionAlignment", "Caption alignment", "Node table caption alignment", gr, m_NodeTableCaptionAlignment);
            pi3.Datasource = System.Enum.GetValues(typeof(StringAlignment));
            pi3.CustomTypeConverter = new EnumStringConverter();
            pi3.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi3);

            // Adds one boolean item per table definition, keyed by the dictionary key, which
            // UpdateProperty falls back to when no field prefix matches. The label and description
            // come from DisplayName, and the positions follow the dictionary's enumeration order.
            foreach (KeyValuePair<string, cTable> node_table in this.m_Def_NodeTables)
            {
                // Both indexer lookups use the key being enumerated, so they return the same
                // cTable as node_table.Value.
                sellaTiaPropertyItem pi_auto = new sellaTiaPropertyItem(node_table.Key, m_Def_NodeTables[node_table.Key].DisplayName, "Show/hide " + m_Def_NodeTables[node_table.Key].DisplayName, gr, node_table.Value.Show);
                pi_auto.CustomTypeConverter = new BooleanConverter();
                pi_auto.Position = pb.Properties.Count + 1;
                pb.Properties.Add(pi_auto);
            }
        }

        private void FillPropertyBag_LinkTables(ref sellaTiaPropertyBag pb)
        {
            string gr = "H) Link tables";

            sellaTiaPropertyItem pi7 = new sellaTiaPropertyItem("m_LinkTableTextFont", "Text font", "Link table text font", gr, m_LinkTableTextFont);
            pi7.CustomTypeConverter = new FontConverterAdjustment();
            pi7.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi7);

            sellaTiaPropertyItem pi8 = new sellaTiaPropertyItem("m_LinkTableCaptionFont", "Caption font", "Link table caption font", gr, m_LinkTableCaptionFont);
            pi8.CustomTypeConverter = new FontConverterAdjustment();
            pi8.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi8);

            sellaTiaPropertyItem pi9 = new sellaTiaPropertyItem("m_LinkTableCaptionAlignment", "Caption alignment", "Link table caption alignment", gr, m_LinkTableCaptionAlignment);
            pi9.Datasource = System.Enum.GetValues(typeof(StringAlignment));
            pi9.CustomTypeConverter = new EnumStringConverter();
            pi9.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi9);

            // Same as the node table loop. An empty dictionary adds only the three font and
            // alignment items.
            foreach (KeyValuePair<string, cTable> link_table in this.m_Def_LinkTables)
            {
                sellaTiaPropertyItem pi_auto = new sellaTiaPropertyItem(link_table.Key, m_Def_LinkTables[link_table.Key].DisplayName, "Show/hide " + m_Def_LinkTables[link_table.Key].DisplayName, gr, link_table.Value.Show);
                pi_auto.CustomTypeConverter = new BooleanConverter();
                pi_auto.Position = pb.Properties.Count + 1;
                pb.Properties.Add(pi_auto);
            }
        }
        #endregion FillPropertyBag

        #region UpdateProperty

        /// <summary>
        /// b carries valueIsWholeObject from UpdateProperty. True replaces the whole struct, and false
        /// patches a single Width, Height, X or Y member.
        /// </summary>
        private void UpdateProperty_PageArrangements(PropertyValueChangedEventArgs e, string name_to_find, bool b)
        {
            // A key that matches none of the cases leaves every page field unchanged.
            switch (name_to_find)
            {
                case "m_PageShow":
                    // b is overwritten with the parsed value. Text other than True or False in any
                    // case returns without changing m_PageShow.
                    if (!Boolean.TryParse(e.ChangedItem.Value.ToString(), out b)) { return; }
                    m_PageShow = b;
                    break;



                case "m_PageSize":
                    // A whole-object edit unboxes the new Size. A member edit acts only when the
                    // item belongs to a Size: for example, Height 2000 turns the default 2970 x
                    // 2100 into 2970 x 2000.
                    if (b) { m_PageSize = (Size)e.ChangedItem.Value; break; }
                    if (e.ChangedItem.PropertyDescriptor.ComponentType == typeof(Size))
                    {
                        if (e.ChangedItem.PropertyDescriptor.Name.Equals("Height"))
                        { m_PageSize.Height = (int)(e.ChangedItem.Value); }
                        if (e.ChangedItem.PropertyDescriptor.Name.Equals("Width"))
                        { m_PageSize.Width = (int)(e.ChangedItem.Value); }
                    }
                    break;



                case "m_PageMargins":
                    // Same handling as the page size: a Width edit of 30 turns the default margins
                    // 50 x 50 into 30 x 50.
                    if (b) { m_PageMargins = (Size)e.ChangedItem.Value; break; }
                    if (e.ChangedItem.PropertyDescriptor.ComponentType == typeof(Size))
                    {
                        if (e.ChangedItem.PropertyDescriptor.Name.Equals("Height"))
                        { m_PageMargins.Height = (int)(e.ChangedItem.Value); }
                        if (e.ChangedItem.PropertyDescriptor.Name.Equals("Width"))
                        { m_PageMargins.Width = (int)(e.ChangedItem.Value);}
                    }
                        break;



                case "m_PageEdgeToZero":
                    // Example: a Y edit of 800 turns the default point (500, 1000) into (500,
                    // 800), with X unchanged.
                    if (b) { m_PageEdgeToZero = (Point)e.ChangedItem.Value; break; }
                    if (e.ChangedItem.PropertyDescriptor.ComponentType == typeof(Point))
                    {
                        if (e.ChangedItem.PropertyDescriptor.Name.Equals("X"))
                        { m_PageEdgeToZero.X = (int)(e.ChangedItem.Value); }
                        if (e.ChangedItem.PropertyDescriptor.Name.Equals("Y"))
                        { m_PageEdgeToZero.Y = (int)(e.ChangedItem.Value);}
                    }
                        break;
            }
        }


        private void UpdateProperty_ScaleDefinition(PropertyValueChangedEventArgs e, string name_to_find, bool b)
        {
            // Holds the parsed integer for both scale cases.
            int val_int = 0;
            switch (name_to_find)
            {
                case "m_ScaleHorizontal":
                    // A value that does not parse leaves the scale unchanged. Zero or negative
                    // numbers are accepted here; LatLongScaleRate divides by the vertical scale,
                    // so a vertical scale of zero is refused below.
                    if (!Int32.TryParse(e.ChangedItem.Value.ToString(), out val_int)) { return; }
                    m_ScaleHorizontal = val_int;
                    break;



                case "m_ScaleVertical":
                    // Example: "250" is stored, and LatLongScaleRate becomes 1000 / 250 = 4.
                    // "-100" also passes and gives -10. "0" or text that does not parse returns,
                    // keeping the old scale.
                    if (!Int32.TryParse(e.ChangedItem.Value.ToString(), out val_int) || val_int == 0) { return; }
                    m_ScaleVertical = val_int;
                    break;



                case "m_ScaleDirectLabel.Show":
                    // b is reused for the parsed flag, so True or False text in any case sets
                    // Show, and anything else returns.
                    if (!Boolean.TryParse(e.ChangedItem.Value.ToString(), out b)) { return; }
                    m_ScaleDirectLabel.Show = b;
                    break;



                case "m_ScaleDirectLabel.TableName":
                    // The edited value is stored as text without checks, so any string, including
                    // one without placeholders, becomes the label text.
                    m_ScaleDirectLabel.TableName = e.ChangedItem.Value.ToString();
                    break;



                case "m_ScaleDirectLabel.Shift":
                    // With b true the whole Point replaces Shift. Otherwise only the X or Y member
                    // named by the changed item is written.
                    if (b  ) { m_ScaleDirectLabel.Shift = (Point)e.ChangedItem.Value; break; }
                    if (e.ChangedItem.PropertyDescriptor.ComponentType == typeof(Point)) 
          {
                        if (e.ChangedItem.PropertyDescriptor.Name.Equals("X"))
                        { m_ScaleDirectLabel.Shift.X = (int)(e.ChangedItem.Value); }
                        if (e.ChangedItem.PropertyDescriptor.Name.Equals("Y"))
                        { m_ScaleDirectLabel.Shift.Y = (int)(e.ChangedItem.Value); }
                    }
        break;



                case "m_ScaleDirectLabel.IsHorizontal":
                    if (!Boolean.TryParse(e.ChangedItem.Value.ToString(), out b)) { return; }
                    m_ScaleDirectLabel.IsHorizontal = b;
                    break;



                case "m_ScaleDirectLabel.Format.Alignment":
                    // The grid value is matched by its enum name. Any text other than Near, Center
                    // or Far leaves the alignment as it was.
                    switch (e.ChangedItem.Value.ToString())
                    {
                        case "Near":
                            m_ScaleDirectLabel.Format.Alignment = StringAlignment.Near;
                            break;
                        case "Center":
                            m_ScaleDirectLabel.Format.Alignment = StringAlignment.Center;
                            break;
                        case "Far":
                            m_ScaleDirectLabel.Format.Alignment = StringAlignment.Far;
                            break;
                    }
                    break;



                case "m_ScaleDirectLabel.Format.LineAlignment":
                    // Vertical alignment is mapped back by name in the same way, through the
                    // LineAlignment member of Format.
                    switch (e.ChangedItem.Value.ToString())
                    {
                        case "Near":
                            m_ScaleDirectLabel.Format.LineAlignment = StringAlignment.Near;
                            break;
                        case "Center":
                            m_ScaleDirectLabel.Format.LineAlignment = StringAlignment.Center;
                            break;
                        case "Far":
                            m_ScaleDirectLabel.Format.LineAlignment = StringAlignment.Far;
                            break;
                    }
                    break;



                case "m_ScaleFont":
                    // A whole new Font replaces the field. A member edit rebuilds the font
                    // instead, because a Font cannot be changed: Size 40 changed to 30 gives Arial
                    // 30 px Regular, a Name change keeps size and style, and any other member
                    // rebuilds the font with the same three values. The rebuilt font is in pixel
                    // units.
                    if (b) { m_ScaleFont = (Font)e.ChangedItem.Value; break; }
                    if (e.ChangedItem.PropertyDescriptor.ComponentType == typeof(Font))
                    {
                        string fontFamilyName = m_ScaleFont.Name;
                        float fSize = m_ScaleFont.Size;
                        FontStyle fStyle = m_ScaleFont.Style;
                        if (e.ChangedItem.PropertyDescriptor.Name.Equals("Name"))
                        { fontFamilyName = e.ChangedItem.Value.ToString(); }
                        else if (e.ChangedItem.PropertyDescriptor.Name.Equals("Size"))
                        { fSize = (float)(e.ChangedItem.Value); }

                        // The old font is disposed before the field takes the new one, so the
                        // field never keeps a font that has already been disposed.
                        m_ScaleFont.Dispose(); m_ScaleFont = null;
                        m_ScaleFont = new Font(fontFamilyName, fSize, fStyle, GraphicsUnit.Pixel);
                    }
                        break;



                case "m_ScaleFontColor":
                    // Color is a value type, so the unboxed value is stored without touching any
                    // other setting.
                    m_ScaleFontColor = (Color)e.ChangedItem.Value;
                    break;
            }
        }

        private void UpdateProperty_ProfileName(PropertyValueChangedEventArgs e, string name_to_find, bool b)
        {
            // Handles the same member keys as the scale label in UpdateProperty_ScaleDefinition,
            // applied to the profile name label, its font and its color.
            switch (name_to_find)
            {
                case "m_ProfileNameDirectLabel.Show":
                    if (!Boolean.TryParse(e.ChangedItem.Value.ToString(), out b)) { return; }
                    m_ProfileNameDirectLabel.Show = b;
                    break;



                case "m_ProfileNameDirectLabel.TableName":
                    // Stores the edited profile name text as given, including an empty string.
                    m_ProfileNameDirectLabel.TableName = e.ChangedItem.Value.ToString();
                    break;



                case "m_ProfileNameDirectLabel.Shift":
                    // With b true the whole Point is assigned. Otherwise X or Y is written alone,
                    // which works because Shift is a field of the label.
                    if (b) { m_ProfileNameDirectLabel.Shift = (Point)e.ChangedItem.Value; break; }
                    if (e.ChangedItem.PropertyDescriptor.ComponentType == typeof(Point))
                    {
                        if (e.ChangedItem.PropertyDescriptor.Name.Equals("X"))
                        { m_ProfileNameDirectLabel.Shift.X = (int)(e.ChangedItem.Value); }
                        if (e.ChangedItem.PropertyDescriptor.Name.Equals("Y"))
                        { m_ProfileNameDirectLabel.Shift.Y = (int)(e.ChangedItem.Value); }
                    }
                        break;



                case "m_ProfileNameDirectLabel.IsHorizontal":
                    if (!Boolean.TryParse(e.ChangedItem.Value.ToString(), out b)) { return; }
                    m_ProfileNameDirectLabel.IsHorizontal = b;
                    break;



                case "m_ProfileNameDirectLabel.Format.Alignment":
                    // Alignment names other than Near, Center and Far leave the profile name
                    // alignment unchanged.
                    switch (e.ChangedItem.Value.ToString())
                    {
                        case "Near":
                            m_ProfileNameDirectLabel.Format.Alignment = StringAlignment.Near;
                            break;
                        case "Center":
                            m_ProfileNameDirectLabel.Format.Alignment = StringAlignment.Center;
                            break;
                        case "Far":
                            m_ProfileNameDirectLabel.Format.Alignment = StringAlignment.Far;
                            break;
                    }
                    break;



                case "m_ProfileNameDirectLabel.Format.LineAlignment":
                    switch (e.ChangedItem.Value.ToString())
                    {
                        case "Near":
                            m_ProfileNameDirectLabel.Format.LineAlignment = StringAlignment.Near;
                            break;
                        case "Center":
                            m_ProfileNameDirectLabel.Format.LineAlignment = StringAlignment.Center;
                            break;
                        case "Far":
                            m_ProfileNameDirectLabel.Format.LineAlignment = StringAlignment.Far;
                            break;
                    }
                        break;



                case "m_ProfileNameFont":
                    // Same rebuild as the scale font: a Name or Size member edit produces a new
                    // pixel-unit font with the old style, after the previous font is disposed.
                    if (b) { m_ProfileNameFont = (Font)e.ChangedItem.Value; break; }
                    if (e.ChangedItem.PropertyDescriptor.ComponentType == typeof(Font))
                    {
                        string fontFamilyName = m_ProfileNameFont.Name;
                        float fSize = m_ProfileNameFont.Size;
                        FontStyle fStyle = m_ProfileNameFont.Style;
                        if (e.ChangedItem.PropertyDescriptor.Name.Equals("Name"))
                        { fontFamilyName = e.ChangedItem.Value.ToString(); }
                        else if (e.ChangedItem.PropertyDescriptor.Name.Equals("Size"))
                        { fSize = (float)(e.ChangedItem.Value); }

                        m_ProfileNameFont.Dispose(); m_ProfileNameFont = null;
                        m_ProfileNameFont = new Font(fontFamilyName, fSize, fStyle, GraphicsUnit.Pixel);
                    }
                        break;



                case "m_ProfileNameFontColor":
                    // The edited value is unboxed straight to Color.
                    m_ProfileNameFontColor = (Color)e.ChangedItem.Value;
                    break;
            }
        }

        private void UpdateProperty_ReferencePlane(PropertyValueChangedEventArgs e, string name_to_find, bool b)
        {
            int val_int = 0;
            switch (name_to_find)
            {
                case "m_ReferencePlaneShow":
                    // b is reused for the parsed flag, and any text that does not parse returns
                    // with the reference plane flag unchanged.
                    if (!Boolean.TryParse(e.ChangedItem.Value.ToString(), out b)) { return; }
                    m_ReferencePlaneShow = b;
                    break;



                case "m_ReferencePlaneShowScaleLabels":
                    if (!Boolean.TryParse(e.ChangedItem.Value.ToString(), out b)) { return; }
                    m_ReferencePlaneShowScaleLabels = b;
                    break;



                case "m_ReferencePlaneOffset":
                    // Any integer that parses is kept, negative ones included. Text that does not
                    // parse returns without a change.
                    if (!Int32.TryParse(e.ChangedItem.Value.ToString(), out val_int)) { return; }
                    m_ReferencePlaneOffset = val_int;
                    break;



                case "m_ReferencePlaneStyle":
                    // Only Text and SpotHeight are recognised, and any other name leaves the style
                    // as it was.
                    switch (e.ChangedItem.Value.ToString())
                    {
                        case "Text":
                            m_ReferencePlaneStyle = eReferencePlaneStyle.Text;
                            break;
                        case "SpotHeight":
                            m_ReferencePlaneStyle = eReferencePlaneStyle.SpotHeight;
                            break;
                    }
                    break;



                case "m_ReferencePlaneFormat":
                    // Stored without the placeholder test of the ReferencePlaneFormat setter, so
                    // text such as "height" becomes the format here.
                    m_ReferencePlaneFormat = e.ChangedItem.Value.ToString();
                    break;



                case "m_ReferencePlaneFont":
                    // Whole-object and member font edits follow the same steps as the scale font.
                    if (b) { m_ReferencePlaneFont = (Font)e.ChangedItem.Value; break; }
                    if (e.ChangedItem.PropertyDescriptor.ComponentType == typeof(Font))
                    {
                        string fontFamilyName = m_ReferencePlaneFont.Name;
                        float fSize = m_ReferencePlaneFont.Size;
                        FontStyle fStyle = m_ReferencePlaneFont.Style;
                        if (e.ChangedItem.PropertyDescriptor.Name.Equals("Name"))
                        { fontFamilyName = e.ChangedItem.Value.ToString(); }
                        else if (e.ChangedItem.PropertyDescriptor.Name.Equals("Size"))
                        { fSize = (float)(e.ChangedItem.Value); }

                        m_ReferencePlaneFont.Dispose(); m_ReferencePlaneFont = null;
                        m_ReferencePlaneFont = new Font(fontFamilyName, fSize, fStyle, GraphicsUnit.Pixel);
                    }
                        break;



                case "m_ReferencePlanePen":
                    if (b) { m_ReferencePlanePen = (Pen)e.ChangedItem.Value; break; }
                    if (e.ChangedItem.PropertyDescriptor.ComponentType == typeof(Pen))
                    {
                        if (e.ChangedItem.PropertyDescriptor.Name.Equals("Color"))
                        { m_ReferencePlanePen.Color = (Color)e.ChangedItem.Value; }
                        else if (e.ChangedItem.PropertyDescriptor.Name.Equals("DashStyle"))
                        { m_ReferencePlanePen.DashStyle = (DashStyle)e.ChangedItem.Value; }
                        else if (e.ChangedItem.PropertyDescriptor.Name.Equals("Width"))
                        { m_ReferencePlanePen.Width = (float)e.ChangedItem.Value; }
                    }
                    break;
            }
        }

        private void UpdateProperty_Grid(PropertyValueChangedEventArgs e, string name_to_find, bool b)
        {
            switch (name_to_find)
            {
                case "m_GridShow":
                    // Each of the three grid flags is parsed with Boolean.TryParse, and text that
                    // does not parse returns without a change.
                    if (!Boolean.TryParse(e.ChangedItem.Value.ToString(), out b)) { return; }
                    m_GridShow = b;
                    break;



                case "m_GridShowVerticalLabels":
                    if (!Boolean.TryParse(e.ChangedItem.Value.ToString(), out b)) { return; }
                    m_GridShowVerticalLabels = b;
                    break;



                case "m_GridShowHorizontalLabels":
                    if (!Boolean.TryParse(e.ChangedItem.Value.ToString(), out b)) { return; }
                    m_GridShowHorizontalLabels = b;
                    break;



                case "m_GridFont":
                    // Grid font edits are rebuilt in pixel units like the other fonts, keeping the
                    // old style.
                    if (b) { m_GridFont = (Font)e.ChangedItem.Value; break; }
                    if (e.ChangedItem.PropertyDescriptor.ComponentType == typeof(Font))
                    {
                        string fontFamilyName = m_GridFont.Name;
                        float fSize = m_GridFont.Size;
                        FontStyle fStyle = m_GridFont.Style;
                        if (e.ChangedItem.PropertyDescriptor.Name.Equals("Name"))
                        { fontFamilyName = e.ChangedItem.Value.ToString(); }
                        else if (e.ChangedItem.PropertyDescriptor.Name.Equals("Size"))
                        { fSize = (float)(e.ChangedItem.Value); }

                        m_GridFont.Dispose(); m_GridFont = null;
                        m_GridFont = new Font(fontFamilyName, fSize, fStyle, GraphicsUnit.Pixel);
                    }
                        break;



                case "m_GridPen":
                    // Same in-place member edits as the reference plane pen. A DashStyle edit here
                    // can replace the dashed default set by the constructor.
                    if (b) { m_GridPen = (Pen)e.ChangedItem.Value; break; }
                    if (e.ChangedItem.PropertyDescriptor.ComponentType == typeof(Pen))
                    {
                        if (e.ChangedItem.PropertyDescriptor.Name.Equals("Color"))
                        { m_GridPen.Color = (Color)e.ChangedItem.Value; }
                        else if (e.ChangedItem.PropertyDescriptor.Name.Equals("DashStyle"))
                        { m_GridPen.DashStyle = (DashStyle)e.ChangedItem.Value; }
                        else if (e.ChangedItem.PropertyDescriptor.Name.Equals("Width"))
                        { m_GridPen.Width = (float)e.ChangedItem.Value; }
                    }
                        break;
            }
        }

        private void UpdateProperty_VerticalScale(PropertyValueChangedEventArgs e, string name_to_find, bool b)
        {
            int val_int = 0;
            switch (name_to_find)
            {
                case "m_VerticalScaleShow":
                    if (!Boolean.TryParse(e.ChangedItem.Value.ToString(), out b)) { return; }
                    m_VerticalScaleShow = b;
                    break;



                case "m_VerticalScaleShowLabels":
                    if (!Boolean.TryParse(e.ChangedItem.Value.ToString(), out b)) { return; }
                    m_VerticalScaleShowLabels = b;
                    break;



                case "m_VerticalScaleOffset":
                    // Any integer that parses becomes the offset. Text that does not parse returns
                    // with the old offset kept.
                    if (!Int32.TryParse(e.ChangedItem.Value.ToString(), out val_int)) { return; }
                    m_VerticalScaleOffset = val_int;
                    break;



                case "m_VerticalScaleStyle":
                    // Five names are recognised: Axis, AxisArrow, Simple, Ruler and Map. Any other
                    // text leaves the style as it was.
                    switch (e.ChangedItem.Value.ToString())
                    {
                        case "Axis":
                            m_VerticalScaleStyle = eVerticalScaleStyle.Axis;
                            break;
                        case "AxisArrow":
                            m_VerticalScaleStyle = eVerticalScaleStyle.AxisArrow;
                            break;
                        case "Simple":
                            m_VerticalScaleStyle = eVerticalScaleStyle.Simple;
                            break;
                        case "Ruler":
                            m_VerticalScaleStyle = eVerticalScaleStyle.Ruler;
                            break;
                        case "Map":
                            m_VerticalScaleStyle = eVerticalScaleStyle.Map;
                            break;
                        }
                    break;



                case "m_VerticalScaleFont":
                    // Vertical scale font edits follow the shared pattern: a whole replacement, or
                    // a pixel-unit rebuild after a Name or Size edit.
                    if (b) { m_VerticalScaleFont = (Font)e.ChangedItem.Value; break; }
                    if (e.ChangedItem.PropertyDescriptor.ComponentType == typeof(Font))
                    {
                        string fontFamilyName = m_VerticalScaleFont.Name;
                        float fSize = m_VerticalScaleFont.Size;
                        FontStyle fStyle = m_VerticalScaleFont.Style;
                        if (e.ChangedItem.PropertyDescriptor.Name.Equals("Name"))
                        { fontFamilyName = e.ChangedItem.Value.ToString(); }
                        else if (e.ChangedItem.PropertyDescriptor.Name.Equals("Size"))
                        { fSize = (float)(e.ChangedItem.Value); }

                        m_VerticalScaleFont.Dispose(); m_VerticalScaleFont = null;
                        m_VerticalScaleFont = new Font(fontFamilyName, fSize, fStyle, GraphicsUnit.Pixel);
                    }
                        break;



                case "m_VerticalScalePen":
                    // Vertical scale pen member edits change the current pen in place, for Color,
                    // DashStyle and Width only.
                    if (b) { m_VerticalScalePen = (Pen)e.ChangedItem.Value; break; }
                    if (e.ChangedItem.PropertyDescriptor.ComponentType == typeof(Pen))
                    {
                        if (e.ChangedItem.PropertyDescriptor.Name.Equals("Color"))
                        { m_VerticalScalePen.Color = (Color)e.ChangedItem.Value; }
                        else if (e.ChangedItem.PropertyDescriptor.Name.Equals("DashStyle"))
                        { m_VerticalScalePen.DashStyle = (DashStyle)e.ChangedItem.Value; }
                        else if (e.ChangedItem.PropertyDescriptor.Name.Equals("Width"))
                        { m_VerticalScalePen.Width = (float)e.ChangedItem.Value; }
                    }
                        break;



                case "m_VerticalScaleCaption":
                    // Leading and trailing white space is removed, so "  Height [m]  " is stored
                    // as "Height [m]".
                    m_VerticalScaleCaption = e.ChangedItem.Value.ToString().Trim();
                    break;
            }
        }

        private void UpdateProperty_NodeTables(PropertyValueChangedEventArgs e, string name_to_find, bool b)
        {
            // Covers only the two node table fonts and the caption alignment. The per-table Show
            // flags are set at the end of UpdateProperty.
            switch (name_to_find)
            {
                case "m_NodeTableTextFont":
                    // Whole-object and member edits of the text font work as for the other fonts,
                    // with a pixel-unit rebuild after a Name or Size change.
                    if (b) { m_NodeTableTextFont = (Font)e.ChangedItem.Value; break; }
                    if (e.ChangedItem.PropertyDescriptor.ComponentType == typeof(Font))
                    {
                        string fontFamilyName = m_NodeTableTextFont.Name;
                        float fSize = m_NodeTableTextFont.Size;
                        FontStyle fStyle = m_NodeTableTextFont.Style;
                        if (e.ChangedItem.PropertyDescriptor.Name.Equals("Name"))
                        { fontFamilyName = e.ChangedItem.Value.ToString(); }
                        else if (e.ChangedItem.PropertyDescriptor.Name.Equals("Size"))
                        { fSize = (float)(e.ChangedItem.Value); }

                        m_NodeTableTextFont.Dispose(); m_NodeTableTextFont = null;
                        m_NodeTableTextFont = new Font(fontFamilyName, fSize, fStyle, GraphicsUnit.Pixel);
                    }
                        break;



                case "m_NodeTableCaptionFont":
                    if (b) { m_NodeTableCaptionFont = (Font)e.ChangedItem.Value; break; }
                    if (e.ChangedItem.PropertyDescriptor.ComponentType == typeof(Font))
                    {
                        string fontFamilyName = m_NodeTableCaptionFont.Name;
                        float fSize = m_NodeTableCaptionFont.Size;
                        FontStyle fStyle = m_NodeTableCaptionFont.Style;
                        if (e.ChangedItem.PropertyDescriptor.Name.Equals("Name"))
                        { fontFamilyName = e.ChangedItem.Value.ToString(); }
                        else if (e.ChangedItem.PropertyDescriptor.Name.Equals("Size"))
                        { fSize = (float)(e.ChangedItem.Value); }

                        m_NodeTableCaptionFont.Dispose(); m_NodeTableCaptionFont = null;
                        m_NodeTableCaptionFont = new Font(fontFamilyName, fSize, fStyle, GraphicsUnit.Pixel);
                    }
                        break;



                case "m_NodeTableCaptionAlignment":
                    // Caption alignment is mapped back by name, and names other than Near, Center
                    // and Far are ignored.
                    switch (e.ChangedItem.Value.ToString())
                    {
                        case "Near":
                            m_NodeTableCaptionAlignment = StringAlignment.Near;
                            break;
                        case "Center":
                            m_NodeTableCaptionAlignment = StringAlignment.Center;
                            break;
                        case "Far":
                            m_NodeTableCaptionAlignment = StringAlignment.Far;
                            break;
                    }
                    break;
            }
        }

        private void UpdateProperty_LinkTables(PropertyValueChangedEventArgs e, string name_to_find, bool b)
        {
            // The link table counterpart of UpdateProperty_NodeTables, with the same three keys
            // and the same handling.
            switch (name_to_find)
            {
                case "m_LinkTableTextFont":
                    if (b) { m_LinkTableTextFont = (Font)e.ChangedItem.Value; break; }
                    if (e.ChangedItem.PropertyDescriptor.ComponentType == typeof(Font))
                    {
                        string fontFamilyName = m_LinkTableTextFont.Name;
                        float fSize = m_LinkTableTextFont.Size;
                        FontStyle fStyle = m_LinkTableTextFont.Style;
                        if (e.ChangedItem.PropertyDescriptor.Name.Equals("Name"))
                        { fontFamilyName = e.ChangedItem.Value.ToString(); }
                        else if (e.ChangedItem.PropertyDescriptor.Name.Equals("Size"))
                        { fSize = (float)(e.ChangedItem.Value); }

                        m_LinkTableTextFont.Dispose(); m_LinkTableTextFont = null;
                        m_LinkTableTextFont = new Font(fontFamilyName, fSize, fStyle, GraphicsUnit.Pixel);
                    }
                        break;



                case "m_LinkTableCaptionFont":
                    // The caption font is rebuilt from the old name, size and style with the
                    // edited member applied, after the old font is disposed.
                    if (b) { m_LinkTableCaptionFont = (Font)e.ChangedItem.Value; break; }
                    if (e.ChangedItem.PropertyDescriptor.ComponentType == typeof(Font))
                    {
                        string fontFamilyName = m_LinkTableCaptionFont.Name;
                        float fSize = m_LinkTableCaptionFont.Size;
                        FontStyle fStyle = m_LinkTableCaptionFont.Style;
                        if (e.ChangedItem.PropertyDescriptor.Name.Equals("Name"))
                        { fontFamilyName = e.ChangedItem.Value.ToString(); }
                        else if (e.ChangedItem.PropertyDescriptor.Name.Equals("Size"))
                        { fSize = (float)(e.ChangedItem.Value); }

                        m_LinkTableCaptionFont.Dispose(); m_LinkTableCaptionFont = null;
                        m_LinkTableCaptionFont = new Font(fontFamilyName, fSize, fStyle, GraphicsUnit.Pixel);
                    }
                        break;



                case "m_LinkTableCaptionAlignment":
                    // Link caption alignment names other than Near, Center and Far leave the value
                    // unchanged.
                    switch (e.ChangedItem.Value.ToString())
                    {
                        case "Near":
                            m_LinkTableCaptionAlignment = StringAlignment.Near;
                            break;
                        case "Center":
                            m_LinkTableCaptionAlignment = StringAlignment.Center;
                            break;
                        case "Far":
                            m_LinkTableCaptionAlignment = StringAlignment.Far;
                            break;
                    }
                    break;
                }
            }
        #endregion UpdateProperty

        #endregion REMPTY_CODE
    }
}
