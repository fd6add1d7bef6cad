/*
 * Holds one node of a longitudinal profile (position, depth or height, horizontal shape, optional
 * river cross-section, per-node table values and connected links) and builds from these the list
 * of outline points used to draw it. Most setters that change geometry call RecomputeInnerRegion,
 * which rebuilds that outline from stationing, type, shape and the in and out links. Changes to Z,
 * depth and cross-section also raise PropertyValueChanged. FillPropertyBag fills a property bag
 * whose item names are the same strings UpdateProperty switches on when an edit comes back. The
 * outline stays empty until Stationing holds a number.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace sellaTia.LongProfile
{
    /* The cNode class is intended for keeping data about network nodes from soubor*.lani file.
     */

    internal class cNode
    {
        /// <summary>
        /// Set only by the constructor; it is the first argument of every PropertyValueChanged
        /// notification.
        /// </summary>
        private string m_name;
        /// <summary>
        /// Starts empty and is passed unchanged as the last argument of every change notification.
        /// </summary>
        private string m_parent_table;
        private string m_description;
        /// <summary>
        /// Only z takes part in outlines and elevation bounds; x and y are just stored and
        /// returned.
        /// </summary>
        private cPoint3D m_xyz;
        /// <summary>
        /// Type decides which outline RecomputeInnerRegion builds, which property items
        /// FillPropertyBag shows and which sub-type range is accepted.
        /// </summary>
        private eNodeType m_type;
        private eNodeSubType m_sub_type;
        /// <summary>
        /// Measured downward from z for nodes and connected objects, but upward for crossings,
        /// whose outline spans z to z plus this value; starts at 2.0.
        /// </summary>
        private float m_depth;
        /// <summary>
        /// Both bank values start as NaN; DepthOrHeight copies z into them while there is no
        /// cross-section, otherwise ReadCrossSection sets them.
        /// </summary>
        private float m_right_bank;
        private float m_left_bank;
        /// <summary>
        /// Kept NaN whenever the shape is CrossSection; the Width and Shape setters,
        /// ReadCrossSection and RecomputeInnerRegion all enforce this pairing.
        /// </summary>
        private float m_width;
        private eShape m_shape;
        private eConnectedObjectType m_object_type;
        private bool m_is_from_right_side;

        /// <summary>
        /// One in/out pair per key of the node data definition; stays null unless
        /// DataValueUpdateDefinition builds it.
        /// </summary>
        private Dictionary<string, cPairOfInOutValuesF> m_data_values;

        /// <summary>
        /// Null until the CrossSection setter assigns a list, which ReadCrossSection then
        /// normalises in place.
        /// </summary>
        private List<cCrossSectionPoint> m_cross_section;
        
        /// <summary>
        /// NaN means the node has no place on the profile yet, and RecomputeInnerRegion then leaves
        /// the outline empty.
        /// </summary>
        private float m_stationing;
        /// <summary>
        /// The in link supplies EndDepth for the right side of a shaped node's outline, and the out
        /// link supplies StartDepth for the left side.
        /// </summary>
        private cLink m_in_link;
        private cLink m_out_link;

        /// <summary>
        /// Created on the first add and set back to null by ConnectedLink_ClearList, so readers
        /// must allow null.
        /// </summary>
        private List<cLink> m_list_of_connected_links;

        /// <summary>
        /// Created once and then only cleared and refilled, so a caller holding the list returned
        /// by Region sees each rebuild.
        /// </summary>
        private List<PointF> m_region;

        internal event EventType_ObjectPropertyValueChanged PropertyValueChanged;

        /* Creates a new node for list of nodes (in longitudinal profile) */

        public cNode(string name, Dictionary<string, cData> Def_NodeData, eNodeType basic_type = eNodeType.Node)
        {
            m_name = name;
            m_parent_table = string.Empty;
            m_description = string.Empty;
            m_xyz = new cPoint3D();
            m_type = basic_type;
            m_depth = 2.0f;
            m_right_bank = float.NaN;
            m_left_bank = float.NaN;
            m_width = float.NaN;
            m_shape = eShape.CrossSection;
            m_object_type = eConnectedObjectType.ElevationDirectionalBreakpoint;

            // DataValueUpdateDefinition reads m_type, so the type has to be assigned above before
            // this call; the dictionary stays null when the definition is null or empty or the
            // type is neither Node nor ConnectedObject.
            m_data_values = null;
            this.DataValueUpdateDefinition(Def_NodeData);

            m_cross_section = null;

            m_in_link = null;
            m_out_link = null;

            m_list_of_connected_links = null;

            m_stationing = float.NaN;
            m_region = new List<PointF>();
            // Stationing is still NaN at this point, so this call only ensures the outline starts
            // empty.
            this.RecomputeInnerRegion();

            // The sub type is chosen from the basic type and the current global format; types with
            // no case keep the enum's default value.
            this.PresetSubTypeByTypeAndFormat();
        }

        /// <summary>
        /// When the node is collected, the finalizer empties the data-value dictionary and drops
        /// the reference to it.
        /// </summary>
        ~cNode()
        {
            if (m_data_values != null)
            {
                m_data_values.Clear();
                m_data_values = null;
            }
        }

        /* This block defines specific official properties for node*/

        public string Name { get { return m_name; } }
        public string ParentTable { get { return m_parent_table; } set { m_parent_table = value; } }
        public string Description { get { return m_description; } set { m_description = value; } }

        public cPoint3D Center { get { return m_xyz; } }

        /// <summary>
        /// X and Y write straight into the point without rebuilding the outline or raising a
        /// notification.
        /// </summary>
        public double X { get { return m_xyz.x; } set { m_xyz.x = value; } }
        public double Y { get { return m_xyz.y; } set { m_xyz.y = value; } }
        public float Z
        {
            get { return m_xyz.z; }
            set
            {
                // Only z changes here; bank values keep whatever they held until DepthOrHeight or
                // a cross-section sets them again. The outline is rebuilt before listeners are
                // notified, so they already see the new shape.
                m_xyz.z = value;
                this.RecomputeInnerRegion();
                this.NotifyPropertyValueChanged("z", m_xyz.z);
            }
        }

        public eNodeType Type
        {
            get { return m_type; }
            set
            {
                m_type = value;
                this.RecomputeInnerRegion();
            }
        }

        public eNodeSubType SubType
        {
            get { return m_sub_type; }
            set
            {
                // A value outside the range allowed for the current type and format is ignored
                // without error, so the getter may still return the previous sub type.
                this.CheckAndSetSubTypeByTypeAndFormat(value);              
            }
        }

        public float DepthOrHeight
        {
            get { return m_depth; }
            set
            {
                m_depth = value;
                // Without a cross-section both banks follow the terrain, e.g. z 300 makes both
                // banks 300; with one, the banks found by ReadCrossSection are kept.
                if (m_cross_section == null)
                {
                    m_right_bank = m_xyz.z;
                    m_left_bank = m_xyz.z;
                }
                this.RecomputeInnerRegion();
                this.NotifyPropertyValueChanged("depth", m_depth);
            }
        }

        public float Width
        {
            get { return m_width; }
            set
            {
                m_width = value;
                // A NaN width switches the node back to the cross-section shape, mirroring the
                // Shape setter below.
                if (float.IsNaN(m_width)) { m_shape = eShape.CrossSection; }
                this.RecomputeInnerRegion();
            }
        }

        public eShape Shape
        {
            get { return m_shape; }
            set
            {
                m_shape = value;
                // Choosing CrossSection discards any width, so a later change to another shape
                // needs a new width before its outline has a finite size.
                if (m_shape == eShape.CrossSection) { m_width = float.NaN; }
                this.RecomputeInnerRegion();
            }
        }

        public eConnectedObjectType ConnectedObjectType { get { return m_object_type; } set { m_object_type = value; } }
        public bool IsFromRightSide { get { return m_is_from_right_side; } set { m_is_from_right_side = value; } }

        public cPairOfInOutValuesF DataValue(string key)
        {
            // Returns the stored pair object itself, so changing its In or Out changes the node's
            // data; unknown keys or a missing dictionary give null.
            if (m_data_values != null && m_data_values.ContainsKey(key))
            {
                return this.m_data_values[key];
            }
            return null;
        }
        public bool DataValue(string key, cPairOfInOutValuesF value)
        {
            // Only replaces a pair under an existing key and never adds one, returning false when
            // the key or the dictionary is absent.
            if (m_data_values != null && m_data_values.ContainsKey(key))
            {
                m_data_values[key] = value;
                return true;
            }
            return false;
        }

        public float Stationing
        {
            get { return m_stationing; }
            set
            {
                m_stationing = value;
                this.RecomputeInnerRegion();
            }
        }

        public cLink LinkIn
        {
            get { return m_in_link; }
            set
            {
                m_in_link = value;
                this.RecomputeInnerRegion();
            }
        }

        public cLink LinkOut
        {
            get { return m_out_link; }
            set
            {
                m_out_link = value;
                this.RecomputeInnerRegion();
            }
        }

        /// <summary>
        /// Returns the live outline list, not a copy, which RecomputeInnerRegion clears and
        /// refills.
        /// </summary>
        public List<PointF> Region { get { return m_region; } }

        public List<cCrossSectionPoint> CrossSection
        {
            get { return m_cross_section; }
            set
            {
                // ReadCrossSection indexes point 0 without a check, so the assigned list must be
                // non-null and hold at least one point; it runs before the notification so
                // listeners get the repaired markers.
                m_cross_section = value;
                this.ReadCrossSection();
                this.NotifyPropertyValueChanged("cross_section", m_cross_section);
            }
        }

        /* Connected links */
        public void ConnectedLink_AddToList(cLink link)
        {
            // Links are compared by Name with an ordinal string comparison, so a second link with
            // an existing name is skipped even if it is a different object.
            bool addit = false;
            if (m_list_of_connected_links == null)
            {
                m_list_of_connected_links = new List<cLink>();
                addit = true;
            }
            else
            {
                addit = true;
                int count = m_list_of_connected_links.Count;
                for (int i = 0; i < count; i++)
                {
                    if (string.Equals(m_list_of_connected_links[i].Name, link.Name))
                    {
                        addit = false; break;
                    }
                }
            }

            if (addit)
            {
                m_list_of_connected_links.Add(link);
            }
        }
        public void ConnectedLink_ClearList()
        {
            if (m_list_of_connected_links != null)
            {
                // Clearing also sets the list back to null, so ConnectedLink_GetList returns null
                // afterwards, not an empty list.
                m_list_of_connected_links.Clear();
                m_list_of_connected_links = null;
            }
        }
        /// <summary>
        /// Returns the internal list, which may be null when no link has been added.
        /// </summary>
        public List<cLink> ConnectedLink_GetList() { return m_list_of_connected_links; }

        /* General routines */

        internal object GetValueOfAttribute(string attribute_name)
        {
            // Unknown attribute names give null; numeric and enum values come back boxed, so
            // callers must unbox to the exact field type, e.g. float for depth and double for x.
            object value = null;
            switch (attribute_name)
            {
                case "name":
                    value = m_name;
                    break;
                case "description":
                    value = m_description;
                    break;
                case "type":
                    value = m_type;
                    break;
                case "x":
                    value = m_xyz.x;
                    break;
                case "y":
                    value = m_xyz.y;
                    break;
                case "z":
                    value = m_xyz.z;
                    break;
                case "depth":
                    value = m_depth;
                    break;
                case "width":
                    value = m_width;
                    break;
                case "shape":
                    value = m_shape;
                    break;
                case "object_type":
                    value = m_object_type;
                    break;
                case "is_from_right_side":
                    value = m_is_from_right_side;
                    break;
                case "right_bank":
                    value = m_right_bank;
                    break;
                case "left_bank":
                    value = m_left_bank;
                    break;
                case "stationing":
                    value = m_stationing;
                    break;
                case "node_computed_terrain":
                    // Computed on each call from the connected links by the main module, not
                    // stored on the node.
                    value = sellaTiaLPMain.GetNodeTerrain(this, m_list_of_connected_links);
                    break;
                default: break;
            }
            return value;
        }

        /* Computes maximum or minimum of invert elevation */

        public float GetMaxElevation()
        {
            // The upper bound starts at the terrain z and is raised by every drawn table value and
            // by the crown of every connected link at this node. NaN table values never win,
            // because any comparison with NaN is false.
            float before, maxim;
            before = 0.0f;
            maxim = m_xyz.z;
            if (m_data_values != null && m_data_values.Count > 0)
            {
                foreach (KeyValuePair<string, cPairOfInOutValuesF> entry in m_data_values)
                {
                    if (entry.Value.IsUsedForDrawing)
                    {
                        if (maxim < entry.Value.In) { maxim = entry.Value.In; }
                        if (maxim < entry.Value.Out) { maxim = entry.Value.Out; }
                    }
                }
            }
            if (m_list_of_connected_links != null && m_list_of_connected_links.Count > 0)
            {
                foreach (cLink link in m_list_of_connected_links)
                {
                    // Reference comparison decides which end of the link sits at this node, so its
                    // end depth or start depth is used accordingly.
                    if (link.EndNode == this)
                    {
                        // The crown is invert plus duct height, e.g. z 300, end depth 2.5 and duct
                        // height 0.4 give 297.9, which only matters if it exceeds the current
                        // maximum.
                        before = m_xyz.z - link.EndDepth + link.DuctHeight;
                    }
                    else
                    {
                        before = m_xyz.z - link.StartDepth + link.DuctHeight;
                    }
                    if (maxim < before) { maxim = before; }
                }
            }
            return maxim;
        }

        public float GetMinElevation()
        {
            float before, minim;
            before = 0.0f;
            // The lower bound starts at the node bottom, z minus depth, e.g. 300 - 2 = 298, and is
            // lowered by drawn table values and by link inverts below it.
            minim = m_xyz.z - m_depth;
            if (m_data_values != null && m_data_values.Count > 0)
            {
                foreach (KeyValuePair<string, cPairOfInOutValuesF> entry in m_data_values)
                {
                    if (entry.Value.IsUsedForDrawing)
                    {
                        if (minim > entry.Value.In) { minim = entry.Value.In; }
                        if (minim > entry.Value.Out) { minim = entry.Value.Out; }
                    }
                }
            }
            if (m_list_of_connected_links != null && m_list_of_connected_links.Count > 0)
            {
                foreach (cLink link in m_list_of_connected_links)
                {
                    if (link.EndNode == this)
                    {
                        // Link invert at this node, without duct height, because only the lowest
                        // point counts here.
                        before = m_xyz.z - link.EndDepth;
                    }
                    else
                    {
                        before = m_xyz.z - link.StartDepth;
                    }
                    if (minim > before) { minim = before; }
                }
            }
            return minim;
        }

        public bool DataValueContains(string key)
        {
            if (m_data_values != null && m_data_values.ContainsKey(key))
            {
                return true;
            }
            return false;
        }

        internal void DataValueUpdateDefinition(Dictionary<string, cData> Def_NodeData)
        {
            // A valid definition replaces any existing dictionary, so all earlier table values are
            // lost and every key restarts as a NaN pair.
            if (Def_NodeData != null && Def_NodeData.Count > 0)
            {
                if (m_type == eNodeType.Node || m_type == eNodeType.ConnectedObject)
                {
                    m_data_values = new Dictionary<string, cPairOfInOutValuesF>();
                    foreach (KeyValuePair<string, cData> kvp in Def_NodeData)
                    {
                        m_data_values.Add(kvp.Key, new cPairOfInOutValuesF(float.NaN, float.NaN));
                    }
                }
            }
        }

        /* Fills property box */

        public void FillPropertyBag(ref sellaTiaPropertyBag pb, Dictionary<string, cData> Def_NodeData)
        {
            // The caller's bag reference is replaced by a new bag, so anything it held before is
            // not kept.
            pb = new sellaTiaPropertyBag();
            pb.EditedObject = this;

            string category = "Basic data";
            sellaTiaPropertyItem pi;

            // Item names are field-name strings that UpdateProperty matches on, so renaming one
            // here requires the same change there.
            pi = new sellaTiaPropertyItem("m_name", "Name", "Unique node identifier", category, m_name, true);
            // Position is one-based and follows insertion order, so each item is numbered one past
            // the current count.
            pi.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi);
            pi = new sellaTiaPropertyItem("m_description", "Description", "Description to display", category, m_description, false);
            pi.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi);
            pi = new sellaTiaPropertyItem("m_type", "Type", "Node type (node, terrain, crossing)", category, m_type, true);
            pi.Position = pb.Properties.Count + 1;
            pi.Datasource = Enum.GetValues(typeof(eNodeType));
            pi.CustomTypeConverter = new EnumStringConverter();
            pb.Properties.Add(pi);
            // The same z field is labelled terrain for most types but invert for crossings,
            // matching the outline, which draws crossings upward from z.
            pi = new sellaTiaPropertyItem("m_xyz.z", string.Empty, string.Empty, category, m_xyz.z, false);
            pi.CustomTypeConverter = new System.ComponentModel.SingleConverter();
            switch (m_type)
            {
                case eNodeType.Node: pi.DisplayName = "Terrain"; pi.Description = "Terrain elevation [m a.s.l.]"; break;
                case eNodeType.Terrain: pi.DisplayName = "Terrain"; pi.Description = "Terrain elevation [m a.s.l.]"; break;
                case eNodeType.Crossing: pi.DisplayName = "Invert"; pi.Description = "Invert elevation [m a.s.l.]"; break;
                case eNodeType.ConnectedObject: pi.DisplayName = "Terrain"; pi.Description = "Terrain elevation [m a.s.l.]"; break;
                default: break;
            }
            pi.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi);
            // Terrain nodes have no depth item, and the depth label switches to height for
            // crossings.
            if (m_type != eNodeType.Terrain)
            {
                pi = new sellaTiaPropertyItem("m_depth", string.Empty, string.Empty, category, m_depth, false);
                pi.CustomTypeConverter = new System.ComponentModel.SingleConverter();
                pi.Position = pb.Properties.Count + 1;
                switch (m_type)
                {
                    case eNodeType.Node: pi.DisplayName = "Depth"; pi.Description = "Difference between terrain and invert [m]"; break;
                    case eNodeType.Crossing: pi.DisplayName = "Height"; pi.Description = "Height of crossing object profile [m]"; break;
                    case eNodeType.ConnectedObject: pi.DisplayName = "Depth"; pi.Description = "Difference between terrain and invert [m]"; break;
                    default: break;
                }
                pb.Properties.Add(pi);
            }
            // Width and shape items appear only for Node and Crossing, since connected objects and
            // terrain points are drawn as vertical marks.
            if (m_type != eNodeType.Terrain && m_type != eNodeType.ConnectedObject)
            {
                pi = new sellaTiaPropertyItem("m_width", string.Empty, string.Empty, category, m_width, false);
                pi.CustomTypeConverter = new System.ComponentModel.SingleConverter();
                pi.Position = pb.Properties.Count + 1;
                switch (m_type)
                {
                    case eNodeType.Node: pi.DisplayName = "Width"; pi.Description = "The width of node [m]"; break;
                    case eNodeType.Crossing: pi.DisplayName = "Width"; pi.Description = "Width of crossing object profile [m]"; break;
                    default: break;
                }
                pb.Properties.Add(pi);
            }
            if (m_type != eNodeType.Terrain && m_type != eNodeType.ConnectedObject)
            {
                pi = new sellaTiaPropertyItem("m_shape", string.Empty, string.Empty, category, m_shape, false);
                pi.Position = pb.Properties.Count + 1;
                pi.Datasource = Enum.GetValues(typeof(eShape));
                pi.CustomTypeConverter = new EnumStringConverter();
                switch (m_type)
                {
                    case eNodeType.Node: pi.DisplayName = "Shape"; pi.Description = "Horizontal shape of node"; break;
                    case eNodeType.Crossing: pi.DisplayName = "Shape"; pi.Description = "Shape of crossing object profile"; break;
                    default: break;
                }
                pb.Properties.Add(pi);
            }
            if (m_type == eNodeType.ConnectedObject)
            {
                pi = new sellaTiaPropertyItem("m_object_type", "Object type", "Connected object type", category, m_object_type, false);
                pi.Position = pb.Properties.Count + 1;
                pi.Datasource = Enum.GetValues(typeof(eConnectedObjectType));
                pi.CustomTypeConverter = new EnumStringConverter();
                pb.Properties.Add(pi);
            }
            if (m_type == eNodeType.ConnectedObject)
            {
                pi = new sellaTiaPropertyItem("m_is_from_right_side", "Object direction", "Object connected from right side", category, m_is_from_right_side, false);
                pi.CustomTypeConverter = new System.ComponentModel.BooleanConverter();
                pi.Position = pb.Properties.Count + 1;
                pb.Properties.Add(pi);
            }
            // -- Works only for normal nodes
            if (m_type == eNodeType.Node && m_data_values != null)
            {
                // Table data items are added only for plain nodes, even though connected objects
                // also get a data dictionary.
                category = "Table data";
                foreach (KeyValuePair<string, cPairOfInOutValuesF> kvp in m_data_values)
                {
                    // Every data key must also exist in the definition passed here, or the indexer
                    // throws; the pair object itself is the item value, so its In and Out arrive
                    // as child items in UpdateProperty.
                    pi = new sellaTiaPropertyItem(kvp.Key, Def_NodeData[kvp.Key].DisplayName, Def_NodeData[kvp.Key].Description, category, kvp.Value, false);
                    pi.CustomTypeConverter = new PairOfInOutValuesFTypeConverter();
                    pi.Position = pb.Properties.Count + 1;
                    pb.Properties.Add(pi);
                }
            }
            category = "Longitudinal profile specific";
            // Stationing is listed with its own category, after all other items.
            pi = new sellaTiaPropertyItem("m_stationing", "Stationing", "Horizontal distance from the first node [m]", category, m_stationing, true);
            pi.Position = pb.Properties.Count + 1;
            pb.Properties.Add(pi);
        }

        /* Update node when the property box is changed*/

        public void UpdateProperty(PropertyValueChangedEventArgs e)
        {
            // Values that fail to parse leave the node unchanged, because each branch assigns only
            // on a successful parse.
            float new_value = 0.0f;
            bool new_value_bool = true;
            // The changed item's descriptor name is one of the item names set in FillPropertyBag,
            // or In or Out for a table pair.
            string n = e.ChangedItem.PropertyDescriptor.Name;
            switch (n)
            {
                case "m_description":
                    {
                        m_description = e.ChangedItem.Value.ToString();
                    }
                    break;
                case "m_xyz.z":
                    {
                        if (float.TryParse(e.ChangedItem.Value.ToString(), out new_value))
                        {
                            // Z, depth and width go through their property setters, so the outline
                            // is rebuilt and, for Z and depth, listeners are notified.
                            this.Z = new_value;
                        }
                    }
                    break;
                case "m_depth":
                    {
                        if (float.TryParse(e.ChangedItem.Value.ToString(), out new_value))
                        {
                            this.DepthOrHeight = new_value;
                        }
                    }
                    break;
                case "m_width":
                    {
                        if (float.TryParse(e.ChangedItem.Value.ToString(), out new_value))
                        {
                            this.Width = new_value;
                        }
                    }
                    break;
                case "m_shape":
                    {
                        // The shape is written straight to the field, so the Shape setter's width
                        // clearing and outline rebuild are not run by this branch.
                        switch (e.ChangedItem.Value.ToString())
                        {
                            case "Circle": m_shape = eShape.Circle; break;
                            case "Egg": m_shape = eShape.Egg; break;
                            case "Rectangle": m_shape = eShape.Rectangle; break;
                            case "Line": m_shape = eShape.CrossSection; break; // -- due to backward compatibility
                            default: break;
                        }
                    }
                    break;
                case "m_object_type":
                    {
                        // Unrecognised names leave the object type unchanged, and as with shape,
                        // no outline rebuild follows.
                        switch (e.ChangedItem.Value.ToString())
                        {
                            case "ElevationDirectionalBreakpoint":
                                {
                                    m_object_type = eConnectedObjectType.ElevationDirectionalBreakpoint;
                                }
                                break;
                            case "HouseConnection":
                                {
                                    m_object_type = eConnectedObjectType.HouseConnection;
                                }
                                break;
                            default: break;
                        }
                    }
                    break;
                case "m_is_from_right_side":
                    {
                        if (bool.TryParse(e.ChangedItem.Value.ToString(), out new_value_bool))
                        {
                            m_is_from_right_side = new_value_bool;
                        }
                    }
                    break;
                default:
                    {
                        // Any other name is a table pair edit: the parent item's name is the data
                        // key and the child's name says whether In or Out changed; the edited pair
                        // is then stored back under the same key.
                        if (float.TryParse(e.ChangedItem.Value.ToString(), out new_value))
                        {
                            cPairOfInOutValuesF pair = this.DataValue(e.ChangedItem.Parent.PropertyDescriptor.Name);
                            if (string.Equals(e.ChangedItem.PropertyDescriptor.Name, "In")) { pair.In = new_value; }
                            else if (string.Equals(e.ChangedItem.PropertyDescriptor.Name, "Out")) { pair.Out = new_value; }
                            new_value_bool = this.DataValue(e.ChangedItem.Parent.PropertyDescriptor.Name, pair);
                        }
                    }
                    break;
            }            
        }

        /* Asks (fully) assigned crossing for data export */

        internal bool IsFullyAssignedCrossing()
        {
            bool ret_val = false;
            // A crossing counts only with nonzero height and width. A NaN width passes this test,
            // because NaN compares unequal to zero.
            if (this.m_type == eNodeType.Crossing && this.m_depth != 0.0f && this.m_width != 0.0f)
            {
                // The crossing must sit at an elevation different from the terrain computed for
                // it; a crossing lying exactly on that terrain is not reported.
                float terrain = sellaTiaLPMain.GetNodeTerrain(this, m_list_of_connected_links);
                if (this.m_xyz.z != terrain)
                {
                    ret_val = true;
                }
            }
            return ret_val;
        }

        /* Asks (is there) any connected link on a node */

        internal bool IsNodeWithHouseConnection()
        {
            bool ret_val = false;
            // Only plain nodes are checked, and the first connected link of house-connection type
            // ends the search.
            if (this.m_type == eNodeType.Node && this.m_list_of_connected_links != null)
            {
                int i, e;
                e = this.m_list_of_connected_links.Count;
                for (i = 0; i < e; i++)
                {
                    if (this.m_list_of_connected_links[i].Type == eLinkType.HouseConnection)
                    {
                        ret_val = true; break;
                    }
                }
            }
            return ret_val;
        }

        private void ReadCrossSection()
        {
            // When several points carry the same marker type the last one wins. A marker at index
            // 0 is treated as missing by the repair tests below, since they check for values under
            // 1.
            int ptc = m_cross_section.Count;
            int right_bank = -1, left_bank = -1, river_bed = -1;
            for (int i = 0; i < ptc; i++)
            {
                if (m_cross_section[i].type == 1) { right_bank = i; }
                else if (m_cross_section[i].type == 2) { river_bed = i; }
                else if (m_cross_section[i].type == 3) { left_bank = i; }
            }
            // -- fix crossection if necessary
            if (river_bed < 1)
            {
                // Bed repair starts from point 0 and moves to each strictly lower point, so a
                // section whose point 0 is its lowest (a flat one too) keeps its bed there.
                river_bed = 0;
                float z_level = m_cross_section[0].xyz.z;
                for (int i = 0; i < ptc; i++)
                {
                    if (m_cross_section[i].xyz.z < z_level) { z_level = m_cross_section[i].xyz.z; river_bed = i; }
                }
            }
            // Right-bank repair takes the highest point before the bed, starting from point 0. For
            // z values 5, 3, 1, 2, 6 without markers, the bed is index 2 and the bank stays at
            // index 0 with elevation 5.
            if (right_bank < 1)
            {
                right_bank = 0;
                m_left_bank = m_cross_section[right_bank].xyz.z;
                for (int i = 0; i < river_bed; i++)
                {
                    if (m_left_bank < m_cross_section[i].xyz.z) { m_left_bank = m_cross_section[i].xyz.z; right_bank = i; }
                }
            }
            if (left_bank < 1)
            {
                // Left-bank repair starts just after the bed, clamped to the last point, and moves
                // to each strictly higher point. In the same example it starts at index 3 (z 2)
                // and ends at index 4 (z 6).
                left_bank = Math.Min(river_bed + 1, ptc - 1);
                m_right_bank = m_cross_section[left_bank].xyz.z;
                for (int i = river_bed + 1; i < ptc; i++)
                {
                    if (m_right_bank < m_cross_section[i].xyz.z) { m_right_bank = m_cross_section[i].xyz.z; left_bank = i; }
                }
            }
            // All types are reset so that each marker appears at most once after this pass, even
            // if the input had several points of the same type; where a bank falls on the bed, the
            // bed's marker is kept.
            for (int i = 0; i < ptc; i++)
            {
                m_cross_section[i].type = 0;
            }
            m_cross_section[right_bank].type = 1;
            // The point marked type 1 supplies m_left_bank and the point marked type 3 supplies
            // m_right_bank; in the example they become 5 and 6 and the markers read 1, 0, 2, 0, 3.
            m_left_bank = m_cross_section[right_bank].xyz.z;
            m_cross_section[left_bank].type = 3;
            m_cross_section[river_bed].type = 2;
            m_right_bank = m_cross_section[left_bank].xyz.z;
            m_width = float.NaN;
            m_shape = eShape.CrossSection;
            // Depth becomes terrain minus bed elevation, e.g. 300 - 1 = 299. Because the
            // cross-section is set, the setter keeps the bank values and only rebuilds the outline
            // and notifies listeners.
            this.DepthOrHeight = this.Z - m_cross_section[river_bed].xyz.z;
            this.RecomputeInnerRegion();
        }

        internal void RecomputeInnerRegion()
        {
            m_region.Clear();
            // An unplaced node gets an empty outline whatever its type.
            if (!float.IsNaN(this.m_stationing))
            {
                if (this.m_type == eNodeType.Node)
                {
                    if (this.m_shape == eShape.CrossSection)
                    {
                        // Cross-section nodes give eight vertical points at the stationing: bank,
                        // terrain twice, the other bank, then the bottom four times. The shaped
                        // branch below also gives eight points.
                        this.m_width = float.NaN;
                        m_region.Add(new PointF(m_stationing, m_left_bank));
                        m_region.Add(new PointF(m_stationing, m_xyz.z));
                        m_region.Add(new PointF(m_stationing, m_xyz.z));
                        m_region.Add(new PointF(m_stationing, m_right_bank));
                        m_region.Add(new PointF(m_stationing, m_xyz.z - m_depth));
                        m_region.Add(new PointF(m_stationing, m_xyz.z - m_depth));
                        m_region.Add(new PointF(m_stationing, m_xyz.z - m_depth));
                        m_region.Add(new PointF(m_stationing, m_xyz.z - m_depth));
                    }
                    else
                    {
                        // Shaped nodes outline a box around the stationing. With stationing 50,
                        // width 1, depth 2, z 300 and no links, the points are (49.5,299),
                        // (49.5,300), (50.5,300), (50.5,299) twice, (50.5,298), (49.5,298),
                        // (49.5,299).
                        float half_width = this.m_width / 2.0f;
                        float half_height = this.m_depth / 2.0f;
                        // The out link's crown at its start marks the left side, while with no
                        // link the midpoint z minus half the depth stands in.
                        if (this.m_out_link != null)
                        {
                            m_region.Add(new PointF(m_stationing - half_width, m_xyz.z - m_out_link.StartDepth + m_out_link.DuctHeight));
                        }
                        else
                        {
                            m_region.Add(new PointF(m_stationing - half_width, m_xyz.z - half_height));
                        }
                        m_region.Add(new PointF(m_stationing - half_width, m_xyz.z));
                        m_region.Add(new PointF(m_stationing + half_width, m_xyz.z));
                        // The in link adds crown and invert on the right side; without it the
                        // midpoint is added twice, so the point count stays the same.
                        if (m_in_link != null)
                        {
                            m_region.Add(new PointF(m_stationing + half_width, m_xyz.z - m_in_link.EndDepth + m_in_link.DuctHeight));
                            m_region.Add(new PointF(m_stationing + half_width, m_xyz.z - m_in_link.EndDepth));
                        }
                        else
                        {
                            m_region.Add(new PointF(m_stationing + half_width, m_xyz.z - half_height));
                            m_region.Add(new PointF(m_stationing + half_width, m_xyz.z - half_height));
                        }
                        m_region.Add(new PointF(m_stationing + half_width, m_xyz.z - this.m_depth));
                        m_region.Add(new PointF(m_stationing - half_width, m_xyz.z - this.m_depth));
                        if (m_out_link != null)
                        {
                            m_region.Add(new PointF(m_stationing - half_width, m_xyz.z - m_out_link.StartDepth));
                        }
                        else
                        {
                            m_region.Add(new PointF(m_stationing - half_width, m_xyz.z - half_height));
                        }
                    }
                }
                else if (this.m_type == eNodeType.Terrain)
                {
                    // Terrain points are four copies of the terrain point, giving a zero-size
                    // outline with the same point count as other vertical marks.
                    m_region.Add(new PointF(m_stationing, this.m_xyz.z));
                    m_region.Add(new PointF(m_stationing, this.m_xyz.z));
                    m_region.Add(new PointF(m_stationing, this.m_xyz.z));
                    m_region.Add(new PointF(m_stationing, this.m_xyz.z));
                }
                else if (this.m_type == eNodeType.ConnectedObject)
                {
                    // Connected objects are a vertical line from bottom to terrain with the link
                    // invert and crown between. A house-connection object with links but none of
                    // house-connection type gets only the bottom and the terrain point.
                    m_region.Add(new PointF(m_stationing, this.m_xyz.z - this.m_depth));
                    if (this.m_object_type == eConnectedObjectType.HouseConnection && this.m_list_of_connected_links != null)
                    {
                        int i, e;
                        e = m_list_of_connected_links.Count;
                        for (i = 0; i < e; i++)
                        {
                            if (m_list_of_connected_links[i].Type == eLinkType.HouseConnection)
                            {
                                m_region.Add(new PointF(m_stationing, m_xyz.z - m_list_of_connected_links[i].EndDepth));
                                m_region.Add(new PointF(m_stationing, m_xyz.z - m_list_of_connected_links[i].EndDepth + m_list_of_connected_links[i].DuctHeight));
                                break;
                            }
                        }
                    }
                    else if (this.m_in_link != null)
                    {
                        m_region.Add(new PointF(m_stationing, this.m_xyz.z - m_in_link.EndDepth));
                        m_region.Add(new PointF(m_stationing, this.m_xyz.z - m_in_link.EndDepth + m_in_link.DuctHeight));
                    }
                    else
                    {
                        m_region.Add(new PointF(m_stationing, this.m_xyz.z - m_depth));
                        m_region.Add(new PointF(m_stationing, this.m_xyz.z - m_depth));
                    }
                    m_region.Add(new PointF(m_stationing, this.m_xyz.z));
                }
                else if (this.m_type == eNodeType.Crossing)
                {
                    // Crossings are a closed rectangle from z up to z plus height, with the first
                    // point repeated at the end, e.g. width 2 at stationing 50 spans 49 to 51.
                    float half_width = this.m_width / 2.0f;
                    m_region.Add(new PointF(m_stationing - half_width, this.m_xyz.z + this.m_depth));
                    m_region.Add(new PointF(m_stationing + half_width, this.m_xyz.z + this.m_depth));
                    m_region.Add(new PointF(m_stationing + half_width, this.m_xyz.z));
                    m_region.Add(new PointF(m_stationing - half_width, this.m_xyz.z));
                    m_region.Add(new PointF(m_stationing - half_width, this.m_xyz.z + this.m_depth));
                }
                else if (this.m_type == eNodeType.ElevationDirectionalBreakpoint)
                {
                    // Breakpoints use a zero half width, so all four points lie on one vertical
                    // line from bottom to terrain.
                    float half_width = 0.0f;
                    m_region.Add(new PointF(m_stationing - half_width, this.m_xyz.z - m_depth));
                    m_region.Add(new PointF(m_stationing + half_width, this.m_xyz.z));
                    m_region.Add(new PointF(m_stationing + half_width, this.m_xyz.z));
                    m_region.Add(new PointF(m_stationing - half_width, this.m_xyz.z - m_depth));
                }
            }
        }

        private void NotifyPropertyValueChanged(string property_name, object property_value)
        {
            // Without subscribers nothing is raised; each notification carries the node name,
            // property key, new value and parent table.
            if (PropertyValueChanged != null)
            {
                this.PropertyValueChanged(this.m_name, property_name, property_value, this.m_parent_table);
            }
        }

        private void PresetSubTypeByTypeAndFormat()
        {
            // Plain nodes take their default sub type from the global format, and every format
            // other than water supply or river falls to the sewer manhole.
            switch (this.m_type)
            {
                default: break;
                case eNodeType.Node:
                    {
                        if (sellaTiaLPMain.FormatType == enumFormatType.WaterSupply)
                        {
                            m_sub_type = eNodeSubType.FittingChamber;
                        }
                        else if (sellaTiaLPMain.FormatType == enumFormatType.River)
                        {
                            m_sub_type = eNodeSubType.CrossSection;
                        }
                        else
                        {
                            m_sub_type = eNodeSubType.SewerManhole;
                        }
                    }
                    break;
                case eNodeType.Terrain: m_sub_type = eNodeSubType.Terrain; break;
                case eNodeType.ConnectedObject: { m_sub_type = eNodeSubType.HouseConnection; } break;
                case eNodeType.Crossing: m_sub_type = eNodeSubType.UndergroundCrossing; break;
                case eNodeType.ElevationDirectionalBreakpoint: m_sub_type = eNodeSubType.ElevationDirectionalBreakpoint; break;
            }
        }

        private void CheckAndSetSubTypeByTypeAndFormat(eNodeSubType sub_type)
        {          
            // Each type owns a block of one hundred sub-type values starting at one hundred times
            // its number, e.g. a type numbered 2 accepts 200 through 299; anything outside the
            // block is ignored.
            int max = 100 * ((int)m_type);
            int st = (int)sub_type;
            if (max - 1 < st && st < max + 100)
            {
                if (this.m_type == eNodeType.Node)
                {
                    // Node sub-types are further split by format: below 20 for sewer, 20 to 49 for
                    // water supply, 50 and up for river; a format not yet defined accepts the whole
                    // range.
                    if (sellaTiaLPMain.FormatType == enumFormatType.NotDefined)
                    {
                        m_sub_type = sub_type;
                    }
                    else if (sellaTiaLPMain.FormatType == enumFormatType.SewerGravity || sellaTiaLPMain.FormatType == enumFormatType.SewerDelivery)
                    {
                        if (st < 20)
                        {
                            m_sub_type = sub_type;
                        }
                    }
                    else if (sellaTiaLPMain.FormatType == enumFormatType.WaterSupply)
                    {
                        if (19 < st && st < 50)
                        {
                            m_sub_type = sub_type;
                        }
                    }
                    else if (sellaTiaLPMain.FormatType == enumFormatType.River)
                    {
                        if (49 < st)
                        {
                            m_sub_type = sub_type;
                        }
                    }
                }
            }
        }
    }
}
