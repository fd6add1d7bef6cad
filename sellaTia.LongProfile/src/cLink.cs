/*
 * Models one link of a long-profile network between an upstream start node and a downstream end
 * node. It holds the link's depths, duct section, route points, user table values and area-table
 * data. Setting the depths or the duct height through the properties makes the attached nodes
 * recompute their inner regions, and depth changes are reported through PropertyValueChanged.
 * Drawing geometry combines the nodes' Region points with breakpoints derived from the route,
 * counting stationing from the end node's stationing. FillPropertyBag builds grid items that
 * UpdateProperty later reads back by item name.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace sellaTia.LongProfile
{
    internal class cLink
    {
        string m_name; //unique name
        string m_parent_table; //must be assigned from the external module container
        cNode m_start_node; // gerarchically above ndoe, required
        cNode m_end_node; //subordinate node, required
        /// <summary>
        /// Stays null until the first ConnectedNode_AddToList call. Once created, it is kept sorted
        /// by ascending stationing, and node names in it are unique.
        /// </summary>
        List<cNode> m_connected_nodes;
        eLinkType m_type;
        float m_start_depth;
        float m_end_depth;
        float m_duct_height;
        float m_duct_width;
        eShape m_duct_shape;
        /// <summary>
        /// Keys are fixed by the link data definition passed to DataValueUpdateDefinition. Values
        /// start as null and can only be replaced, never added.
        /// </summary>
        Dictionary<string, object> m_data_values;
        /// <summary>
        /// Raised by NotifyPropertyValueChanged with the link name, a property name, the new value
        /// and m_parent_table.
        /// </summary>
        internal event EventType_ObjectPropertyValueChanged PropertyValueChanged;

        List<cPoint3D> m_route; //list of the points that compose the route;
        /// <summary>
        /// Keyed by area style table name. It stays null until AreaData_Add first runs.
        /// </summary>
        Dictionary<string, cAreaTableData> m_area_data;

        /*constructor*/
        public cLink(string name, cNode start_node, cNode end_node, Dictionary<string, cData> Def_LinkData)
        {
            // The node fields are assigned directly here, so unlike the StartNode/EndNode setters,
            // the constructor does not set LinkOut/LinkIn on the nodes.
            m_name = name;
            m_parent_table = string.Empty;
            m_start_node = start_node;
            m_end_node = end_node;
            m_connected_nodes = null;
            m_type = eLinkType.Duct;
            m_start_depth = 1.5F;
            m_end_depth = 1.5F;
            m_duct_height = 0.5F;
            m_duct_width = 0.5F;
            m_duct_shape = eShape.Circle;
            m_data_values = null;
            m_route = null;
            // Fills m_data_values with one null entry per definition key. It stays null when the
            // definition is empty.
            DataValueUpdateDefinition(Def_LinkData);
            m_area_data = null;
        }
        /*distructor*/
        ~cLink()
        {
            // Drops the node references and empties the two dictionaries when the object is
            // finalized.
            m_start_node = null;
            m_end_node = null;
            if (m_data_values != null)
            {
                m_data_values.Clear();
                m_data_values = null;
            }
            if (m_area_data != null)
            {
                m_area_data.Clear();
                m_area_data = null;
            }
        }

        //properties
        public string Name
        {
            get { return m_name; }
        }
        public string ParentTable
        {
            get { return m_parent_table; }
            set { m_parent_table = value; }
        }
        public cNode StartNode
        {
            get { return m_start_node; }
            // The new node must not be null, because its LinkOut is pointed back at this link.
            set
            {
                m_start_node = value;
                m_start_node.LinkOut = this;
            }
        }
        public cNode EndNode
        {
            get { return m_end_node; }
            // The new node must not be null, because its LinkIn is pointed back at this link.
            set
            {
                m_end_node = value;
                m_end_node.LinkIn = this;
            }
        }
        public eLinkType Type
        {
            get { return m_type; }
            set { m_type = value; }
        }
        public float StartDepth
        {
            get { return m_start_depth; }
            // The start node's inner region is rebuilt before listeners are notified. While
            // DataReversed is set, the change is reported under the name "end_depth", so listeners
            // see the swapped orientation.
            set
            {
                m_start_depth = value;
                m_start_node.RecomputeInnerRegion(); //update inner region of upstream node
                if (sellaTiaLPMain.DataReversed)
                    NotifyPropertyValueChanged("end_depth", m_start_depth);
                else
                    NotifyPropertyValueChanged("start_depth", m_start_depth);
            }
        }
        public float EndDepth
        {
            get { return m_end_depth; }
            // Mirrors StartDepth: the end node's region is recomputed, and the reported name is
            // "start_depth" while DataReversed is set.
            set
            {
                m_end_depth = value;
                m_end_node.RecomputeInnerRegion(); //update inner region of downstream node
                if (sellaTiaLPMain.DataReversed)
                    NotifyPropertyValueChanged("start_depth", m_end_depth);
                else
                    NotifyPropertyValueChanged("end_depth", m_end_depth);
            }
        }
        public float DuctHeight
        {
            get { return m_duct_height; }
            // The height affects both end nodes, so both regions are recomputed. Unlike the depth
            // setters, no change notification is raised.
            set
            {
                m_duct_height = value;
                m_start_node.RecomputeInnerRegion();
                m_end_node.RecomputeInnerRegion();
            }
        }
        public float DuctWidth
        {
            get { return m_duct_width; }
            // Width and shape are only stored; neither setter recomputes node regions or raises an
            // event.
            set { m_duct_width = value; }
        }
        public eShape DuctShape
        {
            get { return m_duct_shape; }
            set { m_duct_shape = value; }
        }
        /// <summary>
        /// Returns null both for unknown keys and for keys whose value has not been set yet, so a
        /// null result cannot tell the two apart.
        /// </summary>
        public object DataValue(string key)
        {
            if (m_data_values != null && m_data_values.ContainsKey(key))
                return m_data_values[key];
            else
                return null;
        }
        /// <summary>
        /// Only overwrites a key that already exists in the definition. Unknown keys are rejected
        /// with false and never added.
        /// </summary>
        public bool DataValue(string key, object value)
        {
            if (m_data_values != null && m_data_values.ContainsKey(key))
            {
                m_data_values[key] = value;
                return true;
            }
            else
                return false;
        }
        public List<cPoint3D> Route { get { return m_route; } set { m_route = value; } }

        /*public methods*/
        public void Reverse()
        {
            // Swaps the two nodes and rewires the new start's LinkOut and the new end's LinkIn to
            // this link. It then swaps the depths and reverses the route list in place. No node
            // region is recomputed and no event is raised here.
            cNode temp_node = m_start_node;
            m_start_node = m_end_node;
            m_start_node.LinkOut = this;
            m_end_node = temp_node;
            m_end_node.LinkIn = this;
            float temp_depth = m_start_depth;
            m_start_depth = m_end_depth;
            m_end_depth = temp_depth;
            if (m_route != null)
                m_route.Reverse();
        }
        /// <summary>
        /// The node's stationing is set to the end node's stationing plus distance_from_end_node.
        /// The node is inserted before the first entry with a strictly greater stationing, so equal
        /// stationings keep their arrival order. Example: end stationing 100, existing nodes at 110
        /// and 130, distance 20 gives 120, which is inserted at index 1.
        /// </summary>
        public bool ConnectedNode_AddToList(cNode node, float distance_from_end_node)
        {
            bool success = false;
            if (m_connected_nodes == null)
            {
                m_connected_nodes = new List<cNode>();
                node.Stationing = m_end_node.Stationing + distance_from_end_node;
                m_connected_nodes.Add(node);
                success = true;
            }
            else
            {
                // A node whose name is already in the list is skipped. Its stationing is left
                // untouched and no crossing back-reference is added.
                bool name_exist = false;
                int nodes_counter = m_connected_nodes.Count;
                for (int k = 0; k < nodes_counter; ++k)
                {
                    if (string.Equals(m_connected_nodes[k].Name, node.Name))
                    {
                        name_exist = true;
                        break;
                    }
                }

                if (!name_exist)
                {
                    node.Stationing = m_end_node.Stationing + distance_from_end_node;
                    for (int k = 0; k < nodes_counter; ++k)
                    {
                        if (m_connected_nodes[k].Stationing > node.Stationing)
                        {
                            m_connected_nodes.Insert(k, node);
                            success = true;
                            break;
                        }
                    }
                    // No existing entry lies farther along, so the node goes at the end of the
                    // list.
                    if (!success)
                    {
                        m_connected_nodes.Add(node);
                        success = true;
                    }
                }
            }
            if (success)
            {
                node.Stationing = m_end_node.Stationing + distance_from_end_node;
                // Only crossing nodes get a back-reference to this link.
                if (node.Type == eNodeType.Crossing)
                    node.ConnectedLink_AddToList(this);
            }
            // Returns true on every path, whether the node was added or skipped as a duplicate.
            return true;
        }
        /// <summary>
        /// Sets the list back to null, so the next ConnectedNode_AddToList starts a fresh list.
        /// </summary>
        public void ConnectedNode_ClearList()
        {
            if (m_connected_nodes != null)
            {
                m_connected_nodes.Clear();
                m_connected_nodes = null;
            }
        }
        /// <summary>
        /// Returns the live list, or null when no node has been added.
        /// </summary>
        public List<cNode> ConnectedNode_GetList()
        {
            return m_connected_nodes;
        }

        /// <summary>
        /// Unknown attribute names return null. The length and slope values are computed on each
        /// call rather than stored.
        /// </summary>
        internal object GetValueOfAttribute(string attribute_name)
        {
            object value = null;
            switch (attribute_name)
            {
                case "name": value = m_name; break;
                case "start_node": value = m_start_node; break;
                case "end_node": value = m_end_node; break;
                case "type": value = m_type; break;
                case "start_depth": value = m_start_depth; break;
                case "end_depth": value = m_end_depth; break;
                case "duct_height": value = m_duct_height; break;
                case "duct_width": value = m_duct_width; break;
                case "duct_shape": value = m_duct_shape; break;
                case "link_computed_length":
                    value = sellaTiaLPMain.GetLengthOfLink(this);
                    break;
                case "link_computed_slope":
                    // The slope is the drop from the start invert (node Z minus start depth) to
                    // the end invert, divided by the link length. Example: start Z 100, depth 1.5
                    // gives 98.5; end Z 99, depth 1.5 gives 97.5; over a length of 50 the slope is
                    // 0.02.
                    float link_length = sellaTiaLPMain.GetLengthOfLink(this);
                    if (link_length>0)
                        value = (m_start_node.Z - m_start_depth - (m_end_node.Z - m_end_depth)) / link_length;
                    else
                    {
                        // With a zero or negative length, the sign of the drop chooses
                        // float.MaxValue or float.MinValue. A zero drop leaves the value null.
                        if ((m_start_node.Z - m_start_depth - (m_end_node.Z - m_end_depth)) > 0)
                            value = float.MaxValue;
                        else if ((m_start_node.Z - m_start_depth - (m_end_node.Z - m_end_depth)) < 0)
                            value = float.MinValue;
                    }
                    break;
                default:
                    break;
            }
            return value;
        }
        /// <summary>
        /// Builds an outline from fixed indices of the two nodes' Region arrays, so every node
        /// Region must hold at least eight points. A link type not handled below yields an empty
        /// list.
        /// </summary>
        public List<PointF> GetRegionPolyline()
        {
            List<PointF> polyline = new List<PointF>();
            if (m_type == eLinkType.LogicalConnection)
            {
                // A logical connection is a thin band one unit tall between the end node's point 5
                // and the start node's point 6.
                polyline.Add(new PointF(m_end_node.Region[5].X, m_end_node.Region[5].Y));
                polyline.Add(new PointF(m_start_node.Region[6].X, m_start_node.Region[6].Y));
                polyline.Add(new PointF(m_start_node.Region[6].X, m_start_node.Region[6].Y - 1));
                polyline.Add(new PointF(m_end_node.Region[5].X, m_end_node.Region[5].Y - 1));
            }
            else if (m_type == eLinkType.Duct)
            {
                // With more than two route points, interior breakpoints are inserted. The first
                // pass along the list is lifted by m_duct_height and the return pass goes back
                // unshifted, so the outline traces the top of the duct one way and its bottom the
                // other way.
                if (m_route != null && m_route.Count > 2)
                {
                    // Cannot be null here, since this method applies the same route-count check.
                    List<PointF> breakpoints = GetElevationDirectionalBreakpoints();
                    int breakpoints_counter = breakpoints.Count;
                    //micro_region from downstream node
                    polyline.Add(new PointF(m_end_node.Region[3].X, m_end_node.Region[3].Y));
                    for (int k = 0; k < breakpoints_counter; ++k)
                        polyline.Add(new PointF(breakpoints[k].X, breakpoints[k].Y + m_duct_height)); //switch on the breakpoints of the link, going upster (this way the list is ordered with stationing in descending order)
                    //micro_region from upstream node
                    polyline.Add(new PointF(m_start_node.Region[0].X, m_start_node.Region[0].Y));
                    polyline.Add(new PointF(m_start_node.Region[7].X, m_start_node.Region[7].Y));
                    for (int k = breakpoints_counter - 1; k > -1; --k)
                        polyline.Add(new PointF(breakpoints[k].X, breakpoints[k].Y)); //switch on the breakpoints of the link, going downster (this way the list is ordered with stationing in ascending order)
                    //micro_region from downstream node (second part)
                    polyline.Add(new PointF(m_end_node.Region[4].X, m_end_node.Region[4].Y));
                }
                else
                {
                    // Without interior route points, the duct is the four node corners joined
                    // straight.
                    polyline.Add(new PointF(m_end_node.Region[3].X, m_end_node.Region[3].Y));
                    polyline.Add(new PointF(m_start_node.Region[0].X, m_start_node.Region[0].Y));
                    polyline.Add(new PointF(m_start_node.Region[7].X, m_start_node.Region[7].Y));
                    polyline.Add(new PointF(m_end_node.Region[4].X, m_end_node.Region[4].Y));
                }
            }
            else if (m_type == eLinkType.Reach)
            {
                // A reach outline joins three points from each node, going out along one side and
                // back along the other.
                polyline.Add(new PointF(m_start_node.Region[6].X, m_start_node.Region[6].Y));
                polyline.Add(new PointF(m_end_node.Region[5].X, m_end_node.Region[5].Y));
                polyline.Add(new PointF(m_end_node.Region[0].X, m_end_node.Region[0].Y));
                polyline.Add(new PointF(m_start_node.Region[0].X, m_start_node.Region[0].Y));
                polyline.Add(new PointF(m_start_node.Region[3].X, m_start_node.Region[3].Y));
                polyline.Add(new PointF(m_end_node.Region[3].X, m_end_node.Region[3].Y));
            }
            return polyline;
        }
        /// <summary>
        /// Walks the route from the second-to-last point down to index 1, adding the 3D distance
        /// between each pair to a running stationing that starts at the end node's stationing. Each
        /// interior point becomes a (stationing, z) pair. Example: for a four-point route, the list
        /// holds points 2 and 1 at end stationing plus d(3,2), then plus d(2,1). The first and last
        /// route points are never included, and fewer than three points returns null.
        /// </summary>
        internal List<PointF> GetElevationDirectionalBreakpoints()
        {
            if (m_route != null && m_route.Count > 2)
            {
                List<PointF> breakpoints = new List<PointF>();
                double distance = 0;
                float stationing = m_end_node.Stationing;
                for (int k = m_route.Count - 2; k > 0; --k)
                {
                    distance = sellaTiaLPMain.PointToPointDistance(m_route[k + 1], m_route[k]);
                    stationing += (float)distance;
                    breakpoints.Add(new PointF(stationing, m_route[k].z));
                }
                return breakpoints;
            }
            else
                return null;

        }
        /// <summary>
        /// Produces one flag per interior route point, in the same order as
        /// GetElevationDirectionalBreakpoints, so the two lists can be indexed together. A flag is
        /// true when DirectionOfPointFromLineSegment returns 1 for the previous point, taking the
        /// segment from route[k+1] to route[k].
        /// </summary>
        internal List<bool> GetBreakpointsIsRightFlags()
        {
            if (m_route != null && m_route.Count > 2)
            {
                List<bool> flags = new List<bool>();
                for (int k = m_route.Count - 2; k > 0; --k)
                {
                    if (sellaTiaLPMain.DirectionOfPointFromLineSegment(m_route[k + 1], m_route[k], m_route[k - 1]) == 1) //is right
                        flags.Add(true);
                    else
                        flags.Add(false);
                }
                return flags;
            }
            else
                return null;
        }
        /// <summary>
        /// True only for keys defined by the link data definition, whether or not a value has been
        /// set.
        /// </summary>
        public bool DataValueContains(string key)
        {
            if (m_data_values != null && m_data_values.ContainsKey(key))
                return true;
            else
                return false;
        }
        /// <summary>
        /// Rebuilds the value dictionary with every definition key set to null, discarding earlier
        /// values. An empty definition leaves the current dictionary as it was, and a null
        /// definition throws on Count.
        /// </summary>
        internal void DataValueUpdateDefinition(Dictionary<string, cData> Def_LinkData)
        {
            if (Def_LinkData.Count > 0)
            {
                m_data_values = new Dictionary<string, object>();
                foreach (KeyValuePair<string, cData> pair in Def_LinkData)
                    m_data_values.Add(pair.Key, null);
            }
        }

        /*PROPERTYy BAG*/
        public void FillPropertyBag(ref sellaTiaPropertyBag pb, Dictionary<string, cData> Def_LinkData)
        {
            // The caller's bag is replaced with a new one. Each item's Position is the count
            // before adding plus one, giving 1-based positions in insertion order.
            pb = new sellaTiaPropertyBag();
            pb.EditedObject = this;

            //drawing data
            string category = "Basic data";
            // Name, start node, end node and type are created with the last argument true; the
            // depths, duct sizes and shape get false. UpdateProperty handles exactly the items
            // passed false.
            sellaTiaPropertyItem item1 = new sellaTiaPropertyItem("m_name", "Name", "Unique link identifier", category, m_name, true);
            item1.Position = (pb.Properties.Count) + 1;
            pb.Properties.Add(item1);
            sellaTiaPropertyItem item2 = new sellaTiaPropertyItem("m_start_node", "Start node", "Name of start/upstream node", category, m_start_node.Name, true);
            item2.Position = (pb.Properties.Count) + 1;
            pb.Properties.Add(item2);
            sellaTiaPropertyItem item3 = new sellaTiaPropertyItem("m_end_node", "End node", "Name of end/downstream node", category, m_end_node.Name, true);
            item3.Position = (pb.Properties.Count) + 1;
            pb.Properties.Add(item3);
            sellaTiaPropertyItem item4 = new sellaTiaPropertyItem("m_type", "Type", "Link type (duct or logical connection)", category, m_type, true);
            item4.Position = (pb.Properties.Count) + 1;
            item4.Datasource = Enum.GetValues(typeof(eLinkType));
            item4.CustomTypeConverter = new EnumStringConverter();
            pb.Properties.Add(item4);
            sellaTiaPropertyItem item5 = new sellaTiaPropertyItem("m_start_depth", "Start depth", "Depth of start/upstream connection [m]", category, m_start_depth, false);
            item5.CustomTypeConverter = new SingleConverter();
            item5.Position = (pb.Properties.Count) + 1;
            pb.Properties.Add(item5);
            sellaTiaPropertyItem item6 = new sellaTiaPropertyItem("m_end_depth", "End depth", "Depth of End/downstream connection [m]", category, m_end_depth, false);
            item6.CustomTypeConverter = new SingleConverter();
            item6.Position = (pb.Properties.Count) + 1;
            pb.Properties.Add(item6);
            sellaTiaPropertyItem item7 = new sellaTiaPropertyItem("m_duct_height", "Profile height", "Duct profile height [m]", category, m_duct_height, false);
            item7.CustomTypeConverter = new SingleConverter();
            item7.Position = (pb.Properties.Count) + 1;
            pb.Properties.Add(item7);
            sellaTiaPropertyItem item8 = new sellaTiaPropertyItem("m_duct_width", "Profile width", "Duct profile width [m]", category, m_duct_width, false);
            item8.CustomTypeConverter = new SingleConverter();
            item8.Position = (pb.Properties.Count) + 1;
            pb.Properties.Add(item8);
            sellaTiaPropertyItem item9 = new sellaTiaPropertyItem("m_duct_shape", "Profile shape", "Duct profile shape", category, m_duct_shape, false);
            item9.Position = (pb.Properties.Count) + 1;
            item9.Datasource = Enum.GetValues(typeof(eShape));
            item9.CustomTypeConverter = new EnumStringConverter();
            pb.Properties.Add(item9);

            //table data
            if (m_data_values != null)
            {
                category = "Table data";
                foreach (KeyValuePair<string, object> pair in m_data_values)
                {
                    // Each stored key must also exist in Def_LinkData, otherwise the indexer
                    // throws KeyNotFoundException. Keys come from the same definition when
                    // DataValueUpdateDefinition built the dictionary.
                    sellaTiaPropertyItem item = new sellaTiaPropertyItem(pair.Key, Def_LinkData[pair.Key].DisplayName, Def_LinkData[pair.Key].Description, category, pair.Value, false);
                    switch (Def_LinkData[pair.Key].DataType)
                    {
                        case TypeCode.Boolean:
                            item.CustomTypeConverter = new BooleanConverter();
                            break;
                        // Double and Decimal fields are also edited through SingleConverter, and
                        // 16-bit integers through Int32Converter. Any other type code gets no
                        // converter.
                        case TypeCode.Single:
                        case TypeCode.Double:
                        case TypeCode.Decimal:
                            item.CustomTypeConverter = new SingleConverter();
                            break;
                        case TypeCode.Int16:
                        case TypeCode.UInt16:
                        case TypeCode.Int32:
                        case TypeCode.UInt32:
                            item.CustomTypeConverter = new Int32Converter();
                            break;
                        default:
                            break;
                    }
                    item.Position = (pb.Properties.Count) + 1;
                    pb.Properties.Add(item);
                }
            }
        }
        /// <summary>
        /// Dispatches on the grid item name assigned in FillPropertyBag and routes values through
        /// the property setters, so region recomputation and notifications still happen.
        /// </summary>
        public void UpdateProperty(PropertyValueChangedEventArgs e)
        {
            float f = 0;
            switch (e.ChangedItem.PropertyDescriptor.Name)
            {
                case "m_start_depth":
                    // The value is parsed from its string form with the current culture. When
                    // parsing fails, the stored value is left unchanged.
                    if (float.TryParse(e.ChangedItem.Value.ToString(), out f))
                        StartDepth = f;
                    break;
                case "m_end_depth":
                    if (float.TryParse(e.ChangedItem.Value.ToString(), out f))
                        EndDepth = f;
                    break;
                case "m_duct_height":
                    if (float.TryParse(e.ChangedItem.Value.ToString(), out f))
                        DuctHeight = f;
                    break;
                case "m_duct_width":
                    if (float.TryParse(e.ChangedItem.Value.ToString(), out f))
                        DuctWidth = f;
                    break;
                case "m_duct_shape":
                    // Matched against the enum member names as strings. Any other text leaves the
                    // shape as it was.
                    switch (e.ChangedItem.Value.ToString())
                    {
                        case "Circle":
                            DuctShape = eShape.Circle;
                            break;
                        case "Egg":
                            DuctShape = eShape.Egg;
                            break;
                        case "Rectangle":
                            DuctShape = eShape.Rectangle;
                            break;
                    }
                    break;
                default:
                    // Any other item is treated as a table data key. Names that are not defined
                    // keys are dropped by DataValue.
                    DataValue(e.ChangedItem.PropertyDescriptor.Name, e.ChangedItem.Value);
                    break;
            }
        }

        /// <summary>
        /// Creates the dictionary and the per-table entry on first use. The value is stored with
        /// stationing 0, and its real position comes from AreaData_Recompute.
        /// </summary>
        public void AreaData_Add(string area_style_table_name, cPoint3D point, string value)
        {
            if (m_area_data == null)
                m_area_data = new Dictionary<string, cAreaTableData>();
            if (!m_area_data.ContainsKey(area_style_table_name))
                m_area_data.Add(area_style_table_name, new cAreaTableData());

            m_area_data[area_style_table_name].PointStationingValue_AddToList(point, 0, value);
        }
        /// <summary>
        /// Requires both end nodes to be set. Each area table is recomputed from the end node's
        /// stationing along the route.
        /// </summary>
        public void AreaData_Recompute()
        {
            if (m_area_data != null)
            {
                if (m_route != null && m_route.Count > 0)
                {
                    bool force_recompute = false;
                    // When the first route point lies more than 0.01 from the end node centre,
                    // recomputation is forced for every table.
                    if (sellaTiaLPMain.PointToPointDistance(m_route[0], EndNode.Center) > 0.01)
                        force_recompute = true;
                    foreach (KeyValuePair<string, cAreaTableData> pair in m_area_data)
                    {
                        pair.Value.RecomputeStationingFromStart(EndNode.Stationing,
                            m_route, force_recompute);
                    }
                }
                else
                {
                    //fictuous route
                    List<cPoint3D> fictuous_route = new List<cPoint3D>();
                    fictuous_route.Add(EndNode.Center);
                    fictuous_route.Add(StartNode.Center);
                    foreach (KeyValuePair<string, cAreaTableData> pair in m_area_data)
                    {
                        pair.Value.RecomputeStationingFromStart(EndNode.Stationing,
                            fictuous_route, false);
                    }
                }
            }
        }
        /// <summary>
        /// Returns the table's live stationing list, or null when no area data has been added for
        /// that table name.
        /// </summary>
        public List<float> AreaData_GetStationingList(string area_style_table_name)
        {
            if (m_area_data != null && m_area_data.ContainsKey(area_style_table_name))
                return m_area_data[area_style_table_name].ListOfStationing;
            else
                return null;
        }
        /// <summary>
        /// Returns the table's live value list, or null for an unknown table name.
        /// </summary>
        public List<string> AreaData_GetValueList(string area_style_table_name)
        {
            if (m_area_data != null && m_area_data.ContainsKey(area_style_table_name))
                return m_area_data[area_style_table_name].ListOfValues;
            else
                return null;
        }

        /*private methods*/
        private void NotifyPropertyValueChanged(string property_name, object property_value)
        {
            // Does nothing when no handler is attached. Otherwise it passes the link name and
            // m_parent_table, which is empty unless ParentTable has been set.
            if (PropertyValueChanged != null)
                PropertyValueChanged(m_name, property_name, property_value, m_parent_table);
        }
    }
}
