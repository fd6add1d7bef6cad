/*
 * Holds settings and data classes for drawing a longitudinal profile: label and axis options, 3D
 * and cross-section points, data and table descriptors, and a collector for area-table values.
 * Most types are field bags or property wrappers whose defaults come from their constructors.
 * cAreaTableData is the one with logic. It gathers points with a stationing and a text value each,
 * drops near-duplicate points, recomputes stationing by projecting points onto a polyline, and
 * sorts its parallel lists together. It relies on static geometry helpers on sellaTiaLPMain. Its
 * lists are created on the first add, so ListOfStationing and ListOfValues return null until then.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using WeifenLuo.WinFormsUI.Docking;

namespace sellaTia.LongProfile
{
  #region Main tools

  // direct text on the node
  class cDirectLabel
  {
    public bool Show;
    public string TableName;
    public bool IsHorizontal;
    /// <summary>
    /// The label owns this StringFormat and disposes it in the finalizer, including one passed into
    /// the constructor, so a passed-in format should not be shared with other labels.
    /// </summary>
    public StringFormat Format;
    /// <summary>
    /// Point is a value type, so Shift.X and Shift.Y can be assigned in place on the field; both
    /// are already zero by default.
    /// </summary>
    public Point Shift;

    public cDirectLabel()
    {
      Show = false;
      TableName = string.Empty;
      IsHorizontal = false;

      Format = new StringFormat();
      Format.Alignment = StringAlignment.Near;
      Format.LineAlignment = StringAlignment.Near;

      Shift.X = 0;
      Shift.Y = 0;
    }

    /// <summary>
    /// A null text_format gets a new format aligned Near on both axes, the same as the
    /// parameterless constructor.
    /// </summary>
    public cDirectLabel(bool show_label, string table_name = "", bool is_horizontal = false, StringFormat text_format = null)
    {
      Show = show_label;
      TableName = table_name;
      IsHorizontal = is_horizontal;

      if (text_format == null)
      {
        Format = new StringFormat();
        Format.Alignment = StringAlignment.Near;
        Format.LineAlignment = StringAlignment.Near;
      }
      else
      {
        Format = text_format;
      }

      Shift.X = 0;
      Shift.Y = 0;
    }

    /// <summary>
    /// Runs only when the garbage collector finalizes the label, so the StringFormat is released at
    /// an unpredictable time rather than when the label goes out of use.
    /// </summary>
    ~cDirectLabel()
    {
      Format.Dispose();
      Format = null;
    }
  }

  class cElevationLabel
  {
    public bool Show;
    public bool ShowForTerrain;
    public eElevationLabel Style;
    public string Format;
    public bool FromBelow;
    public bool ToLeft;

    /// <summary>
    /// ShowForTerrain is not set here and keeps its default of false, the same value the other
    /// constructor sets explicitly.
    /// </summary>
    public cElevationLabel()
    {
      Show = true;
      Style = eElevationLabel.SpotHeight;
      // The default "{0}" has the shape of a composite format string with a single placeholder.
      Format = "{0}";
      FromBelow = true;
      ToLeft = false;
    }

    public cElevationLabel(bool show_label, eElevationLabel label_style, string label_format)
    {
      Show = show_label;
      ShowForTerrain = false;
      Style = label_style;
      Format = label_format;
      FromBelow = true;
      ToLeft = false;
    }
  }

  class cNodeConnectedLink
  {
    public bool Show;
    public bool ShowElevationLabel;
    public eConnectedObjectStyle Style;
    public cDirectLabel DirectLabel;

    /// <summary>
    /// The direct label built here uses the parameterless constructor, so it starts with Show false
    /// even though the link itself is shown.
    /// </summary>
    public cNodeConnectedLink()
    {
      Show = true;
      ShowElevationLabel = true;
      Style = eConnectedObjectStyle.None;
      DirectLabel = new cDirectLabel();
    }

    /// <summary>
    /// Clearing the reference does not dispose the label's StringFormat; the label's own finalizer
    /// does that.
    /// </summary>
    ~cNodeConnectedLink()
    {
      DirectLabel = null;
    }
  }

  class cNodeTypeAxis
  {
    public bool Show;

    public eAxisPosition Bottom;
    public string BottomTableName;

    public eAxisPosition Top;
    public string TopTableName;

    public int AddDistance;
    public DashStyle DashStyle;

    /// <summary>
    /// Defaults draw a dotted axis from Grid at the bottom to Z at the top, with no table names and
    /// no extra distance.
    /// </summary>
    public cNodeTypeAxis()
    {
      Show = true;
      Bottom = eAxisPosition.Grid;
      BottomTableName = string.Empty;
      Top = eAxisPosition.Z;
      TopTableName = string.Empty;
      AddDistance = 0;
      DashStyle = DashStyle.Dot;
    }

    public cNodeTypeAxis(bool show_axis, eAxisPosition axis_bottom, string bottom_table, eAxisPosition axis_top, string top_table, int add_distance, DashStyle dash_style)
    {
      Show = show_axis;
      Bottom = axis_bottom;
      BottomTableName = bottom_table;
      Top = axis_top;
      TopTableName = top_table;
      AddDistance = add_distance;
      DashStyle = dash_style;
    }
  }
  #endregion


  #region General data on geometry

  public class cPoint3D
  {
    /// <summary>
    /// Plan coordinates are double and the elevation is float, so z has less precision than x and
    /// y.
    /// </summary>
    public double x, y;
    public float z;

    public cPoint3D()
    {
      x = 0.0;
      y = 0.0;
      z = 0.0f;
    }

    public cPoint3D(double coor_x, double coor_y, float coor_z)
    {
      x = coor_x;
      y = coor_y;
      z = coor_z;
    }
  }

  /// <summary>
  /// A float pair with In and Out values plus a drawing flag; both constructors start the flag at
  /// false.
  /// </summary>
  class cPairOfInOutValuesF
  {
    private float m_in;
    private float m_out;
    private bool m_is_used_for_drawing;

    public cPairOfInOutValuesF()
    {
      m_in = 0.0f;
      m_out = 0.0f;
      m_is_used_for_drawing = false;
    }

    public cPairOfInOutValuesF(float in_value, float out_value)
    {
      m_in = in_value;
      m_out = out_value;
      m_is_used_for_drawing = false;
    }

    public float In
    {
      get
      {
        return m_in;
      }
      set
      {
        m_in = value;
      }
    }

    public float Out
    {
      get
      {
        return m_out;
      }
      set
      {
        m_out = value;
      }
    }

    public bool IsUsedForDrawing
    {
      get
      {
        return m_is_used_for_drawing;
      }
      set
      {
        m_is_used_for_drawing = value;
      }
    }
  }

  public class cCrossSectionPoint
  {
    public cPoint3D xyz;
    public float chainage;
    public float roughness;
    public int type;

    public cCrossSectionPoint()
    {
      xyz = new cPoint3D();
      chainage = 0.0f;
      // The int literal 0 converts to float 0.0.
      roughness = 0;
      type = 0;
    }

    /// <summary>
    /// Only a positive point_type is kept; zero, negative values and the default of -1 all become
    /// 0, matching the parameterless constructor. For example, -1 gives type 0 and 3 gives type 3.
    /// </summary>
    public cCrossSectionPoint(double coord_x, double coord_y, float coord_z, float point_chainage, float point_roughness = 0, int point_type = -1)
    {
      xyz = new cPoint3D(coord_x, coord_y, coord_z);
      chainage = point_chainage;
      roughness = point_roughness;

      if (point_type > 0)
      {
        type = point_type;
      }
      else
      {
        type = 0;
      }
    }
  }
  #endregion


  #region Data and table classes

  class cData
  {
    private string m_key;
    private string m_display_name;
    private string m_description;
    private TypeCode m_data_type;

    private string m_key_in;
    private string m_key_out;

    public cData()
    {
      // Each constructor calls BaseConstructor first, so no string field is ever left null. The
      // overloads then overwrite only the key and type they receive.
      BaseConstructor();
    }

    public cData(string name)
    {
      BaseConstructor();
      m_key = name;
    }

    public cData(string name, TypeCode data_type)
    {
      BaseConstructor();
      m_key = name;
      m_data_type = data_type;
    }

    private void BaseConstructor()
    {
      m_key = string.Empty;
      m_display_name = string.Empty;
      m_description = string.Empty;
      // With no type given, the data type defaults to TypeCode.Single.
      m_data_type = TypeCode.Single;

      m_key_in = string.Empty;
      m_key_out = string.Empty;
    }

    public string Name
    {
      get
      {
        return m_key;
      }
      set
      {
        m_key = value;
      }
    }

    public string DisplayName
    {
      get
      {
        return m_display_name;
      }
      set
      {
        m_display_name = value;
      }
    }

    public string Description
    {
      get
      {
        return m_description;
      }
      set
      {
        m_description = value;
      }
    }

    public TypeCode DataType
    {
      get
      {
        return m_data_type;
      }
      set
      {
        m_data_type = value;
      }
    }

    public string NameIn
    {
      get
      {
        return m_key_in;
      }
      set
      {
        m_key_in = value;
      }
    }

    public string NameOut
    {
      get
      {
        return m_key_out;
      }
      set
      {
        m_key_out = value;
      }
    }
  }

  class cTable
  {
    private int m_position;
    private int m_height;
    private bool m_text_horizontal;
    private StringAlignment m_text_alignment;
    private StringAlignment m_text_line_alignment;
    private bool m_draw_boundary;
    private bool m_caption_inside;
    private bool m_part_of_long_section;
    private Color m_color;
    private Pen m_pen;

    private string m_key;
    private string m_name;
    private string m_format;
    private string m_formula;
    private List<string> m_attribute_keys;
    private List<int> m_types;
    private string m_empty_text;
    private bool m_show;
    private bool m_show_dynamic;

    private float m_max_value;
    private float m_min_value;

    private eTableGraphic m_graphic_style;
    private bool m_is_area_style;
    private bool m_is_length_summary;

    public cTable(string name)
    {
      // Both constructors set the same layout defaults, a position of -100 and a height of 50.
      // They differ only in display name and format: the one-argument form uses the key as the
      // display name and leaves the format empty.
      m_position = -100;
      m_height = 50;
      m_text_horizontal = true;
      m_text_alignment = StringAlignment.Center;
      m_text_line_alignment = StringAlignment.Near;
      m_draw_boundary = false;
      m_caption_inside = false;
      m_part_of_long_section = false;
      m_color = Color.Black;
      m_pen = null;

      m_key = name;
      m_name = name;
      m_format = string.Empty;
      m_formula = string.Empty;
      // AttributeKeys and Types start as null rather than empty lists, so readers must check for
      // null before iterating.
      m_attribute_keys = null;
      m_types = null;
      m_empty_text = "#";
      m_show = true;
      m_show_dynamic = false;

      // The bounds start at the float extremes, so no range limit applies until MaxValue or
      // MinValue is set.
      m_max_value = float.MaxValue;
      m_min_value = float.MinValue;

      m_graphic_style = eTableGraphic.None;
      m_is_area_style = false;
      m_is_length_summary = false;
    }

    public cTable(string name, string display_name, string display_format)
    {
      m_position = -100;
      m_height = 50;
      m_text_horizontal = true;
      m_text_alignment = StringAlignment.Center;
      m_text_line_alignment = StringAlignment.Near;
      m_draw_boundary = false;
      m_caption_inside = false;
      m_part_of_long_section = false;
      m_color = Color.Black;
      m_pen = null;

      m_key = name;
      m_name = display_name;
      m_format = display_format;
      m_formula = string.Empty;
      m_attribute_keys = null;
      m_types = null;
      m_empty_text = "#";
      m_show = true;
      m_show_dynamic = false;

      m_max_value = float.MaxValue;
      m_min_value = float.MinValue;

      m_graphic_style = eTableGraphic.None;
      m_is_area_style = false;
      m_is_length_summary = false;
    }

    // properties for viewing
    public int DisplayPosition
    {
      get
      {
        return m_position;
      }
      set
      {
        m_position = value;
      }
    }

    public int DisplayHeight
    {
      get
      {
        return m_height;
      }
      set
      {
        m_height = value;
      }
    }

    public bool TextIsHorizontal
    {
      get
      {
        return m_text_horizontal;
      }
      set
      {
        m_text_horizontal = value;
      }
    }

    public StringAlignment TextAlignment
    {
      get
      {
        return m_text_alignment;
      }
      set
      {
        m_text_alignment = value;
      }
    }

    public StringAlignment TextLineAlignment
    {
      get
      {
        return m_text_line_alignment;
      }
      set
      {
        m_text_line_alignment = value;
      }
    }

    public bool DrawBoundary
    {
      get
      {
        return m_draw_boundary;
      }
      set
      {
        m_draw_boundary = value;
      }
    }

    public bool CaptionIsInside
    {
      get
      {
        return m_caption_inside;
      }
      set
      {
        m_caption_inside = value;
      }
    }

    public bool IsPartOfLongitudinalSection
    {
      get
      {
        return m_part_of_long_section;
      }
      set
      {
        m_part_of_long_section = value;
      }
    }

    public Color DisplayColor
    {
      get
      {
        return m_color;
      }
      set
      {
        m_color = value;
      }
    }

    public Pen DrawPen
    {
      get
      {
        return m_pen;
      }
      set
      {
        m_pen = value;
      }
    }

    // properties for content
    public string Name
    {
      // Name exposes the key given at construction and has no setter, so a table's key cannot
      // change; DisplayName is the editable label.
      get
      {
        return m_key;
      }
    }

    public string DisplayName
    {
      get
      {
        return m_name;
      }
      set
      {
        m_name = value;
      }
    }

    public string DisplayFormat
    {
      get
      {
        return m_format;
      }
      set
      {
        m_format = value;
      }
    }

    public string ValueFormula
    {
      get
      {
        return m_formula;
      }
      set
      {
        m_formula = value;
      }
    }

    public string EmptyText
    {
      get
      {
        return m_empty_text;
      }
      set
      {
        m_empty_text = value;
      }
    }

    public List<string> AttributeKeys
    {
      get
      {
        return m_attribute_keys;
      }
      set
      {
        m_attribute_keys = value;
      }
    }

    public List<int> Types
    {
      get
      {
        return m_types;
      }
      set
      {
        m_types = value;
      }
    }

    public bool Show
    {
      get
      {
        return m_show;
      }
      set
      {
        m_show = value;
      }
    }

    public bool ShowDynamic
    {
      get
      {
        return m_show_dynamic;
      }
      set
      {
        m_show_dynamic = value;
      }
    }

    /// <summary>
    /// Derived only from whether DrawPen is set, independent of ShowDynamic. Assigning a pen makes
    /// the table dynamic, and setting it back to null makes it static again.
    /// </summary>
    public bool IsDynamic
    {
      get
      {
        return m_pen != null;
      }
    }

    public float MaxValue
    {
      get
      {
        return m_max_value;
      }
      set
      {
        m_max_value = value;
      }
    }

    public float MinValue
    {
      get
      {
        return m_min_value;
      }
      set
      {
        m_min_value = value;
      }
    }

    public eTableGraphic GraphicStyle
    {
      get
      {
        return m_graphic_style;
      }
      set
      {
        m_graphic_style = value;
      }
    }

    public bool IsAreaStyle
    {
      get
      {
        return m_is_area_style;
      }
      set
      {
        m_is_area_style = value;
      }
    }

    public bool IsLengthSummary
    {
      get
      {
        return m_is_length_summary;
      }
      set
      {
        m_is_length_summary = value;
      }
    }
  }

  /// <summary>
  /// Keeps three parallel lists: index i in the points, stationings and values lists always
  /// describes the same entry, and every method here adds, reorders or clears all three together.
  /// </summary>
  class cAreaTableData
  {
    private List<cPoint3D> m_list_of_points;
    private List<float> m_list_of_stationings;
    private List<string> m_list_of_values;

    public List<float> ListOfStationing
    {
      get
      {
        return m_list_of_stationings;
      }
    }

    public List<string> ListOfValues
    {
      get
      {
        return m_list_of_values;
      }
    }

    /// <summary>
    /// Creates all three lists on the first call. It then scans every stored point and rejects the
    /// new entry if sellaTiaLPMain.PointToPointDistance reports less than 0.01 to any of them. A
    /// rejected point also discards its stationing and value, so the first value stored at a
    /// location wins. Each add is a linear scan over the stored points.
    /// </summary>
    public void PointStationingValue_AddToList(cPoint3D point, float stationing, string value)
    {
      if (m_list_of_points == null)
      {
        m_list_of_points = new List<cPoint3D>();
        m_list_of_stationings = new List<float>();
        m_list_of_values = new List<string>();
      }

      bool add = true;
      if (m_list_of_points.Count > 0)
      {
        for (int i = 0, ie = m_list_of_points.Count; i < ie; i++)
        {
          if (sellaTiaLPMain.PointToPointDistance(point, m_list_of_points[i]) < 0.01)
          {
            add = false;
            break;
          }
        }
      }

      if (add)
      {
        // A new cPoint3D is stored, so later changes to the caller's point object do not alter the
        // list.
        m_list_of_points.Add(new cPoint3D(point.x, point.y, point.z));
        m_list_of_stationings.Add(stationing);
        m_list_of_values.Add(value);
      }
    }

    /// <summary>
    /// Replaces every stored stationing with start_stationing plus the offset that
    /// PointToPolylineDistance fills for that point, then re-sorts. When reversed, the offset is
    /// measured back from the polyline's total length. For example, with start 100, length 50 and
    /// offset 10, the forward result is 110 and the reversed result is 140. Returns false when
    /// nothing has been added, otherwise the result of the sort.
    /// </summary>
    public bool RecomputeStationingFromStart(float start_stationing, List<cPoint3D> vertexes, bool bool_reverse)
    {
      if (m_list_of_points != null && m_list_of_points.Count > 0)
      {
        cPoint3D closest = new cPoint3D();
        double offset = 0.0;

        double total_length = 0.0;

        if (bool_reverse)
        {
          // The total length is only needed to mirror offsets, so it is computed only when
          // reversing.
          total_length = sellaTiaLPMain.LengthOfPolyline(vertexes);
        }

        for (int i = 0, ie = m_list_of_points.Count; i < ie; i++)
        {
          // closest is reused across iterations and not read afterwards; only offset feeds the
          // stationing.
          sellaTiaLPMain.PointToPolylineDistance(vertexes, m_list_of_points[i], ref closest, ref offset);

          if (bool_reverse)
          {
            m_list_of_stationings[i] = (float)(start_stationing + (total_length - offset));
          }
          else
          {
            m_list_of_stationings[i] = (float)(start_stationing + offset);
          }
        }

        return ArrangeDataByStationing();
      }

      return false;
    }

    /// <summary>
    /// Performs an insertion sort into temporary lists. Each entry goes before the first entry
    /// whose stationing is strictly greater, so equal stationings keep their original order. For
    /// example, [5, 2, 5, 1] builds [5], then [2, 5], then [2, 5, 5], then [1, 2, 5, 5], with the
    /// first 5 still ahead of the second. Runs in quadratic time.
    /// </summary>
    private bool ArrangeDataByStationing()
    {
      if (m_list_of_points != null && m_list_of_points.Count > 0)
      {
        // A single entry is already ordered, so it skips the sort but still reports success.
        if (m_list_of_points.Count > 1)
        {
          List<float> list_of_stationings = new List<float>();
          List<cPoint3D> list_of_points = new List<cPoint3D>();
          List<string> list_of_values = new List<string>();

          list_of_stationings.Add(m_list_of_stationings[0]);
          list_of_points.Add(m_list_of_points[0]);
          list_of_values.Add(m_list_of_values[0]);

          bool is_added = false;
          int total_count = m_list_of_stationings.Count;
          int total_added_count = 0;
          for (int i = 1; i < total_count; i++)
          {
            is_added = false;

            // The temporary lists grow on each pass, so their count is re-read before scanning for
            // the insert position.
            total_added_count = list_of_stationings.Count;
            for (int j = 0; j < total_added_count; j++)
            {
              if (m_list_of_stationings[i] < list_of_stationings[j])
              {
                list_of_stationings.Insert(j, m_list_of_stationings[i]);
                list_of_points.Insert(j, m_list_of_points[i]);
                list_of_values.Insert(j, m_list_of_values[i]);

                is_added = true;
                break;
              }
            }

            if (!is_added)
            {
              list_of_stationings.Add(m_list_of_stationings[i]);
              list_of_points.Add(m_list_of_points[i]);
              list_of_values.Add(m_list_of_values[i]);
            }
          }

          // Copies the result back into the existing list objects instead of replacing them.
          // References previously returned by ListOfStationing or ListOfValues stay valid and see
          // the sorted order.
          m_list_of_stationings.Clear();
          m_list_of_stationings.AddRange(list_of_stationings);

          m_list_of_points.Clear();
          m_list_of_points.AddRange(list_of_points);

          m_list_of_values.Clear();
          m_list_of_values.AddRange(list_of_values);
        }

        return true;
      }
      
      // Reports false when no entries have been added yet.
      return false;
    }

    /// <summary>
    /// Leaves all lists null; they are created on the first PointStationingValue_AddToList call.
    /// </summary>
    public cAreaTableData()
    {
    }
  }
  #endregion
}
