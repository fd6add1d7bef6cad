/*
 * Holds the data for a longitudinal profile drawing and passes it to a drawing canvas and its tool
 * windows. The host adds nodes, links, crossings and connected objects by name, then picks the
 * links that make up the section path. A format definition XML, loaded by the constructors and
 * again by ChangeFormat, fills the node and link data and table dictionaries that every object is
 * built against. RedrawCanvas is the usual drawing entry point: it rebuilds path order, in/out
 * links and stationing, then sizes and repaints the canvas. Events from the canvas and dialogs are
 * re-raised as this class's public events or shown in internal property dialogs, and the host's
 * input events are passed on to the canvas.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using sellaTia.LongProfile.Properties;

namespace sellaTia.LongProfile
{
    /// <summary>
    /// Nodes and links are found by name in plain lists, so names act as keys. An add with a name
    /// already in use is refused or ignored, never stored twice. The reversal flags and FormatType
    /// live as statics on sellaTiaLPMain, so every instance of this class shares them.
    /// </summary>
    public class sellaTiaLongProfile
    {
        /// <summary>
        /// Every node of any type (Node, Terrain, Crossing, ConnectedObject) in insertion order.
        /// The canvas and the tools dialogue receive this same list object.
        /// </summary>
        internal List<cNode> ListOfNodes;
        /// <summary>
        /// All links, whether on the section path or not. During RecomputeStationning, off-path
        /// links become in/out links or side links of the nodes they touch.
        /// </summary>
        internal List<cLink> ListOfLinks;
        /// <summary>
        /// The links picked for the section. AddSectionLink appends them in any order, and
        /// RecomputeStationning reorders them into a chain where each link's StartNode is the next
        /// link's EndNode.
        /// </summary>
        internal List<cLink> LongitudinalSectionDefinition;
        /// <summary>
        /// Created once by CreateCanvas, which every constructor calls. The public Event_ methods
        /// use it without a null check.
        /// </summary>
        private sellaTiaLPCanvas MyCanvas;
        /// <summary>
        /// The tools, settings, data and view dialogues stay null until their Get...Dialogue method
        /// is first called, and are then reused.
        /// </summary>
        private sellaTiaLPTools MyTools;
        private cSettingsOfLP MySettings;
        /// <summary>
        /// MyPropSettings shows the drawing settings. MyPropData shows the property bag of the node
        /// or link last chosen for editing.
        /// </summary>
        private sellaTiaLPData MyPropSettings;
        private sellaTiaLPData MyPropData;
        private unEdLPView MyView;
        /// <summary>
        /// Optional data attributes by key, filled from the format file. Nodes are created against
        /// this dictionary and rebound to it by ChangeFormat.
        /// </summary>
        internal Dictionary<string, cData> Def_NodeData;
        /// <summary>
        /// Table definitions shared with the canvas, and with the settings object once
        /// GetSettingsDialogue runs.
        /// </summary>
        internal Dictionary<string, cTable> Def_NodeTables;
        internal Dictionary<string, cData> Def_LinkData;
        internal Dictionary<string, cTable> Def_LinkTables;
        /// <summary>
        /// Stationing given to the first path link's EndNode. Each further path node gets this plus
        /// the lengths of the links walked to reach it.
        /// </summary>
        private float StartStationing;

        /// <summary>
        /// These four carry status-bar texts raised by the canvas. Each is raised only when the
        /// host has attached a handler.
        /// </summary>
        public event EventType_Info OnEvent_ShowStatusInfo;
        public event EventType_Info OnEvent_ShowStationingInfo;
        public event EventType_Info OnEvent_ShowElevationInfo;
        public event EventType_Info OnEvent_ShowPaperPositionInfo;
        /// <summary>
        /// Edit events carry the object's name and its parent table. Which one fires depends on the
        /// node type (see MyCanvas_OnEvent_EditNode).
        /// </summary>
        public event EventType_Edit OnEvent_EditNode;
        public event EventType_Edit OnEvent_EditCrossing;
        public event EventType_Edit OnEvent_EditConnectedObject;
        public event EventType_Edit OnEvent_EditLink;
        public event EventType_ContextMenu OnEvent_ContextMenu;
        /// <summary>
        /// Raised whenever a node or link created by NodeAdd or LinkAdd reports a property change.
        /// </summary>
        public event EventType_ObjectPropertyValueChanged OnEvent_NodePropertyChanged;
        public event EventType_ObjectPropertyValueChanged OnEvent_LinkPropertyChanged;

        /// <summary>
        /// Uses the sewer format file in the application folder without checking that it exists. A
        /// call with no arguments binds here rather than to the constructor with an optional
        /// parameter.
        /// </summary>
        public sellaTiaLongProfile()
        {
            string format_file_name = Path.Combine(Application.StartupPath, "sellaTiaLongProfileSewer.xml");
            sellaTiaLongProfileConstructorBody(format_file_name);
        }

        /// <summary>
        /// WaterSupply and River choose their own files. Any other value, NotDefined included,
        /// keeps the sewer file.
        /// </summary>
        public sellaTiaLongProfile(enumFormatType format_type)
        {
            string format_file_name = "sellaTiaLongProfileSewer.xml";
            switch (format_type)
            {
                case enumFormatType.WaterSupply:
                    format_file_name = "sellaTiaLongProfileWater.xml";
                    break;
                case enumFormatType.River:
                    format_file_name = "sellaTiaLongProfileRiver.xml";
                    break;
            }
            sellaTiaLongProfileConstructorBody(Path.Combine(Application.StartupPath, format_file_name));
        }

        /// <summary>
        /// An empty name, or a path File.Exists can't find, falls back to the sewer file in the
        /// application folder. File.Exists resolves a relative name against the current directory.
        /// </summary>
        public sellaTiaLongProfile(string format_file_name = "")
        {
            if (format_file_name.Length < 1 || !File.Exists(format_file_name))
            {
                format_file_name = Path.Combine(Application.StartupPath, "sellaTiaLongProfileSewer.xml");
            }
            sellaTiaLongProfileConstructorBody(format_file_name);
        }

        /// <summary>
        /// Resets the shared format type and creates empty collections and the canvas, then loads
        /// the format. LoadFormatDefinition receives the dictionaries by value, so it can only fill
        /// them, not replace the fields. That keeps the canvas and this class working on the same
        /// dictionary objects.
        /// </summary>
        private void sellaTiaLongProfileConstructorBody(string format_file_name)
        {
            // FormatType is static, so this reset is seen by every instance, not only the one
            // being built.
            sellaTiaLPMain.FormatType = enumFormatType.NotDefined;
            this.ListOfNodes = new List<cNode>();
            this.ListOfLinks = new List<cLink>();
            this.LongitudinalSectionDefinition = new List<cLink>();
            this.Def_NodeData = new Dictionary<string, cData>();
            this.Def_NodeTables = new Dictionary<string, cTable>();
            this.Def_LinkData = new Dictionary<string, cData>();
            this.Def_LinkTables = new Dictionary<string, cTable>();
            this.MyTools = null;
            // MySettings must exist before CreateCanvas, because the canvas is constructed with
            // it.
            this.MySettings = new cSettingsOfLP();
            this.MyPropSettings = null;
            this.MyPropData = null;
            this.MyView = null;
            this.StartStationing = 0.0f;

            #region Creates, initializes and configures an instance of the sellaTiaLPCanvas class.
            this.CreateCanvas();
            #endregion

            // Fills the four definition dictionaries and the settings from the chosen file.
            sellaTiaLPMain.LoadFormatDefinition(format_file_name, this.Def_NodeData, this.Def_NodeTables, this.Def_LinkData, this.Def_LinkTables, this.MySettings);
        }

        /// <summary>
        /// Empties and drops the three lists, then closes and disposes whichever dialogues were
        /// created. The canvas reference is only dropped.
        /// </summary>
        ~sellaTiaLongProfile()
        {
            if (this.ListOfNodes != null)
            {
                this.ListOfNodes.Clear();
                this.ListOfNodes = null;
            }
            if (this.ListOfLinks != null)
            {
                this.ListOfLinks.Clear();
                this.ListOfLinks = null;
            }
            if (this.LongitudinalSectionDefinition != null)
            {
                this.LongitudinalSectionDefinition.Clear();
                this.LongitudinalSectionDefinition = null;
            }

            #region Clears and deinitializes all other class instances that we don't want closed before these instances of the sellaTiaLongProfile class.
            if (this.MyCanvas != null)
            {
                this.MyCanvas = null;
            }
            if (this.MyTools != null)
            {
                this.MyTools.Close();
                this.MyTools.Dispose();
                this.MyTools = null;
            }
            if (this.MyPropSettings != null)
            {
                this.MyPropSettings.Close();
                this.MyPropSettings.Dispose();
                this.MyPropSettings = null;
            }
            if (this.MyPropData != null)
            {
                this.MyPropData.Close();
                this.MyPropData.Dispose();
                this.MyPropData = null;
            }
            if (this.MyView != null)
            {
                this.MyView.Close();
                this.MyView.Dispose();
                this.MyView = null;
            }
            #endregion
        }

        /// <summary>
        /// Returns true both when the node is added and when a node with that name already exists;
        /// the existing node is then left unchanged. It returns false only when the node list is
        /// gone. Out-of-range z and depth become 99.99 and an out-of-range width becomes 0. NaN
        /// passes IsValidInputFloat, so a NaN depth survives and marks a terrain point.
        /// </summary>
        public bool NodeAdd(
            string name, double x, double y, float z,
            float depth = float.NaN, float width = float.NaN, int shape = -1,
            string object_description = "", string table_name = "",
            int node_type = -1)
        {
            if (this.ListOfNodes != null)
            {
                cNode ln = sellaTiaLPMain.GetNodeFromListOfNodes(this.ListOfNodes, name);
                if (ln != null)
                {
                    return true;
                }
                else
                {
                    // Example: z = 2e9 is beyond the ±1073741824 limit and is stored as 99.99,
                    // while z = NaN passes the check and is stored as NaN.
                    if (!this.IsValidInputFloat(z))
                    {
                        z = 99.99f;
                    }
                    if (!this.IsValidInputFloat(depth))
                    {
                        depth = 99.99f;
                    }
                    if (!this.IsValidInputFloat(width))
                    {
                        width = 0.0f;
                    }

                    // An explicit node_type from 0 to 3 wins. Otherwise a NaN depth makes the
                    // point Terrain. Example: node_type -1 with depth NaN gives Terrain; node_type
                    // -1 with depth 1.5 gives Node.
                    eNodeType node_enum_type = eNodeType.Node;
                    if (-1 < node_type && node_type < 4)
                    {
                        node_enum_type = (eNodeType)node_type;
                    }
                    else if (float.IsNaN(depth))
                    {
                        node_enum_type = eNodeType.Terrain;
                    }

                    ln = new cNode(name, this.Def_NodeData, node_enum_type);
                    if (ln != null)
                    {
                        if (table_name.Length > 0)
                        {
                            ln.ParentTable = table_name;
                        }
                        if (object_description.Length > 0)
                        {
                            ln.Description = object_description;
                        }
                        ln.X = x;
                        ln.Y = y;
                        ln.Z = z;
                        // A point without depth also gets NaN width, so a width passed together
                        // with a NaN depth is dropped.
                        if (float.IsNaN(depth))
                        {
                            ln.DepthOrHeight = float.NaN;
                            ln.Width = float.NaN;
                        }
                        else
                        {
                            ln.DepthOrHeight = depth;
                            ln.Width = width;
                        }
                        // A shape outside 0 to 3 keeps the shape cNode sets at construction.
                        if (-1 < shape && shape < 4)
                        {
                            ln.Shape = (eShape)shape;
                        }

                        this.ListOfNodes.Add(ln);
                        // The handler is attached only to nodes added here, so their changes reach
                        // OnEvent_NodePropertyChanged.
                        ln.PropertyValueChanged += Node_PropertyValueChanged;
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Changes only the values the caller supplied. Zero x, y or z, NaN depth or width, shape
        /// or node_type outside 0 to 3, and empty strings all mean keep. A coordinate therefore
        /// can't be set to exactly zero here. Replacements from the range check are not zero or
        /// NaN, so they are written: an out-of-range z or depth is stored as 99.99, and an
        /// out-of-range width as 0.
        /// </summary>
        public bool NodeUpdate(
            string name,
            double x = 0.0d, double y = 0.0d, float z = 0.0f,
            float depth = float.NaN, float width = float.NaN, int shape = -1,
            string object_description = "", string table_name = "",
            int node_type = -1)
        {
            cNode ln = sellaTiaLPMain.GetNodeFromListOfNodes(this.ListOfNodes, name);
            if (ln != null)
            {
                #region Checks invalid input float values whether caused by corrupted input double values or really wrong input float values.
                if (!this.IsValidInputFloat(z))
                {
                    z = 99.99f;
                }
                if (!this.IsValidInputFloat(depth))
                {
                    depth = 99.99f;
                }
                if (!this.IsValidInputFloat(width))
                {
                    width = 0.0f;
                }
                #endregion
                // Example: NodeUpdate("A", y: 5) sets only Y, since x is left at 0 and z at 0.
                if (x != 0.0d)
                {
                    ln.X = x;
                }
                if (y != 0.0d)
                {
                    ln.Y = y;
                }
                if (z != 0.0f)
                {
                    ln.Z = z;
                }
                if (!float.IsNaN(depth))
                {
                    ln.DepthOrHeight = depth;
                }
                if (!float.IsNaN(width))
                {
                    ln.Width = width;
                }
                if (-1 < shape && shape < 4)
                {
                    ln.Shape = (eShape)shape;
                }
                if (object_description.Length > 0)
                {
                    ln.Description = object_description;
                }
                if (table_name.Length > 0)
                {
                    ln.ParentTable = table_name;
                }
                if (-1 < node_type && node_type < 4)
                {
                    ln.Type = (eNodeType)node_type;
                }
                return true;
            }
            return false;
        }

        /// <summary>
        /// Stores an in/out value pair under data_key. The listed extreme values are treated as no
        /// value and turned into NaN first. The result is whatever cNode.DataValue reports, or
        /// false for an unknown node name.
        /// </summary>
        public bool NodeDataUpdate(string name, string data_key, float data_value_in, float data_value_out)
        {
            cNode ln = sellaTiaLPMain.GetNodeFromListOfNodes(this.ListOfNodes, name);
            if (ln != null)
            {
                // Example: data_value_in = float.MaxValue with data_value_out = 3.2 stores the
                // pair (NaN, 3.2).
                if (data_value_in == 2.1474836e+09f ||
                    data_value_in == -2.1474836e+09f ||
                    data_value_in == float.MaxValue ||
                    data_value_in == float.MinValue)
                {
                    data_value_in = float.NaN;
                }
                if (data_value_out == 2.1474836e+09f ||
                    data_value_out == -2.1474836e+09f ||
                    data_value_out == float.MaxValue ||
                    data_value_out == float.MinValue)
                {
                    data_value_out = float.NaN;
                }
                return ln.DataValue(data_key, new cPairOfInOutValuesF(data_value_in, data_value_out));
            }
            return false;
        }

        /// <summary>
        /// SubType is read back after it is set, so the method returns false if the node's setter
        /// keeps a different value.
        /// </summary>
        public bool NodeSubTypeUpdate(string name, eNodeSubType sub_type)
        {
            cNode ln = sellaTiaLPMain.GetNodeFromListOfNodes(this.ListOfNodes, name);
            if (ln != null)
            {
                ln.SubType = sub_type;
                if (ln.SubType == sub_type)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Stores the given point list as the node's cross section.
        /// </summary>
        public bool NodeCrossSectionUpdate(
            string name, List<cCrossSectionPoint> ListOfCSPoints,
            int left_river_bank_index = -1, int river_center_index = -1, int right_river_bank_index = -1)
        {
            cNode ln = sellaTiaLPMain.GetNodeFromListOfNodes(this.ListOfNodes, name);
            if (ln != null)
            {
                ln.CrossSection = ListOfCSPoints;
            }
            return false;
        }

        /// <summary>
        /// Accepts only a Node-type start node and a Node or ConnectedObject end node. A missing or
        /// wrong-typed node, or a link name already in use, returns false. Depths left NaN are
        /// taken from the nodes' DepthOrHeight. Out-of-range depths become 99.99 and out-of-range
        /// duct sizes become 0.
        /// </summary>
        public bool LinkAdd(
            string name, string start_node_name, string end_node_name,
            float start_depth = float.NaN, float end_depth = float.NaN,
            float duct_height = float.NaN, float duct_width = float.NaN, int duct_shape = -1,
            string table_name = "",
            int link_type = -1)
        {
            if (this.ListOfLinks != null)
            {
                cNode sn = sellaTiaLPMain.GetNodeFromListOfNodes(this.ListOfNodes, start_node_name);
                if (sn != null && sn.Type == eNodeType.Node)
                {
                    cNode en = sellaTiaLPMain.GetNodeFromListOfNodes(this.ListOfNodes, end_node_name);
                    if (en != null && (en.Type == eNodeType.Node || en.Type == eNodeType.ConnectedObject))
                    {
                        cLink ll = sellaTiaLPMain.GetLinkFromListOfLinks(this.ListOfLinks, name);
                        if (ll != null)
                        {
                            return false;
                        }
                        else
                        {
                            ll = new cLink(name, sn, en, this.Def_LinkData);
                            if (ll != null)
                            {
                                #region Checks invalid input float values whether caused by corrupted input double values or really wrong input float values.
                                if (!this.IsValidInputFloat(start_depth))
                                {
                                    start_depth = 99.99f;
                                }
                                if (!this.IsValidInputFloat(end_depth))
                                {
                                    end_depth = 99.99f;
                                }
                                if (!this.IsValidInputFloat(duct_height))
                                {
                                    duct_height = 0.0f;
                                }
                                if (!this.IsValidInputFloat(duct_width))
                                {
                                    duct_width = 0.0f;
                                }
                                #endregion
                                // Example: with start_depth NaN and a start node depth of 2.4,
                                // StartDepth is 2.4. With start_depth 5e9, the range check
                                // replaces it and 99.99 is stored.
                                if (!float.IsNaN(start_depth))
                                {
                                    ll.StartDepth = start_depth;
                                }
                                else
                                {
                                    ll.StartDepth = ll.StartNode.DepthOrHeight;
                                }
                                if (!float.IsNaN(end_depth))
                                {
                                    ll.EndDepth = end_depth;
                                }
                                else
                                {
                                    ll.EndDepth = ll.EndNode.DepthOrHeight;
                                }
                                if (!float.IsNaN(duct_height))
                                {
                                    ll.DuctHeight = duct_height;
                                }
                                if (!float.IsNaN(duct_width))
                                {
                                    ll.DuctWidth = duct_width;
                                }
                                // Any non-negative duct_shape is cast to eShape, whereas link_type
                                // is limited to 0 to 3.
                                if (duct_shape >= 0)
                                {
                                    ll.DuctShape = (eShape)duct_shape;
                                }
                                if (table_name.Length > 0)
                                {
                                    ll.ParentTable = table_name;
                                }
                                if (-1 < link_type && link_type < 4)
                                {
                                    ll.Type = (eLinkType)link_type;
                                }

                                this.ListOfLinks.Add(ll);
                                // Attached only to links added here, so their changes reach
                                // OnEvent_LinkPropertyChanged.
                                ll.PropertyValueChanged += Link_PropertyValueChanged;
                                return true;
                            }
                        }
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Updates only the supplied values, like NodeUpdate. For a path link while the data is
        /// reversed, the caller's start and end still mean the unreversed direction. They are
        /// therefore written to the opposite ends: start node and start depth go to EndNode and
        /// EndDepth, and the other way around.
        /// </summary>
        public bool LinkUpdate(
            string name,
            string start_node_name = "", string end_node_name = "",
            float start_depth = float.NaN, float end_depth = float.NaN,
            float duct_height = float.NaN, float duct_width = float.NaN, int duct_shape = -1,
            string table_name = "",
            int link_type = -1)
        {
            cLink ll = sellaTiaLPMain.GetLinkFromListOfLinks(this.ListOfLinks, name);
            if (ll != null)
            {
                #region Checks invalid input float values whether caused by corrupted input double values or really wrong input float values.
                if (!this.IsValidInputFloat(start_depth))
                {
                    start_depth = 99.99f;
                }
                if (!this.IsValidInputFloat(end_depth))
                {
                    end_depth = 99.99f;
                }
                if (!this.IsValidInputFloat(duct_height))
                {
                    duct_height = 0.0f;
                }
                if (!this.IsValidInputFloat(duct_width))
                {
                    duct_width = 0.0f;
                }
                #endregion
                // A name that finds no Node-type node leaves that end as it is. Unlike LinkAdd, a
                // ConnectedObject is not accepted as the end node here.
                cNode sn = sellaTiaLPMain.GetNodeFromListOfNodes(this.ListOfNodes, start_node_name);
                cNode en = sellaTiaLPMain.GetNodeFromListOfNodes(this.ListOfNodes, end_node_name);
                // Only path links are turned around by RecomputeStationning, so only they need the
                // swapped mapping. Off-path links keep the caller's direction.
                if (this.LongitudinalSectionDefinition != null && this.LongitudinalSectionDefinition.Contains(ll))
                {
                    if (!sellaTiaLPMain.DataReversed)
                    {
                        if (sn != null && sn.Type == eNodeType.Node)
                        {
                            ll.StartNode = sn;
                        }
                        if (en != null && en.Type == eNodeType.Node)
                        {
                            ll.EndNode = en;
                        }
                        if (!float.IsNaN(start_depth))
                        {
                            ll.StartDepth = start_depth;
                        }
                        if (!float.IsNaN(end_depth))
                        {
                            ll.EndDepth = end_depth;
                        }
                    }
                    else
                    {
                        // Example: with DataReversed true, start_node_name "N1" becomes ll.EndNode
                        // and start_depth becomes EndDepth.
                        if (sn != null && sn.Type == eNodeType.Node)
                        {
                            ll.EndNode = sn;
                        }
                        if (en != null && en.Type == eNodeType.Node)
                        {
                            ll.StartNode = en;
                        }
                        if (!float.IsNaN(start_depth))
                        {
                            ll.EndDepth = start_depth;
                        }
                        if (!float.IsNaN(end_depth))
                        {
                            ll.StartDepth = end_depth;
                        }
                    }
                }
                else
                {
                    if (sn != null && sn.Type == eNodeType.Node)
                    {
                        ll.StartNode = sn;
                    }
                    if (en != null && en.Type == eNodeType.Node)
                    {
                        ll.EndNode = en;
                    }
                    if (!float.IsNaN(start_depth))
                    {
                        ll.StartDepth = start_depth;
                    }
                    if (!float.IsNaN(end_depth))
                    {
                        ll.EndDepth = end_depth;
                    }
                }
                // Duct size, shape, table and type don't depend on direction, so they are written
                // the same way in both cases.
                if (!float.IsNaN(duct_height))
                {
                    ll.DuctHeight = duct_height;
                }
                if (!float.IsNaN(duct_width))
                {
                    ll.DuctWidth = duct_width;
                }
                if (duct_shape >= 0)
                {
                    ll.DuctShape = (eShape)duct_shape;
                }
                if (table_name.Length > 0)
                {
                    ll.ParentTable = table_name;
                }
                if (-1 < link_type && link_type < 4)
                {
                    ll.Type = (eLinkType)link_type;
                }
                return true;
            }
            return false;
        }

        /// <summary>
        /// Passes the raw object to cLink.DataValue, which decides whether the key and value are
        /// taken. There is no in/out pair and no mapping of extreme values as in NodeDataUpdate.
        /// </summary>
        public bool LinkDataUpdate(string name, string data_key, object data_value)
        {
            cLink ll = sellaTiaLPMain.GetLinkFromListOfLinks(this.ListOfLinks, name);
            if (ll != null)
            {
                return ll.DataValue(data_key, data_value);
            }
            return false;
        }

        /// <summary>
        /// Routes arrive in the caller's direction. While data is reversed, List.Reverse turns the
        /// passed list around in place before it is stored, so the caller's own list object changes
        /// order too. This happens for any link, on the path or not.
        /// </summary>
        public bool LinkRouteUpdate(string name, List<cPoint3D> ListOfXYZ)
        {
            cLink ll = sellaTiaLPMain.GetLinkFromListOfLinks(this.ListOfLinks, name);
            if (ll != null)
            {
                if (sellaTiaLPMain.DataReversed)
                {
                    ListOfXYZ.Reverse();
                }
                ll.Route = ListOfXYZ;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Adds one area-table value at a point. Its stationing on path links is recomputed by
        /// AreaData_Recompute in RecomputeStationning.
        /// </summary>
        public bool LinkAreaTableDataAdd(string name, string region_name, cPoint3D point, string value)
        {
            cLink ll = sellaTiaLPMain.GetLinkFromListOfLinks(this.ListOfLinks, name);
            if (ll != null)
            {
                ll.AreaData_Add(region_name, point, value);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Unlike NodeAdd, an existing name returns false, and the floats are stored without the
        /// range check. No PropertyValueChanged handler is attached, so OnEvent_NodePropertyChanged
        /// isn't raised for crossings.
        /// </summary>
        public bool CrossingAdd(string name, double x, double y, float z, float height, float width, int shape = -1,
            string object_description = "")
        {
            if (this.ListOfNodes != null)
            {
                cNode n = sellaTiaLPMain.GetNodeFromListOfNodes(this.ListOfNodes, name);
                if (n != null)
                {
                    return false;
                }
                else
                {
                    n = new cNode(name, this.Def_NodeData, eNodeType.Crossing);
                    if (n != null)
                    {
                        if (object_description.Length > 0)
                        {
                            n.Description = object_description;
                        }
                        n.X = x;
                        n.Y = y;
                        n.Z = z;
                        n.DepthOrHeight = height;
                        n.Width = width;
                        // A negative shape keeps the cNode default. Other values are cast as
                        // given.
                        if (shape >= 0)
                        {
                            n.Shape = (eShape)shape;
                        }
                        this.ListOfNodes.Add(n);
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// An existing name returns false. Only two object_type strings are recognised, compared
        /// case-sensitively. Any other text leaves ConnectedObjectType at its default. As with
        /// crossings, no property-change handler is attached.
        /// </summary>
        public bool ConnectedObjectAdd(string name, double x, double y, float z, float depth,
            string object_type = "", bool is_from_right_side = true,
            string object_description = "")
        {
            if (this.ListOfNodes != null)
            {
                cNode n = sellaTiaLPMain.GetNodeFromListOfNodes(this.ListOfNodes, name);
                if (n != null)
                {
                    return false;
                }
                else
                {
                    n = new cNode(name, this.Def_NodeData, eNodeType.ConnectedObject);
                    if (n != null)
                    {
                        if (object_description.Length > 0)
                        {
                            n.Description = object_description;
                        }
                        n.X = x;
                        n.Y = y;
                        n.Z = z;
                        n.DepthOrHeight = depth;
                        if (object_type.Length > 0)
                        {
                            // Example: "house_connection" gives HouseConnection, while
                            // "House_Connection" matches neither string and keeps the default.
                            if (object_type.Equals("elevation_directional_breakpoint"))
                            {
                                n.ConnectedObjectType = eConnectedObjectType.ElevationDirectionalBreakpoint;
                            }
                            else if (object_type.Equals("house_connection"))
                            {
                                n.ConnectedObjectType = eConnectedObjectType.HouseConnection;
                            }
                        }
                        n.IsFromRightSide = is_from_right_side;
                        this.ListOfNodes.Add(n);
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Appends the link to the path by name; an unknown name changes nothing. The LinkOut and
        /// LinkIn set here are overwritten when RecomputeStationning reassigns the path links on
        /// the next redraw.
        /// </summary>
        public bool AddSectionLink(string name)
        {
            cLink ll = sellaTiaLPMain.GetLinkFromListOfLinks(this.ListOfLinks, name);
            if (ll != null)
            {
                this.LongitudinalSectionDefinition.Add(ll);
                ll.StartNode.LinkOut = ll;
                ll.EndNode.LinkIn = ll;
            }
            return false;
        }

        /// <summary>
        /// Empties the path, links and nodes and resets the static DataReversed. The next recompute
        /// then compares ReverseData against an unreversed state again. Definitions, settings,
        /// canvas and dialogues are kept.
        /// </summary>
        public bool ClearNodesAndLinksData()
        {
            if (this.LongitudinalSectionDefinition != null)
            {
                this.LongitudinalSectionDefinition.Clear();
            }
            if (this.ListOfLinks != null)
            {
                this.ListOfLinks.Clear();
            }
            if (this.ListOfNodes != null)
            {
                this.ListOfNodes.Clear();
            }
            sellaTiaLPMain.DataReversed = false;
            return true;
        }

        /// <summary>
        /// Takes effect the next time RecomputeStationning runs, which RedrawCanvas does on every
        /// call with a non-empty path.
        /// </summary>
        public bool SetStartStationing(float value)
        {
            this.StartStationing = value;
            return true;
        }

        /// <summary>
        /// Replaces the caller's list contents with the link attribute keys, creating the list if
        /// it is null. With no definitions it returns false and leaves the list as it was.
        /// </summary>
        public bool GetListOfOptionalAttributes_Links(ref List<string> list_of_attributes)
        {
            if (this.Def_LinkData != null && this.Def_LinkData.Count > 0 &&
                this.Def_LinkData.Keys != null && this.Def_LinkData.Keys.Count > 0)
            {
                if (list_of_attributes == null)
                {
                    list_of_attributes = new List<string>();
                }
                list_of_attributes.Clear();
                foreach (string key in this.Def_LinkData.Keys)
                {
                    list_of_attributes.Add(key);
                }
                return true;
            }
            return false;
        }

        /// <summary>
        /// Same as for links, using the node data definitions.
        /// </summary>
        public bool GetListOfOptionalAttributes_Nodes(ref List<string> list_of_attributes)
        {
            if (this.Def_NodeData != null && this.Def_NodeData.Count > 0 &&
                this.Def_NodeData.Keys != null && this.Def_NodeData.Keys.Count > 0)
            {
                if (list_of_attributes == null)
                {
                    list_of_attributes = new List<string>();
                }
                list_of_attributes.Clear();
                foreach (string key in this.Def_NodeData.Keys)
                {
                    list_of_attributes.Add(key);
                }
                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns the In-side name of a node data attribute, or an empty string for an unknown
        /// key.
        /// </summary>
        public string GetNodeOptionalAttributName_In(string key)
        {
            if (this.Def_NodeData.Keys != null && this.Def_NodeData.Keys.Count > 0 &&
                this.Def_NodeData.ContainsKey(key))
            {
                return this.Def_NodeData[key].NameIn;
            }
            return string.Empty;
        }

        /// <summary>
        /// Returns the Out-side name of a node data attribute, or an empty string for an unknown
        /// key.
        /// </summary>
        public string GetNodeOptionalAttributName_Out(string key)
        {
            if (this.Def_NodeData.Keys != null && this.Def_NodeData.Keys.Count > 0 &&
                this.Def_NodeData.ContainsKey(key))
            {
                return this.Def_NodeData[key].NameOut;
            }
            return string.Empty;
        }

        /// <summary>
        /// Appends without clearing. Each area-style link table with at least one attribute key
        /// adds its name to the first list and its first attribute key to the second, so entries at
        /// equal indexes belong together. Both lists are created together when the first one is
        /// null. Returns false when no table qualifies.
        /// </summary>
        public bool GetAreaStyleTablesDefinition(ref List<string> list_of_table_names,
            ref List<string> list_of_attribute_names)
        {
            bool result = false;
            if (this.Def_LinkTables != null && this.Def_LinkTables.Count > 0)
            {
                foreach (KeyValuePair<string, cTable> kvp_tab in Def_LinkTables)
                {
                    if (kvp_tab.Value.IsAreaStyle && kvp_tab.Value.AttributeKeys.Count > 0)
                    {
                        if (list_of_table_names == null)
                        {
                            list_of_table_names = new List<string>();
                            list_of_attribute_names = new List<string>();
                        }
                        list_of_table_names.Add(kvp_tab.Key);
                        list_of_attribute_names.Add(kvp_tab.Value.AttributeKeys[0]);
                        result = true;
                    }
                }
            }
            return result;
        }

        #region Private functions used to pass events fired by sellaTiaLPCanvas class instance, ...
        /// <summary>
        /// Re-raises a change reported by a node added through NodeAdd, with the same arguments.
        /// </summary>
        private void Node_PropertyValueChanged(string node_name, string property_name, object property_value,
            string object_table = "")
        {
            if (OnEvent_NodePropertyChanged != null)
            {
                OnEvent_NodePropertyChanged(node_name, property_name, property_value, object_table);
            }
        }

        /// <summary>
        /// Re-raises a change reported by a link added through LinkAdd, with the same arguments.
        /// </summary>
        private void Link_PropertyValueChanged(string link_name, string property_name, object property_value,
            string object_table = "")
        {
            if (OnEvent_LinkPropertyChanged != null)
            {
                OnEvent_LinkPropertyChanged(link_name, property_name, property_value, object_table);
            }
        }
        #endregion

        /// <summary>
        /// Passes the size straight to the canvas without repainting.
        /// </summary>
        public void SetDrawingArea(float width, float height)
        {
            if (this.MyCanvas != null)
            {
                this.MyCanvas.SetDrawingArea(width, height);
            }
        }

        /// <summary>
        /// Does nothing while no path is picked. Otherwise path order, in/out links and stationing
        /// are rebuilt on every call before the canvas is sized to rect and shown, so data changed
        /// since the last redraw is picked up here.
        /// </summary>
        public void RedrawCanvas(Rectangle rect)
        {
            if (this.LongitudinalSectionDefinition != null && this.LongitudinalSectionDefinition.Count > 0)
            {
                this.RecomputeStationning();
                if (this.MyPropSettings != null)
                {
                    // Keeps the settings dialogue bound to the current settings object, which
                    // GetSettingsDialogue may have replaced with the canvas's own.
                    this.MyPropSettings.MySettings = this.MySettings;
                }

                #region Repaints canvas.
                this.MyCanvas.SetDrawingArea(rect.Width, rect.Height);
                this.MyCanvas.ShowAll();
                #endregion
            }
        }

        /// <summary>
        /// Reloads the format into the existing dictionaries and settings object. Every node and
        /// link then updates its data values against the new definitions, so objects created under
        /// the previous format follow the new keys.
        /// </summary>
        public void ChangeFormat(string format_file_name)
        {
            sellaTiaLPMain.LoadFormatDefinition(format_file_name, this.Def_NodeData, this.Def_NodeTables,
                this.Def_LinkData, this.Def_LinkTables, this.MySettings);

            if (this.MyPropSettings != null)
            {
                // Rebinding the dialogue lets it show the settings as just loaded.
                this.MyPropSettings.MySettings = this.MySettings;
            }
            if (this.ListOfNodes != null)
            {
                for (int i = 0; i < this.ListOfNodes.Count; i++)
                {
                    this.ListOfNodes[i].DataValueUpdateDefinition(this.Def_NodeData);
                }
            }
            if (this.ListOfLinks != null)
            {
                for (int i = 0; i < this.ListOfLinks.Count; i++)
                {
                    this.ListOfLinks[i].DataValueUpdateDefinition(this.Def_LinkData);
                }
            }
        }

        public void SetLongitudinalSectionCaption(string caption_text)
        {
            if (this.MyCanvas != null)
            {
                this.MyCanvas.SetLongitudinalSectionCaption(caption_text);
            }
        }

        /// <summary>
        /// This and the following export and data-check calls are forwarded to the canvas and do
        /// nothing when it is gone.
        /// </summary>
        public void BitmapToClipboard()
        {
            if (this.MyCanvas != null)
            {
                this.MyCanvas.BitmapToClipboard();
            }
        }

        public void DXFToFile(string file_name)
        {
            if (this.MyCanvas != null)
            {
                this.MyCanvas.DXFToFile(file_name);
            }
        }

        public void DataCheckSettings()
        {
            if (this.MyCanvas != null)
            {
                this.MyCanvas.DataCheckSettings();
            }
        }

        public void DataCheckAndReport()
        {
            if (this.MyCanvas != null)
            {
                this.MyCanvas.DataCheckAndReport();
            }
        }

        public void DataCheckClear()
        {
            if (MyCanvas != null)
            {
                MyCanvas.DataCheckClear();
            }
        }

        /// <summary>
        /// Created once and reused; later calls only switch the window between docked and floating
        /// styles. The tools dialogue gets the node list and the path list, not the full link list.
        /// Its start and end index events are wired back to the canvas.
        /// </summary>
        public sellaTiaLPTools GetToolsDialogue(bool is_to_dock)
        {
            if (this.MyTools == null)
            {
                this.MyTools = new sellaTiaLPTools();
                this.MyTools.Text = "Nástroje";
                this.MyTools.SetListOfNodes(ref this.ListOfNodes);
                this.MyTools.SetListOfLinks(ref this.LongitudinalSectionDefinition);
                this.MyTools.OnEvent_FunctionStartIndexChanged += Tools_OnEvent_FunctionStartIndexChanged;
                this.MyTools.OnEvent_FunctionEndIndexChanged += Tools_OnEvent_FunctionEndIndexChanged;
            }

            #region Tools dialogue settings.
            // Docked windows hide the close button and icon, so the dialogue can only be closed
            // through the host. Floating ones show both.
            if (is_to_dock)
            {
                #region Dockable tools dialogue settings.
                this.MyTools.FormBorderStyle = FormBorderStyle.SizableToolWindow;
                this.MyTools.CloseButtonVisible = false;
                this.MyTools.MinimizeBox = false;
                this.MyTools.MaximizeBox = false;
                this.MyTools.ShowIcon = false;
                #endregion
            }
            else
            {
                #region Floating tools dialogue settings.
                this.MyTools.FormBorderStyle = FormBorderStyle.Sizable;
                this.MyTools.CloseButtonVisible = true;
                this.MyTools.MinimizeBox = false;
                this.MyTools.MaximizeBox = false;
                this.MyTools.ShowIcon = true;
                #endregion
            }
            #endregion

            return this.MyTools;
        }

        /// <summary>
        /// Returns null without a canvas. Each call makes MySettings the canvas's own settings
        /// object and hands it the table definitions, so the dialogue and the canvas edit one
        /// object. The dialogue itself is created only once.
        /// </summary>
        public sellaTiaLPData GetSettingsDialogue(bool is_to_dock)
        {
            if (this.MyCanvas != null)
            {
                if (this.MySettings == null)
                {
                    this.MySettings = new cSettingsOfLP();
                }
                // This replaces the object made in the constructor, so later ChangeFormat loads go
                // into the canvas's settings.
                this.MySettings = this.MyCanvas.Settings;
                this.MySettings.SetNodeTablesDef(ref this.Def_NodeTables);
                this.MySettings.SetLinkTablesDef(ref this.Def_LinkTables);

                if (this.MyPropSettings == null)
                {
                    this.MyPropSettings = new sellaTiaLPData();
                    this.MyPropSettings.Text = "Nastavení";
                    this.MyPropSettings.Icon = Resources.prop;
                    this.MyPropSettings.MySettings = this.MySettings;
                    // A settings change repaints the canvas and the owner form or the view through
                    // PropSettings_OnEvent_SettingValueChanged.
                    this.MyPropSettings.OnEvent_SettingValueChanged += PropSettings_OnEvent_SettingValueChanged;
                }

                #region Settings dialogue settings.
                if (is_to_dock)
                {
                    #region Dockable settings dialogue settings.
                    this.MyPropSettings.FormBorderStyle = FormBorderStyle.SizableToolWindow;
                    this.MyPropSettings.CloseButtonVisible = false;
                    this.MyPropSettings.MinimizeBox = false;
                    this.MyPropSettings.MaximizeBox = false;
                    this.MyPropSettings.ShowIcon = false;
                    #endregion
                }
                else
                {
                    #region Floating settings dialogue settings.
                    this.MyPropSettings.FormBorderStyle = FormBorderStyle.Sizable;
                    this.MyPropSettings.CloseButtonVisible = true;
                    this.MyPropSettings.MinimizeBox = false;
                    this.MyPropSettings.MaximizeBox = false;
                    this.MyPropSettings.ShowIcon = true;
                    #endregion
                }
                #endregion

                return this.MyPropSettings;
            }
            return null;
        }

        /// <summary>
        /// Created once and needs no canvas. The canvas's edit events fill it with a property bag
        /// only when the host has no OnEvent_EditNode or OnEvent_EditLink handler.
        /// </summary>
        public sellaTiaLPData GetDataDialogue(bool is_to_dock)
        {
            if (this.MyPropData == null)
            {
                this.MyPropData = new sellaTiaLPData();
                this.MyPropData.Text = "Data";
                this.MyPropData.Icon = Resources.EDIT;
                this.MyPropData.OnEvent_PropertyValueChanged += PropData_OnEvent_PropertyValueChanged;
            }

            #region Data dialogue settings.
            if (is_to_dock)
            {
                #region Dockable data dialogue settings.
                this.MyPropData.FormBorderStyle = FormBorderStyle.SizableToolWindow;
                this.MyPropData.CloseButtonVisible = false;
                this.MyPropData.MinimizeBox = false;
                this.MyPropData.MaximizeBox = false;
                this.MyPropData.ShowIcon = false;
                #endregion
            }
            else
            {
                #region Floating data dialogue settings.
                this.MyPropData.FormBorderStyle = FormBorderStyle.Sizable;
                this.MyPropData.CloseButtonVisible = true;
                this.MyPropData.MinimizeBox = false;
                this.MyPropData.MaximizeBox = false;
                this.MyPropData.ShowIcon = true;
                #endregion
            }
            #endregion

            return this.MyPropData;
        }

        /// <summary>
        /// Returns null without a canvas. The view is created once and given the same canvas
        /// object, so it shows what this class draws.
        /// </summary>
        public unEdLPView GetViewDialogue(bool is_to_dock)
        {
            if (this.MyCanvas != null)
            {
                if (this.MyView == null)
                {
                    this.MyView = new unEdLPView();
                    this.MyView.MyCanvas = this.MyCanvas;
                }

                #region View dialogue settings.
                if (is_to_dock)
                {
                    #region Dockable view dialogue settings.
                    this.MyView.CloseButtonVisible = false;
                    #endregion
                }
                else
                {
                    #region Floating view dialogue settings.
                    this.MyView.CloseButtonVisible = true;
                    #endregion
                }
                #endregion

                return this.MyView;
            }
            return null;
        }

        /// <summary>
        /// Appends names in path order: each link's EndNode, then the connected objects attached to
        /// that link, and finally the last link's StartNode. After RecomputeStationning each link's
        /// StartNode is the next link's EndNode, so every path node appears once. Example: path
        /// [B(n2→n3), A(n1→n2)] gives n3, objects on B, n2, objects on A, n1. A null list or an
        /// empty path adds nothing.
        /// </summary>
        public void FillListOfNodeNamesInLongitudinalSection(ref List<string> list_of_node_names)
        {
            if (this.LongitudinalSectionDefinition != null && list_of_node_names != null &&
                this.LongitudinalSectionDefinition.Count > 0)
            {
                List<cNode> LOC_nodes = null;
                int nc = 0;
                int llc = this.LongitudinalSectionDefinition.Count;
                for (int i = 0; i < llc; i++)
                {
                    list_of_node_names.Add(this.LongitudinalSectionDefinition[i].EndNode.Name);
                    // Holds the non-Node nodes attached to this link by the last
                    // RecomputeStationning; the list may be null.
                    LOC_nodes = this.LongitudinalSectionDefinition[i].ConnectedNode_GetList();
                    if (LOC_nodes != null)
                    {
                        nc = LOC_nodes.Count;
                        for (int j = 0; j < nc; j++)
                        {
                            list_of_node_names.Add(LOC_nodes[j].Name);
                        }
                    }
                }
                // The far end of the chain is no link's EndNode, so it is added after the loop.
                list_of_node_names.Add(this.LongitudinalSectionDefinition[llc - 1].StartNode.Name);
            }
        }

        /// <summary>
        /// Returns null for an unknown node or attribute name. Value-type properties come back
        /// boxed, so the caller must cast to float, bool or the enum type.
        /// </summary>
        public object GetNodeAttribute(string node_name, string attribute_name)
        {
            object result = null;
            cNode cur_node = sellaTiaLPMain.GetNodeFromListOfNodes(this.ListOfNodes, node_name);
            if (cur_node != null)
            {
                switch (attribute_name)
                {
                    case "ParentTable":
                        result = cur_node.ParentTable;
                        break;
                    case "Description":
                        result = cur_node.Description;
                        break;
                    case "Type":
                        result = cur_node.Type;
                        break;
                    case "SubType":
                        result = cur_node.SubType;
                        break;
                    case "DepthOrHeight":
                        result = cur_node.DepthOrHeight;
                        break;
                    case "Width":
                        result = cur_node.Width;
                        break;
                    case "Shape":
                        result = cur_node.Shape;
                        break;
                    case "Stationing":
                        result = cur_node.Stationing;
                        break;
                    case "IsFromRightSide":
                        result = cur_node.IsFromRightSide;
                        break;
                    default:
                        break;
                }
            }
            return result;
        }

        #region These functions must be exposed and implemented because the sellaTiaLPCanvas class is internal and the implementation of .NET can't otherwise accept these events.
        /// <summary>
        /// Every constructor creates the canvas, so these forwarders call it directly.
        /// </summary>
        public void Event_KeyDown(object sender, KeyEventArgs e)
        {
            this.MyCanvas.Event_KeyDown(sender, e);
        }

        public void Event_MouseDown(object sender, MouseEventArgs e)
        {
            this.MyCanvas.Event_MouseDown(sender, e);
        }

        public void Event_MouseHover(object sender, EventArgs e)
        {
            this.MyCanvas.Event_MouseHover(sender, e);
        }

        public void Event_MouseMove(object sender, MouseEventArgs e)
        {
            this.MyCanvas.Event_MouseMove(sender, e);
        }

        public void Event_MouseUp(object sender, MouseEventArgs e)
        {
            this.MyCanvas.Event_MouseUp(sender, e);
        }

        public void Event_MouseWheel(object sender, MouseEventArgs e)
        {
            this.MyCanvas.Event_MouseWheel(sender, e);
        }

        public void Event_Paint(object sender, PaintEventArgs e)
        {
            this.MyCanvas.Event_Paint(sender, e);
        }
        #endregion

        #region Privated eventfunctions used to pass events fired by sellaTiaLPCanvas class instance by using another (bigger) parent class.
        /// <summary>
        /// This and the following three re-raise the canvas texts, each only when the host has
        /// attached a handler.
        /// </summary>
        private void MyCanvas_OnEvent_ShowStatusInfo(string info_text)
        {
            if (this.OnEvent_ShowStatusInfo != null)
            {
                this.OnEvent_ShowStatusInfo(info_text);
            }
        }

        private void MyCanvas_OnEvent_ShowStationingInfo(string info_text)
        {
            if (this.OnEvent_ShowStationingInfo != null)
            {
                this.OnEvent_ShowStationingInfo(info_text);
            }
        }

        private void MyCanvas_OnEvent_ShowElevationInfo(string info_text)
        {
            if (this.OnEvent_ShowElevationInfo != null)
            {
                this.OnEvent_ShowElevationInfo(info_text);
            }
        }

        private void MyCanvas_OnEvent_ShowPaperPositionInfo(string info_text)
        {
            if (this.OnEvent_ShowPaperPositionInfo != null)
            {
                this.OnEvent_ShowPaperPositionInfo(info_text);
            }
        }

        /// <summary>
        /// With an OnEvent_EditNode handler present, the node goes out by type: Node to that event,
        /// Crossing and ConnectedObject to their own events if handled, Terrain to none. Only when
        /// no EditNode handler exists is the node shown in the internal data dialogue. A host that
        /// handles only OnEvent_EditCrossing therefore gets no crossing edits.
        /// </summary>
        private void MyCanvas_OnEvent_EditNode(object value)
        {
            cNode nd = (cNode)value;

            #region Event EditNode.
            if (this.OnEvent_EditNode != null)
            {
                if (nd.Type == eNodeType.Node)
                {
                    OnEvent_EditNode(nd.Name, nd.ParentTable);
                }
                else if (nd.Type == eNodeType.Crossing)
                {
                    if (this.OnEvent_EditCrossing != null)
                    {
                        this.OnEvent_EditCrossing(nd.Name, nd.ParentTable);
                    }
                }
                else if (nd.Type == eNodeType.ConnectedObject)
                {
                    if (this.OnEvent_EditConnectedObject != null)
                    {
                        this.OnEvent_EditConnectedObject(nd.Name, nd.ParentTable);
                    }
                }
            }
            #endregion
            #region Internal data visualization event.
            else if (this.MyPropData != null)
            {
                sellaTiaPropertyBag cur_prop_bag = null;
                // The bag starts null and is built by the node from the current node definitions
                // before the dialogue gets it.
                nd.FillPropertyBag(ref cur_prop_bag, this.Def_NodeData);
                this.MyPropData.MyPropertyBag = cur_prop_bag;
            }
            #endregion
        }

        /// <summary>
        /// A host handler for OnEvent_EditLink takes precedence. Without one, the link's property
        /// bag, built from the link definitions, goes to the data dialogue if that exists.
        /// </summary>
        private void MyCanvas_OnEvent_EditLink(object value)
        {
            cLink ll = (cLink)value;

            #region Event EditLink.
            if (this.OnEvent_EditLink != null) 
            {
                this.OnEvent_EditLink(ll.Name, ll.ParentTable);
            }
            #endregion
            #region Internal data visualization event.
            else if (this.MyPropData != null)
            {
                sellaTiaPropertyBag cur_prop_bag = null;
                ll.FillPropertyBag(ref cur_prop_bag, this.Def_LinkData);
                this.MyPropData.MyPropertyBag = cur_prop_bag;
            }
            #endregion
        }

        /// <summary>
        /// Passes the point, the object's id and its table to the host unchanged.
        /// </summary>
        private void MyCanvas_OnEvent_ContextMenu(Point location, string object_id, string object_table = "")
        {
            #region Event ContextMenu.
            if (this.OnEvent_ContextMenu != null)
            {
                this.OnEvent_ContextMenu(location, object_id, object_table);
            }
            #endregion
        }
        #endregion

        #region Privated eventfunctions used to pass events fired by tools (sellaTiaLPTools) class.
        /// <summary>
        /// Moves the function start on the canvas, then repaints the form owning the tools dialogue
        /// or, when it has no owner, the view dialogue.
        /// </summary>
        private void Tools_OnEvent_FunctionStartIndexChanged(int index, enumFunctionType function_type, float function_value)
        {
            if (this.MyCanvas != null)
            {
                this.MyCanvas.SetFunctionStartIndex(index, function_type, function_value);
            }
            if (this.MyTools.Owner != null)
            {
                this.MyTools.Owner.Refresh();
            }
            else
            {
                this.MyView.Refresh();
            }
        }

        /// <summary>
        /// Same as the start handler, for the function end index.
        /// </summary>
        private void Tools_OnEvent_FunctionEndIndexChanged(int index, enumFunctionType function_type, float function_value)
        {
            if (this.MyCanvas != null)
            {
                this.MyCanvas.SetFunctionEndIndex(index, function_type, function_value);
            }
            if (this.MyTools.Owner != null)
            {
                this.MyTools.Owner.Refresh();
            }
            else
            {
                this.MyView.Refresh();
            }
        }
        #endregion

        #region Privated eventfunctions used to pass events fired by data (sellaTiaLPData) class.
        /// <summary>
        /// Repaints the canvas, then the settings dialogue's owner form or, without an owner, the
        /// view dialogue.
        /// </summary>
        private void PropSettings_OnEvent_SettingValueChanged(string property_name)
        {
            if (this.MyCanvas != null)
            {
                this.MyCanvas.Refresh();
            }
            if (this.MyPropSettings.Owner != null)
            {
                this.MyPropSettings.Owner.Refresh();
            }
            else
            {
                this.MyView.Refresh();
            }
        }

        /// <summary>
        /// Repaints the canvas and the view after a value edited in the data dialogue, each only if
        /// it exists.
        /// </summary>
        private void PropData_OnEvent_PropertyValueChanged()
        {
            if (this.MyCanvas != null)
            {
                this.MyCanvas.Refresh();
            }
            if (this.MyView != null)
            {
                this.MyView.Refresh();
            }
        }
        #endregion

        /// <summary>
        /// This method is used internally to compute the stationing along the longitudinal section path once this path is defined by the user.
        /// </summary>
        private void RecomputeStationning()
        {
            // Rebuilds the path from the links the user picked. Node stationing, the nodes'
            // side-link lists and the links' connected nodes are cleared first, then the picked
            // links are reordered into one chain. Then the in/out links are reassigned and the
            // stationing is accumulated from the first link's EndNode by walking LinkIn backwards.
            // The order matters because each step reads what the step before it wrote.
            if (this.LongitudinalSectionDefinition.Count > 0)
            {
                #region Clears stationing values of nodes.
                sellaTiaLPMain.ListOfNodes_NullStationing(ref this.ListOfNodes);
                #endregion

                #region Clears the side-link lists of the node objects.
                sellaTiaLPMain.ListOfNodes_ClearConnectedLinksList(ref this.ListOfNodes);
                #endregion

                #region Clears StartNode and EndNode values of the link objects.
                sellaTiaLPMain.ListOfLinks_ClearConnectedNodesList(ref this.ListOfLinks);
                #endregion

                #region Final adjustment of the path consisting of link objects.
                // The picked links are copied out and the path list is emptied, so it can be
                // rebuilt in chain order from the copy.
                List<cLink> ToInsert = new List<cLink>();
                for (int i = 0; i < this.LongitudinalSectionDefinition.Count; i++)
                {
                    ToInsert.Add(this.LongitudinalSectionDefinition[i]);
                }
                this.LongitudinalSectionDefinition.Clear();
                // ReverseData is the wanted direction and DataReversed the current one; they
                // differ only after the direction was switched. Example: ReverseData true and
                // DataReversed false reverses once and sets DataReversed to true, so the next
                // redraw skips this block.
                if (sellaTiaLPMain.DataReversed != sellaTiaLPMain.ReverseData)
                {
                    ToInsert.Reverse();
                    #region Reset LinkIn and LinkOut values the node objects.
                    // The path nodes' in/out links still point the old way, so they are cleared
                    // before the links turn around. They are reassigned below.
                    for (int i = 0; i < ToInsert.Count; i++)
                    {
                        ToInsert[i].StartNode.LinkIn = null;
                        ToInsert[i].StartNode.LinkOut = null;
                        ToInsert[i].EndNode.LinkIn = null;
                        ToInsert[i].EndNode.LinkOut = null;
                    }
                    #endregion
                    for (int i = 0; i < ToInsert.Count; i++)
                    {
                        // Only path links are reversed; LinkUpdate and its swapped mapping rely on
                        // this.
                        ToInsert[i].Reverse();
                    }
                    sellaTiaLPMain.DataReversed = sellaTiaLPMain.ReverseData;
                }
                // The first picked link seeds the chain, and the rest attach at either end of it.
                this.LongitudinalSectionDefinition.Add(ToInsert[0]);
                ToInsert.RemoveAt(0);
                // Each pass inserts at most one link at each end. A pass that inserts nothing ends
                // the loop, so links beyond a gap in the picked path, or picked twice, are left out.
                int LOC_left = -1;
                while (ToInsert.Count > 0 && ToInsert.Count != LOC_left)
                {
                    LOC_left = ToInsert.Count;
                    // The two chain ends are read once per pass, so a pass adds at most one link
                    // in front and one at the back.
                    cLink LOC_fl = this.LongitudinalSectionDefinition[0];
                    cLink LOC_ll = this.LongitudinalSectionDefinition[this.LongitudinalSectionDefinition.Count - 1];
                    foreach (cLink LOC_to_insert in ToInsert)
                    {
                        // A link whose StartNode is the first link's EndNode goes in front, so
                        // index 0 ends up holding the link whose EndNode starts the stationing.
                        // Example: chain [B(n2→n3)] with A(n1→n2) left over: A doesn't fit in
                        // front, but A.EndNode n2 equals B.StartNode, so the second loop appends
                        // it, giving [B, A].
                        if (LOC_to_insert.StartNode == LOC_fl.EndNode)
                        {
                            this.LongitudinalSectionDefinition.Insert(0, LOC_to_insert);
                            // The break right after Remove leaves the foreach before the changed
                            // list is enumerated again.
                            ToInsert.Remove(LOC_to_insert);
                            break;
                        }
                    }

                    foreach (cLink LOC_to_insert in ToInsert)
                    {
                        if (LOC_to_insert.EndNode == LOC_ll.StartNode)
                        {
                            this.LongitudinalSectionDefinition.Add(LOC_to_insert);
                            ToInsert.Remove(LOC_to_insert);
                            break;
                        }
                    }
                }
                #endregion

                #region Assign LinkIn and LinkOut values the node objects.
                // Path links are set first, as a side link updated since (LinkUpdate) may hold a
                // path node's LinkIn or LinkOut. Then a node's first off-path link in each
                // direction becomes its LinkIn or LinkOut, and every later one goes to its
                // side-link list.
                foreach (cLink LOC_link in this.LongitudinalSectionDefinition)
                {
                    LOC_link.StartNode.LinkOut = LOC_link;
                    LOC_link.EndNode.LinkIn = LOC_link;
                }
                foreach (cLink LOC_link in this.ListOfLinks)
                {
                    // Contains compares references, so a link counts as on the path only when that
                    // same object was picked.
                    if (!this.LongitudinalSectionDefinition.Contains(LOC_link))
                    {
                        if (LOC_link.StartNode.LinkOut != null)
                        {
                            LOC_link.StartNode.ConnectedLink_AddToList(LOC_link);
                        }
                        else
                        {
                            LOC_link.StartNode.LinkOut = LOC_link;
                        }
                        if (LOC_link.EndNode.LinkIn != null)
                        {
                            LOC_link.EndNode.ConnectedLink_AddToList(LOC_link);
                        }
                        else
                        {
                            LOC_link.EndNode.LinkIn = LOC_link;
                        }
                    }
                }
                // The first link's EndNode may have taken an off-path outgoing link as LinkOut
                // above. That link is moved to the side list, so the node has no LinkOut leading
                // off the path.
                if (this.LongitudinalSectionDefinition[0].EndNode.LinkOut != null)
                {
                    this.LongitudinalSectionDefinition[0].EndNode.ConnectedLink_AddToList(this.LongitudinalSectionDefinition[0].EndNode.LinkOut);
                    this.LongitudinalSectionDefinition[0].EndNode.LinkOut = null;
                }
                // An off-path incoming link at the far StartNode goes to the side list as well.
                // Left as LinkIn, the stationing walk below would follow it past the end of the
                // picked path.
                if (this.LongitudinalSectionDefinition[this.LongitudinalSectionDefinition.Count - 1].StartNode.LinkIn != null)
                {
                    this.LongitudinalSectionDefinition[this.LongitudinalSectionDefinition.Count - 1].StartNode.ConnectedLink_AddToList(this.LongitudinalSectionDefinition[this.LongitudinalSectionDefinition.Count - 1].StartNode.LinkIn);
                    this.LongitudinalSectionDefinition[this.LongitudinalSectionDefinition.Count - 1].StartNode.LinkIn = null;
                }
                #endregion

                #region Valid only for the river format.
                // Under the river format, an end node's LinkOut or LinkIn whose duct shape isn't
                // CrossSection is moved to that node's side list.
                if (sellaTiaLPMain.FormatType == enumFormatType.River)
                {
                    cLink LOC_first_link = this.LongitudinalSectionDefinition[0];
                    if (LOC_first_link.EndNode.LinkOut != null)
                    {
                        if (LOC_first_link.EndNode.LinkOut.DuctShape != eShape.CrossSection)
                        {
                            cLink LOC_link = LOC_first_link.EndNode.LinkOut;
                            LOC_first_link.EndNode.LinkOut = null;
                            LOC_first_link.EndNode.ConnectedLink_AddToList(LOC_link);
                        }
                    }
                    LOC_first_link = this.LongitudinalSectionDefinition[this.LongitudinalSectionDefinition.Count - 1];
                    if (LOC_first_link.StartNode.LinkIn != null)
                    {
                        if (LOC_first_link.StartNode.LinkIn.DuctShape != eShape.CrossSection)
                        {
                            cLink LOC_link = LOC_first_link.StartNode.LinkIn;
                            LOC_first_link.StartNode.LinkIn = null;
                            LOC_first_link.StartNode.ConnectedLink_AddToList(LOC_link);
                        }
                    }
                }
                #endregion

                #region Recalculation of the stationing.
                // The walk starts at the first link's EndNode, which gets StartStationing. It then
                // follows LinkIn to each StartNode, adding that link's length from
                // GetLengthOfLink. Example: StartStationing 100 and path [B, A] with lengths 40
                // and 25 give n3 = 100, n2 = 140, n1 = 165.
                cNode LOC_node = this.LongitudinalSectionDefinition[0].EndNode;
                if (LOC_node != null)
                {
                    float LOC_start_station = this.StartStationing;
                    float LOC_link_length = 0.0f;
                    LOC_node.Stationing = LOC_start_station;
                    // The walk stops at the first node without LinkIn, which the adjustment above
                    // makes the path's far StartNode.
                    while (LOC_node.LinkIn != null)
                    {
                        LOC_link_length = sellaTiaLPMain.GetLengthOfLink(LOC_node.LinkIn);
                        LOC_start_station += LOC_link_length;
                        LOC_node.LinkIn.StartNode.Stationing = LOC_start_station;
                        LOC_node = LOC_node.LinkIn.StartNode;
                    }
                }
                #endregion

                #region Recompute stationings of the area regions located on the chosen links (in the user's path).
                // Area regions are recomputed after the stationing, on path links only.
                foreach (cLink LOC_link in this.LongitudinalSectionDefinition)
                {
                    LOC_link.AreaData_Recompute();
                }
                #endregion

                #region Assign nodes (for now connected objects) to links.
                // Each node that isn't of Node type is attached to the first path link passing
                // within 0.01 of its center, and to no other.
                int LOC_nodes_count = this.ListOfNodes.Count;
                int LOC_links_count = this.LongitudinalSectionDefinition.Count;

                cPoint3D LOC_xyz_of_point = new cPoint3D();
                double LOC_distance = 0.0d;
                double LOC_dist_from_start = 0.0d;

                for (int i = 0; i < LOC_nodes_count; i++)
                {
                    if (this.ListOfNodes[i].Type != eNodeType.Node)
                    {
                        for (int j = 0; j < LOC_links_count; j++)
                        {
                            // Links with a route are measured along the polyline; links without
                            // one along the straight line between their end node centers.
                            if (this.LongitudinalSectionDefinition[j].Route != null && this.LongitudinalSectionDefinition[j].Route.Count > 0)
                            {
                                LOC_distance = sellaTiaLPMain.PointToPolylineDistance(this.LongitudinalSectionDefinition[j].Route, this.ListOfNodes[i].Center, ref LOC_xyz_of_point, ref LOC_dist_from_start);
                                // The offset passed on is the route length minus the along-route
                                // distance PointToPolylineDistance reports. Example: a route 50
                                // long with the point found 20 along it gives 30.
                                LOC_dist_from_start = sellaTiaLPMain.LengthOfPolyline(this.LongitudinalSectionDefinition[j].Route) - LOC_dist_from_start;
                            }
                            else
                            {
                                LOC_distance = sellaTiaLPMain.PointToLineDistance(this.LongitudinalSectionDefinition[j].StartNode.Center, this.LongitudinalSectionDefinition[j].EndNode.Center, this.ListOfNodes[i].Center, ref LOC_xyz_of_point);
                                // Without a route, the offset is the direct distance from the
                                // EndNode center to the node's center, not a projection onto the
                                // line.
                                LOC_dist_from_start = sellaTiaLPMain.PointToPointDistance(this.LongitudinalSectionDefinition[j].EndNode.Center, this.ListOfNodes[i].Center);
                            }
                            // The tolerance is 0.01 in drawing coordinate units, and Math.Abs
                            // accepts a returned distance of either sign.
                            if (Math.Abs(LOC_distance) < 0.01)
                            {
                                this.LongitudinalSectionDefinition[j].ConnectedNode_AddToList(this.ListOfNodes[i], (float)LOC_dist_from_start);                                
                                break;
                            }
                        }
                    }
                }
                #endregion

                #region Recomputes InnerRegion of each non-terrain node.
                // Every node, of any type, recomputes its inner region as the last step, after
                // stationing and link assignment.
                LOC_nodes_count = this.ListOfNodes.Count;
                for (int i = 0; i < LOC_nodes_count; i++)
                {
                    this.ListOfNodes[i].RecomputeInnerRegion();
                }
                #endregion
            }
        }

        /// <summary>
        /// Builds the canvas once with the current settings, subscribes its events to the private
        /// forwarders and gives it the shared definition dictionaries, node list and path list.
        /// Outside the finalizer these fields are never reassigned after construction, only cleared
        /// or filled. So the canvas and this class keep working on the same collection objects.
        /// </summary>
        private void CreateCanvas()
        {
            #region Creates the sellaTiaLPCanvas instance.
            if (this.MyCanvas == null)
            {
                if (this.MySettings == null)
                {
                    this.MySettings = new cSettingsOfLP();
                }
                this.MyCanvas = new sellaTiaLPCanvas(this.MySettings);
                #region Assigns the MyCanvas events.
                this.MyCanvas.OnEvent_ShowStatusInfo += MyCanvas_OnEvent_ShowStatusInfo;
                this.MyCanvas.OnEvent_ShowStationingInfo += MyCanvas_OnEvent_ShowStationingInfo;
                this.MyCanvas.OnEvent_ShowElevationInfo += MyCanvas_OnEvent_ShowElevationInfo;
                this.MyCanvas.OnEvent_ShowPaperPositionInfo += MyCanvas_OnEvent_ShowPaperPositionInfo;
                this.MyCanvas.OnEvent_EditNode += MyCanvas_OnEvent_EditNode;
                this.MyCanvas.OnEvent_EditLink += MyCanvas_OnEvent_EditLink;
                this.MyCanvas.OnEvent_ContextMenu += MyCanvas_OnEvent_ContextMenu;
                #endregion
                #region Sets initial matching pairs of key-value pair objects (lists) referenced across it.
                this.MyCanvas.SetNodeTablesDef(ref this.Def_NodeTables);
                this.MyCanvas.SetLinkTablesDef(ref this.Def_LinkTables);
                this.MyCanvas.SetListOfNodes(ref this.ListOfNodes);
                this.MyCanvas.SetLongitudinalSectionDefinition(ref this.LongitudinalSectionDefinition);
                #endregion
            }
            #endregion
        } // private void CreateCanvas()

        /// <summary>
        /// Rejects values beyond ±1073741824 and infinities. NaN fails both comparisons and isn't
        /// infinite, so it counts as valid, which lets NaN keep meaning not given in the callers.
        /// Example: 5e9 gives false, -12.5 gives true, and NaN gives true.
        /// </summary>
        private bool IsValidInputFloat(float value)
        {
            if (value < -1073741824.0f || value > 1073741824.0f)
            {
                return false;
            }
            if (float.IsInfinity(value))
            {
                return false;
            }
            return true;
        }
    }
}
