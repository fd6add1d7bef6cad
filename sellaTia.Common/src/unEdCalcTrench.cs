/*
 * Computes excavation quantities for pipe and node trenches and maintains the trench pattern
 * tables those figures depend on. A row in trench_patterns, read or written by OBJECTID or by
 * name, names a dataset; the rows of trench_patterns_data for that dataset give, for each maximum
 * pipe width, an added trench width and a bedding depth. RunTrenchesComputation first migrates old
 * column names. For each enabled pipe it then finds both end nodes, derives pipe and trench length
 * and average depth, and gets the cross-section from GetTrenchCalculatedData. Nodes get a box
 * excavation sized from the manhole plus fixed wall and clearance margins. Results are stored one
 * row per feature in trench_pipes and trench_nodes, and an existing row is reused.
 */
using System;
using System.Collections.Generic;
using System.Data;

namespace sellaTia.Common
{
  /// <summary>
  /// All state is the static dimension fields below, which both the pipe and node computations
  /// read; every lookup goes through the shared tables returned by
  /// unEdCommonMain.unEdService.get_Table.
  /// </summary>
  internal static class unEdCalcTrench
  {
    /// <summary>
    /// All dimensions are in metres. TrenchSupportWidth is added once to a pipe trench's bottom
    /// width, and only when the pattern has trench_support set. Wall thickness and wall distance
    /// are subtracted once per pipe end, but added on both sides of a node box.
    /// </summary>
    internal static double TrenchSupportWidth = 0.15;  // m - width of side panel (zapazeni)
    internal static double ManholeWallThickness = 0.12;  // m - thickness of prefab manhole bet.
    internal static double TrenchManholeWallsDistance = 1.0;  // m - minimal distancebeetwen trench and manhole WALLS
    internal static double ManholeBedThickness = 0.2;  // m - thinkness of flooos trench in manhole
    internal static double ManholeTrenchFoundationConcrete = 0.1;  // m - thinkness of trench under manhole C12/15
    internal static double ManholeTrenchBedding = 0.15;  // m - thickness of bedding under flooor 


    /// <summary>
    /// Doubles each single quote so the value can sit inside a quoted DataTable.Select literal,
    /// e.g. a'b becomes a''b; null passes through unchanged.
    /// </summary>
    private static string EscapeFilterValue(string value)
    {
      if (value == null) return value;
      return value.Replace("'", "''");
    }


    #region Trench patterns & pattern random data & pipe & node - get

    #region Trench patterns - get

    /// <summary>
    /// Fills the ref outputs from the pattern row with this OBJECTID and returns true only when
    /// exactly one row matches. With zero or duplicate matches it returns false and leaves every
    /// ref value as the caller passed it.
    /// </summary>
    internal static bool GetTrenchPatternParameters(
      Int32 object_id, ref string name, ref string dataset, ref Single bedding_coef, ref Int32 haunch_angle, ref Single haunch_coef,
      ref Single cover_depth, ref bool trench_support, ref Int32 trench_angle_left, ref Int32 trench_angle_right,
      ref bool base_fret, ref bool drainage)
    {
      bool res = false;

      // Runs the column migration before reading, so bedding_coef already holds the value of any
      // legacy subbase_coef column.
      CheckAndUpdateTrenchStructure();

      DataRow[] drs = unEdCommonMain.unEdService.get_Table("trench_patterns").DataTable.Select(
        string.Format("OBJECTID={0}", object_id));
      if (drs != null && drs.Length == 1)
	    {
        res = GetTrenchPatternParameters_FillFromDataRow(
          drs[0], ref name, ref dataset, ref bedding_coef,
          ref haunch_angle, ref haunch_coef, ref cover_depth, ref trench_support, 
          ref trench_angle_left, ref trench_angle_right, 
	        ref base_fret, ref drainage); 
      }

      return res;
    }

    /// <summary>
    /// Same as the OBJECTID overload but matches on name. It skips the column migration, so it
    /// relies on RunTrenchesComputation or the OBJECTID overload having run it first.
    /// </summary>
    internal static bool GetTrenchPatternParameters(
      string name, ref string dataset, ref Single bedding_coef, ref Int32 haunch_angle, ref Single haunch_coef,
      ref Single cover_depth, ref bool trench_support, ref Int32 trench_angle_left, ref Int32 trench_angle_right,
      ref bool base_fret, ref bool drainage)
    {
      bool res = false;

      DataRow[] drs = unEdCommonMain.unEdService.get_Table("trench_patterns").DataTable.Select(
        string.Format("name='{0}'", EscapeFilterValue(name)));
      if (drs != null && drs.Length == 1)
      {
        res = GetTrenchPatternParameters_FillFromDataRow( 
          drs[0], ref name, ref dataset, ref bedding_coef, 
          ref haunch_angle, ref haunch_coef, ref cover_depth, ref trench_support, 
          ref trench_angle_left, ref trench_angle_right, 
	        ref base_fret, ref drainage); 
      }

      return res;
    }

    /// <summary>
    /// Copies one pattern row into the ref outputs, replacing DBNull with a default: empty string,
    /// 0, false, or 90 for both trench angles. A failed conversion is logged and the method returns
    /// false; outputs written before the failure keep their new values.
    /// </summary>
    private static bool GetTrenchPatternParameters_FillFromDataRow(
      DataRow dr, ref string name, ref string dataset, ref Single bedding_coef, ref Int32 haunch_angle, ref Single haunch_coef,
      ref Single cover_depth, ref bool trench_support, ref Int32 trench_angle_left, ref Int32 trench_angle_right,
      ref bool base_fret, ref bool drainage)
    {
      bool res = false;

      try
      {
        if (dr != null)
        {
          if (dr["name"].GetType() != typeof(System.DBNull)) name = dr["name"].ToString();
          else name = string.Empty;

          if (dr["dataset"].GetType() != typeof(System.DBNull)) dataset = dr["dataset"].ToString();
          else dataset = string.Empty; 

          if (dr["bedding_coef"].GetType() != typeof(System.DBNull)) bedding_coef = Convert.ToSingle(dr["bedding_coef"]);
          else bedding_coef = 0;

          // Integer angles are read only when they are stored as Int64 or Int32; a non-null value
          // of any other type leaves the ref value unchanged.
          if (dr["haunch_angle"].GetType() != typeof(System.DBNull))
	        {
            if (dr["haunch_angle"].GetType() == typeof(System.Int64)) haunch_angle = (Int32) Convert.ToInt64(dr["haunch_angle"]);
            else if (dr["haunch_angle"].GetType() == typeof(System.Int32)) haunch_angle = Convert.ToInt32(dr["haunch_angle"]);
	        }
          else haunch_angle = 0;

          if (dr["haunch_coef"].GetType() != typeof(System.DBNull)) haunch_coef = Convert.ToSingle(dr["haunch_coef"]);
          else haunch_coef = 0;

          if (dr["cover_depth"].GetType() != typeof(System.DBNull)) cover_depth = Convert.ToSingle(dr["cover_depth"]);
          else cover_depth = 0;

          if (dr["trench_support"].GetType() != typeof(System.DBNull)) trench_support = Convert.ToBoolean(dr["trench_support"]);
          else trench_support = false;

          // A null side angle defaults to 90, which GetTrenchCalculatedData treats as a vertical
          // wall that adds no slope width.
          if (dr["trench_angle_left"].GetType() != typeof(System.DBNull))
	        {
            if (dr["trench_angle_left"].GetType() == typeof(System.Int64)) trench_angle_left = (Int32) Convert.ToInt64(dr["trench_angle_left"]);
            else if (dr["trench_angle_left"].GetType() == typeof(System.Int32)) trench_angle_left = Convert.ToInt32(dr["trench_angle_left"]);
	        }
          else trench_angle_left = 90;

          if (dr["trench_angle_right"].GetType() != typeof(System.DBNull))
	        {
            if (dr["trench_angle_right"].GetType() == typeof(System.Int64)) trench_angle_right = (Int32)Convert.ToInt64(dr["trench_angle_right"]);
            else if (dr["trench_angle_right"].GetType() == typeof(System.Int32)) trench_angle_right = Convert.ToInt32(dr["trench_angle_right"]);
	        }
          else trench_angle_right = 90;

          if (dr["base_fret"].GetType() != typeof(System.DBNull)) base_fret = Convert.ToBoolean(dr["base_fret"]);
          else base_fret = false;
          
          if (dr["drainage"].GetType() != typeof(System.DBNull)) drainage = Convert.ToBoolean(dr["drainage"]);
          else drainage = false;
           
          res = true;
        }
      }
      catch(Exception e)
      {
        unEdCommonMain.GlobalWriteError("unEdCalcTrench:GetTrenchPatternParameters_FillFromDataRow", e, "");
	    }

      return res;
    }

    #endregion


    #region Trench patterns - set

    /// <summary>
    /// Writes the given values into the pattern row with this OBJECTID. It returns false when no
    /// row or more than one row matches, and then old_name is left untouched.
    /// </summary>
    internal static bool SetTrenchPatternParameters(
      Int32 object_id, string name, string dataset, Single bedding_coef, Int32 haunch_angle, Single haunch_coef,
      Single cover_depth, bool trench_support, Int32 trench_angle_left, Int32 trench_angle_right,
      bool base_fret, bool drainage, ref string old_name )
    {
      bool res = false;

      DataRow[] drs = unEdCommonMain.unEdService.get_Table("trench_patterns").DataTable.Select(
        string.Format("OBJECTID={0}", object_id));
      if (drs != null && drs.Length == 1)
	    {
        res = SetTrenchPatternParameters_FillToDataRow(
          ref drs[0], name, dataset, bedding_coef, 
          haunch_angle, haunch_coef, cover_depth, trench_support, 
          trench_angle_left, trench_angle_right, 
          base_fret, drainage, ref old_name); 
      }

      return res;
    }

    /// <summary>
    /// Looks the row up by the new name itself, so the name is always equal to the stored one and
    /// the rename-collision branch in the fill method is not reached through this overload.
    /// </summary>
    internal static bool SetTrenchPatternParameters(
      string name, string dataset, Single bedding_coef, Int32 haunch_angle, Single haunch_coef,
      Single cover_depth, bool trench_support, Int32 trench_angle_left, Int32 trench_angle_right,
      bool base_fret, bool drainage, ref string old_name)
    {
      bool res = false;

      DataRow[] drs = unEdCommonMain.unEdService.get_Table("trench_patterns").DataTable.Select(
        string.Format("name='{0}'", EscapeFilterValue(name)));
      if (drs != null && drs.Length == 1)
	    {
        res = SetTrenchPatternParameters_FillToDataRow( 
          ref drs[0], name, dataset, bedding_coef, 
          haunch_angle, haunch_coef, cover_depth, trench_support, 
          trench_angle_left, trench_angle_right,
          base_fret, drainage, ref old_name); 
      }

      return res;
    }

    /// <summary>
    /// Overwrites every pattern column of the row and reports the previous name through old_name;
    /// old_name is only assigned when the row had a non-null name. A null dataset throws inside the
    /// try block, which is logged and returns false.
    /// </summary>
    private static bool SetTrenchPatternParameters_FillToDataRow(
      ref DataRow dr, string name, string dataset, Single bedding_coef, Int32 haunch_angle, Single haunch_coef,
      Single cover_depth, bool trench_support, Int32 trench_angle_left, Int32 trench_angle_right,
      bool base_fret, bool drainage, ref string old_name )
    {
      bool res = false;

      try
      {
        if (dr != null)
        {
          // old_name
          if (dr["name"].GetType() != typeof(System.DBNull)) old_name = dr["name"].ToString();

          // name
          if (dr["name"].GetType() == typeof(System.DBNull) ||
            string.Equals(dr["name"].ToString(), name) == false)
          {
            // When the name changes to one another row already uses, a 14-digit timestamp is
            // appended to keep names distinct. The adjusted name is written only to the row,
            // because name is passed by value.
            if (DoesTrenchPatternNameAlreadyExists(name)) name += DateTime.Now.ToString("yyyyMMddHHmmss");
          }
          dr["name"] = name;

          // dataset
          if (dataset.Length > 0) dr["dataset"] = dataset;
          else dr["dataset"] = System.DBNull.Value;

          // bedding_coef
          dr["bedding_coef"] = bedding_coef;

          // haunch_angle
          dr["haunch_angle"] = haunch_angle;

          // haunch_coef
          dr["haunch_coef"] = haunch_coef;

          // cover_depth
          dr["cover_depth"] = cover_depth;

          // trench_support
          dr["trench_support"] = trench_support;

          // trench_angle_left
          dr["trench_angle_left"] = trench_angle_left;

          // trench_angle_right
          dr["trench_angle_right"] = trench_angle_right;

          // base_fret
          dr["base_fret"] = base_fret;

          // drainage
          dr["drainage"] = drainage;

          res = true;
        }
      }
      catch (Exception e)
      {
        unEdCommonMain.GlobalWriteError("unEdCalcTrench:SetTrenchPatternParameters_FillToDataRow", e, "");
      }

      return res;
    }

    /// <summary>
    /// True when at least one pattern row has this name, including the row currently being edited.
    /// </summary>
    private static bool DoesTrenchPatternNameAlreadyExists(string name)
    {
      bool res = false;

      DataRow[] drs = unEdCommonMain.unEdService.get_Table("trench_patterns").DataTable.Select(string.Format("name='{0}'", EscapeFilterValue(name)));
      if (drs != null && drs.Length > 0) res = true;

      return res;
    }

    #endregion


    #region Trench patterns random data - get

    /// <summary>
    /// Vrati list datasetů
    /// </summary>
    internal static List<string> GetTrenchPatternsData_DatasetList()
    {
      List<string> datasets = null;

      // Only ENABLED rows count. Dataset names are kept distinct and in first-seen table order,
      // and the method returns null rather than an empty list when no enabled rows exist.
      DataRow[] drs = unEdCommonMain.unEdService.get_Table("trench_patterns_data").DataTable.Select("ENABLED=true");
      if (drs != null && drs.Length > 0)
      {
        datasets = new List<string>();
        int N = drs.Length;
        for (int i = 0; i < N; i++)
          if (drs[i]["dataset"].GetType() != typeof(System.DBNull) && datasets.Contains(drs[i]["dataset"].ToString()) == false)
            datasets.Add(drs[i]["dataset"].ToString());
      }

      return datasets;
    }

    /// <summary>
    /// Fills three parallel lists, one entry per size row of the dataset, so index i in each list
    /// belongs to the same row.
    /// </summary>
    internal static bool GetTrenchPatternDataParameters(
      string dataset, ref List<Single> list_dn_max, ref List<Single> list_width_add, ref List<Single> list_bedding_depth)
    {
      bool res = false;

      try
      {
        // Rows are ordered by sqn ascending; GetTrenchCalculatedData depends on this order when it
        // picks the first fitting size row. The ENABLED flag is not part of this filter.
        DataRow[] drs = unEdCommonMain.unEdService.get_Table("trench_patterns_data").DataTable.Select(
          string.Format("dataset='{0}'", EscapeFilterValue(dataset)), "sqn ASC");
        if (drs != null && drs.Length > 0)
        {
          #region fill
          // The lists are replaced only when rows exist. With no rows the method still returns
          // true, and the ref lists remain whatever the caller passed, e.g. null.
          list_dn_max = new List<Single>();
          list_width_add = new List<Single>();
          list_bedding_depth = new List<Single>();

          int N = drs.Length;
          for (int i = 0; i < N; i++)
          {
	          // A DBNull in any of these columns makes Convert.ToSingle throw; the exception is
	          // logged and the method returns false, with the lists partly filled.
	          list_dn_max.Add(Convert.ToSingle(drs[i]["dn_max"]));
            list_width_add.Add(Convert.ToSingle(drs[i]["width_add"]));
            list_bedding_depth.Add(Convert.ToSingle(drs[i]["bedding_depth"]));
          }
          #endregion
        }
        res = true; 
      }
      catch (Exception e)
      {
        unEdCommonMain.GlobalWriteError("unEdCalcTrench:GetTrenchPatternDataParameters", e, "");
      }

      return res;
    }

    #endregion


    #region Trench patterns random data - set

    /// <summary>
    /// Resizes the dataset's stored rows to match list_dn_max and writes the lists into them in
    /// order. It returns false when the dataset has no rows yet, so it cannot create a new dataset.
    /// list_width_add and list_bedding_depth must be at least as long as list_dn_max.
    /// </summary>
    internal static bool SetTrenchPatternDataParameters(string dataset, List<Single> list_dn_max, List<Single> list_width_add, List<Single> list_bedding_depth)
    {
      bool res = false;
      
      try
      {
        #region load table

        sellaTia.TypeLib.IFeatureTable ft = unEdCommonMain.unEdService.get_Table("trench_patterns_data");

        DataRow[] drs = ft.DataTable.Select(string.Format("dataset='{0}'", EscapeFilterValue(dataset)));
        if (drs != null && drs.Length > 0)
        {
          #region according to list

          int NList = list_dn_max.Count;
          // Surplus rows at the end of the selected set are removed through the feature table,
          // using each row's current position in the underlying DataTable.
          if (drs.Length > NList)
          {
            #region delete previous rows

            int IndexInDataRowsCollection = 0;
            for (int i = NList; i < drs.Length; i++)
            {
              IndexInDataRowsCollection = ft.DataTable.Rows.IndexOf(drs[i]);
              ft.RowRemove(IndexInDataRowsCollection);
            }

	          #endregion
          }
          else if (drs.Length < NList)
          {
            #region add new rows

            // One dictionary holding only the dataset column is reused for every added row; the
            // other columns get their values in the write loop below.
            Dictionary<string, Object> newRow = new Dictionary<string, object>();
            newRow.Add("dataset", dataset);

            for (int i = drs.Length; i < NList; i++)
            {
              ft.RowAdd(newRow);
            }
            // Reselects after adding rows so drs has at least NList entries for the index-aligned
            // write loop.
            drs = ft.DataTable.Select(string.Format("dataset='{0}'", EscapeFilterValue(dataset)));

            #endregion
          }

          // Renumbers sqn from 1 in list order, so the ascending sqn sort in
          // GetTrenchPatternDataParameters returns the values in the order they were given; every
          // written row is also enabled.
          int N = list_dn_max.Count;
          for (int i = 0; i < N; i++)
          {
	          drs[i]["ENABLED"] = true;

            drs[i]["sqn"] = i + 1;

            drs[i]["dn_max"] = list_dn_max[i];
	          drs[i]["width_add"] = list_width_add[i];
	          drs[i]["bedding_depth"] = list_bedding_depth[i];
          }

          #endregion

          res = true; 
        }

        #endregion
      }
      catch (Exception e)
      {
        unEdCommonMain.GlobalWriteError("unEdCalcTrench:SetTrenchPatternDataParameters", e, "");
      }

      return res;
    }

    #endregion


    /// <summary>
    /// Updates trench pattern structure - I do it at added moments as modules change...
    /// "subbase_coef" to "bedding_coef"
    /// "subbase_depth" to "bedding_depth"
    /// </summary>
    private static void CheckAndUpdateTrenchStructure()
    {
      sellaTia.TypeLib.IFeatureTable ft = null;
      DataTable dt = null;

      ft = unEdCommonMain.unEdService.get_Table("trench_patterns");
      if (ft != null)
      {
	      dt = ft.DataTable;
        if (dt != null && dt.Columns.Contains("bedding_coef") && dt.Columns.Contains("subbase_coef") )
        {
          int N = dt.Rows.Count;
          for (int i = 0; i < N; i++) 
          {
	          dt.Rows[i]["bedding_coef"] = dt.Rows[i]["subbase_coef"];
          }
          dt.Columns.Remove("subbase_coef");
	      }
      }

      ft = unEdCommonMain.unEdService.get_Table("trench_patterns_data");
      if (ft != null)
      {
	      dt = ft.DataTable;
        if (dt != null && dt.Columns.Contains("bedding_depth") && dt.Columns.Contains("subbase_depth") )
        {
          int N = dt.Rows.Count;
          for (int i = 0; i < N; i++) 
          {
	          dt.Rows[i]["bedding_depth"] = dt.Rows[i]["subbase_depth"];
          }
          dt.Columns.Remove("subbase_depth");
	      }
      }
    }

    #endregion


    #region Trenches computation

    /// <summary>
    /// Pipe results go into trench_pipes and node results into trench_nodes. Each table is shared
    /// by several feature tables, and rows are told apart by the FEATURE and FEATURE_ID columns.
    /// </summary>
    internal static void RunTrenchesComputation()
    {
      CheckAndUpdateTrenchStructure();

      DataTable dtTench = unEdCommonMain.unEdService.get_Table("trench_pipes").DataTable;
      if (dtTench != null)
      {
        RunTrenchesComputation_LineTable(dtTench, "k_usek");
        RunTrenchesComputation_LineTable(dtTench, "v_potrubi");
      }

      dtTench = unEdCommonMain.unEdService.get_Table("trench_nodes").DataTable;
      if (dtTench != null)
      {
        RunTrenchesComputation_NodeTable(dtTench, "k_uzel");
        RunTrenchesComputation_NodeTable(dtTench, "v_uzel");
        RunTrenchesComputation_NodeTable(dtTench, "v_nadrz");
      }
    }

    /// <summary>
    /// For each enabled feature of the named line table, computes lengths, depths and trench
    /// cross-section and writes them into the matching trench_pipes row. A pipe without both an
    /// upstream and a downstream node is skipped, and no row is created or changed for it.
    /// </summary>
    private static void RunTrenchesComputation_LineTable(
      DataTable dtTench, string table_name )
    {
      sellaTia.TypeLib.IFeatureTable ft = null;
      List<sellaTia.TypeLib.IFeature> features = null;
      int N = 0;
      int progress_old = 0;
      int objekt_id = 0;

      sellaTia.TypeLib.IFeature upstream_node = null;
      sellaTia.TypeLib.IFeature downstream_node = null;

      double tmp_double = 0;
      float tmp_single = 0;

      DataRow dr = null;
      DataRow[] drs = null;
      bool add_row = false;


      float length_axis = 0;
      float node_L_up = 0;
      float node_L_down = 0;
      float width_DN = 0;
      float length_pipe = 0;
      float trench_length = 0;
      float depth_up = 0;
      float depth_down = 0;
      float depth_avrg = 0;
      float trench_depth = 0;
      float trench_bottom_width = 0;
      float trench_top_width = 0;
      double trench_area = 0;

      #region calculation

      ft = unEdCommonMain.unEdService.get_Table(table_name);
      features = ft.SelectFeatures("ENABLED=true");

      if (features != null && features.Count > 0)
      {
        N = features.Count;
        progress_old = 0;
        unEdCommonMain.unEdService.ProgressValue(progress_old);
        for (int i = 0; i < N; i++)
        {
          #region progress
          // Integer division over N+1 keeps the reported value below 100 inside the loop; with
          // N=4, i=0..3 reports 0, 20, 40, 60.
          if (Convert.ToInt32(100 * i / (N + 1)) != progress_old)
          {
            progress_old = Convert.ToInt32(100 * i / (N + 1));
            unEdCommonMain.unEdService.ProgressValue(progress_old);
          }
          #endregion

          upstream_node = unEdCommonMain.GetPipeUpstreamNode(features[i]);
          if (upstream_node != null)
          {
            downstream_node = unEdCommonMain.GetPipeDownstreamNode(features[i]);

            if (downstream_node != null)
            {
              #region find or add row

              // An existing row is reused only when exactly one row matches the feature's table
              // name and ID. With no match, or with duplicates, a new row is built instead.
              drs = dtTench.Select(string.Format("FEATURE='{0}' and FEATURE_ID='{1}'", features[i].Parent.Name, features[i].sellaTiaID));
              if (drs != null && drs.Length == 1)
              {
                dr = drs[0];
                add_row = false;
              }
              else
              {
                dr = dtTench.NewRow();
                add_row = true;

                dr["FEATURE"] = features[i].Parent.Name;
                dr["FEATURE_ID"] = features[i].sellaTiaID;

                // The new OBJECTID is the current maximum plus one; on an empty table no row is
                // returned and OBJECTID stays unset. The new row joins the table only at the end
                // of the iteration, so the next feature's MAX already includes it.
                drs = dtTench.Select("OBJECTID=MAX(OBJECTID)");
                if (drs != null && drs.Length == 1 && drs[0][0].GetType() != typeof(System.DBNull))
                {
                  objekt_id = Convert.ToInt32(drs[0][0]);
                  objekt_id++;
                  dr["OBJECTID"] = objekt_id;
                }
              }

              #endregion


              #region basic pipe parameters

              #region axis length
              // Axis length is the full polyline length between node centres; both branches below
              // store the same value.
              tmp_double = unEdCommonMain.LengthOfPolyline(features[i].GraphicObject.Vertexes);
              length_axis = Convert.ToSingle(tmp_double);
              if (add_row) dr["length_axis"] = length_axis;
              else dr["length_axis"] = length_axis;
              #endregion

              #region pipe length
              // A node whose length is unknown (NULL_VALUE) is treated as 1 m long.
              tmp_double = unEdCommonMain.GetNodeLength(upstream_node);
              if (tmp_double == unEdCommonMain.NULL_VALUE) tmp_double = 1;
              node_L_up = Convert.ToSingle(tmp_double);

              tmp_double = unEdCommonMain.GetNodeLength(downstream_node);
              if (tmp_double == unEdCommonMain.NULL_VALUE) tmp_double = 1;
              node_L_down = Convert.ToSingle(tmp_double);
              
              // Half of each node's length is removed from the axis; axis 20 m with two 1 m nodes
              // gives 20 - 0.5 - 0.5 = 19 m of pipe.
              tmp_single = length_axis - (node_L_up / 2) - (node_L_down / 2);
              length_pipe = tmp_single;

              if (add_row) dr["length_pipe"] = tmp_single;
              else dr["length_pipe"] = tmp_single;
              #endregion

              #region trench length
              // Each end also leaves room for the manhole wall and the clearance to it; axis 20 m
              // with two 1 m nodes gives 20 - 2*(0.5 + 0.12 + 1.0) = 16.76 m. Short pipes can come
              // out zero or negative, and then no cross-section is computed below.
              tmp_double = length_axis - (node_L_up / 2 + ManholeWallThickness + TrenchManholeWallsDistance) - (node_L_down / 2 + ManholeWallThickness + TrenchManholeWallsDistance);
              trench_length = Convert.ToSingle(tmp_double);
              dr["trench_length"] = trench_length;
              #endregion

              #region pipe depth from
              // Depths are read at positions 0 and 100 of the pipe. A missing depth is stored as
              // DBNull rather than as NULL_VALUE.
              depth_up = unEdCommonMain.GetPipeDepth(features[i], 0);
              if (depth_up != unEdCommonMain.NULL_VALUE) dr["pipe_depth_from"] = depth_up;
              else dr["pipe_depth_from"] = System.DBNull.Value;
              #endregion

              #region pipe depth to
              depth_down = unEdCommonMain.GetPipeDepth(features[i], 100);
              if (depth_down != unEdCommonMain.NULL_VALUE) dr["pipe_depth_to"] = depth_down;
              else dr["pipe_depth_to"] = System.DBNull.Value;
              #endregion

              #region pipe depth avrg
              // The average needs both end depths; otherwise it is set to 0, which also blocks the
              // cross-section computation below.
              if (depth_up != unEdCommonMain.NULL_VALUE && depth_down != unEdCommonMain.NULL_VALUE)
              {
                depth_avrg = (depth_up + depth_down) / 2;
                dr["pipe_depth_avrg"] = depth_avrg;
              }
              else
              {
                depth_avrg = 0;
                dr["pipe_depth_avrg"] = System.DBNull.Value;
              }
              #endregion
              #endregion


              #region computation

              string trench = unEdCommonMain.GetPipeTrench(features[i]);
              // The cross-section is computed only for a positive average depth, a positive trench
              // length and a non-empty trench pattern name; in every other case all trench result
              // columns are cleared to DBNull.
              if (depth_avrg > 0 && trench_length > 0 && trench.Length > 0)
              {
                tmp_double = unEdCommonMain.GetPipeWidth(features[i]);
                width_DN = Convert.ToSingle(tmp_double);

                // NULL_VALUE marks a trench that no size row of the pattern could compute.
                trench_depth = unEdCommonMain.NULL_VALUE;
                GetTrenchCalculatedData(trench, width_DN, depth_avrg, ref trench_depth, ref trench_bottom_width, ref trench_top_width, ref trench_area);

                if (trench_depth != unEdCommonMain.NULL_VALUE)
                {
                  dr["trench_depth"] = trench_depth;
                  dr["trench_bottom_width"] = trench_bottom_width;
                  dr["trench_top_width"] = trench_top_width;
                  dr["trench_area"] = trench_area;

                  // Volume is the cross-section area times trench length, e.g. 2.6875 m² over
                  // 16.76 m gives about 45.04 m³.
                  dr["trench_volume"] = trench_area * trench_length;
                }
                else
                {
                  dr["trench_depth"] = System.DBNull.Value;
                  dr["trench_bottom_width"] = System.DBNull.Value;
                  dr["trench_top_width"] = System.DBNull.Value;
                  dr["trench_area"] = System.DBNull.Value;

                  dr["trench_volume"] = System.DBNull.Value;
                }
              }
              else
              {
                dr["trench_depth"] = System.DBNull.Value;
                dr["trench_bottom_width"] = System.DBNull.Value;
                dr["trench_top_width"] = System.DBNull.Value;
                dr["trench_area"] = System.DBNull.Value;

                dr["trench_volume"] = System.DBNull.Value;
              }
              #endregion


              // add row after computation
              if (add_row) dtTench.Rows.Add(dr);
            }
          }
        }
      }
      #endregion
    }

    /// <summary>
    /// Derives trench depth, bottom and top width and cross-section area for one pipe from the
    /// named pattern and its dataset's size rows. When no size row fits, the ref outputs are left
    /// unchanged, which is how the caller's NULL_VALUE preset detects failure.
    /// </summary>
    internal static void GetTrenchCalculatedData(
      string c_trench, float pipe_width, float pipe_depth, 
      ref float trench_depth, ref float trench_bottom_width, ref float trench_top_width, ref double trench_area )
    { 
      #region loads data for pattern and random data
      string dataset = string.Empty;
      float bedding_coef = 0;
      Int32 haunch_angle = 0;
      float haunch_coef = 0;
      float cover_depth = 0;
      bool trench_support = true;
      Int32 trench_angle_left = 0;
      Int32 trench_angle_right = 0;
      bool base_fret = false;
      bool drainage = false;
      // The return value is ignored. When no single pattern row matches, the defaults above stay
      // in force, among them trench_support true, which gives vertical walls.
      GetTrenchPatternParameters(
        c_trench, ref dataset, ref bedding_coef, ref haunch_angle, ref haunch_coef, 
        ref cover_depth, ref trench_support, ref trench_angle_left, ref trench_angle_right,
        ref base_fret, ref drainage);

      #region load random data
      List<float> list_dn_max = null;
      List<float> list_width_add = null;
      List<float> list_bedding_depth = null;
      // With no size rows the lists stay null, and N below becomes 0, so no output is written.
      GetTrenchPatternDataParameters(dataset, ref list_dn_max, ref list_width_add, ref list_bedding_depth);
      #endregion
      #endregion


      int N = list_dn_max != null ? list_dn_max.Count : 0;
      int index_pipe = -1;
      for (int j = 0; j < N; j++)
      {
        // The first size row in sqn order whose dn_max is at least the pipe width wins, so dn_max
        // should rise with sqn for the smallest fitting class to be chosen. Width 0.3 against
        // dn_max 0.2, 0.4 picks index 1.
        if (pipe_width <= list_dn_max[j])
        {
          index_pipe = j;
          break;
        }
      }

      if (index_pipe > -1)
      {
        // Example: depth 2.0 with bedding_depth 0.15 gives 2.15; width 0.3 with width_add 0.8
        // gives a bottom width of 1.1, which becomes 1.25 with support, for an area of 1.25 * 2.15
        // = 2.6875.
        trench_depth = pipe_depth + list_bedding_depth[index_pipe];
        trench_bottom_width = pipe_width + list_width_add[index_pipe];

        if (trench_support) trench_bottom_width += Convert.ToSingle(TrenchSupportWidth);

        // Top width starts equal to the bottom width, so a supported trench stays rectangular and
        // its area is bottom width times depth.
        trench_top_width = trench_bottom_width;
        trench_area = trench_bottom_width * trench_depth;

        #region add side slopes

        // Without support, each side widens by depth * tan(90 - angle) and adds that triangle to
        // the area. With 60° on both sides and depth 2.15 each side adds 1.2413, so a 1.1 bottom
        // gives a top of 3.58 and an area of 2.365 + 2.669 = 5.03.
        if (trench_support == false)
        {
          double tmp_double = 0;
          // Angles above 90 are clamped to 90, so a side never narrows the top; 90 adds nothing.
          if (trench_angle_right > 90) trench_angle_right = 90;
          tmp_double = trench_depth * Math.Tan((Math.PI / 180) * (90 - trench_angle_right));
          trench_top_width += Convert.ToSingle(tmp_double);
          trench_area += trench_depth * tmp_double / 2;

          if (trench_angle_left > 90) trench_angle_left = 90;
          tmp_double = trench_depth * Math.Tan((Math.PI / 180) * (90 - trench_angle_left));
          trench_top_width += Convert.ToSingle(tmp_double);
          trench_area += trench_depth * tmp_double / 2;
        }

        #endregion
      }
    }

    /// <summary>
    /// For each enabled feature of the named node table, sizes a rectangular pit around the manhole
    /// and writes it into the matching trench_nodes row. Unlike pipes, every feature gets a row
    /// even when its depth is unknown.
    /// </summary>
    private static void RunTrenchesComputation_NodeTable(
      DataTable dtTench, string table_name )
    {
      sellaTia.TypeLib.IFeatureTable ft = null;
      List<sellaTia.TypeLib.IFeature> features = null;
      int N = 0;
      int progress_old = 0;
      int objekt_id = 0;

      double tmp_double = 0;
      float tmp_single = 0;

      float trench_depth = 0;
      float trench_width = 0;
      float trench_length = 0;

      DataRow dr = null;
      DataRow[] drs = null;
      bool add_row = false;


      #region calculation

      ft = unEdCommonMain.unEdService.get_Table(table_name);
      features = ft.SelectFeatures("ENABLED=true");

      if (features != null && features.Count > 0)
      {
        N = features.Count;
        progress_old = 0;
        unEdCommonMain.unEdService.ProgressValue(progress_old);
        for (int i = 0; i < N; i++)
        {
          #region progress
          if (Convert.ToInt32(100 * i / (N + 1)) != progress_old)
          {
            progress_old = Convert.ToInt32(100 * i / (N + 1));
            unEdCommonMain.unEdService.ProgressValue(progress_old);
          }
          #endregion


          #region find or add row

          // Same row matching and OBJECTID assignment as for pipes: a single match is reused,
          // otherwise a new row with max OBJECTID plus one is added after the computation.
          drs = dtTench.Select(string.Format("FEATURE='{0}' and FEATURE_ID='{1}'", features[i].Parent.Name, features[i].sellaTiaID));
          if (drs != null && drs.Length == 1)
          {
            dr = drs[0];
            add_row = false;
          }
          else
          {
            dr = dtTench.NewRow();
            add_row = true;

            dr["FEATURE"] = features[i].Parent.Name;
            dr["FEATURE_ID"] = features[i].sellaTiaID;

            drs = dtTench.Select("OBJECTID=MAX(OBJECTID)");
            if (drs != null && drs.Length == 1 && drs[0][0].GetType() != typeof(System.DBNull))
            {
              objekt_id = Convert.ToInt32(drs[0][0]);
              objekt_id++;
              dr["OBJECTID"] = objekt_id; 
            }
          }

          #endregion


          #region basic pipe parameters

          #region node depth
          // All pit figures depend on a known node depth; without one, every result column is
          // cleared to DBNull.
          tmp_double = unEdCommonMain.GetNodeDepth(features[i]);
          if (tmp_double != unEdCommonMain.NULL_VALUE)
          {
            tmp_single = Convert.ToSingle(tmp_double);
            dr["depth_node"] = tmp_single;

            #region depth
            // The pit reaches below the node depth by the floor, foundation concrete and bedding
            // thicknesses: 2.0 + 0.2 + 0.1 + 0.15 = 2.45 m.
            trench_depth = Convert.ToSingle(tmp_single + ManholeBedThickness + ManholeTrenchFoundationConcrete + ManholeTrenchBedding);
            dr["depth"] = trench_depth; 
            #endregion

            #region width
            tmp_double = unEdCommonMain.GetNodeWidth(features[i]);
            if (tmp_double == unEdCommonMain.NULL_VALUE) tmp_double = 1.0;
            // Missing width or length counts as 1 m, and each side adds wall thickness and
            // clearance: 1.0 + 2*0.12 + 2*1.0 = 3.24 m.
            trench_width = Convert.ToSingle(tmp_double + 2 * ManholeWallThickness + 2 * TrenchManholeWallsDistance);
            dr["width"] = trench_width; 
            #endregion

            #region length
            tmp_double = unEdCommonMain.GetNodeLength(features[i]);
            if (tmp_double == unEdCommonMain.NULL_VALUE) tmp_double = 1.0;
            trench_length = Convert.ToSingle(tmp_double + 2 * ManholeWallThickness + 2 * TrenchManholeWallsDistance);
            dr["length"] = trench_length; 
            #endregion

            #region trench_volume
            // Volume is a plain box with no side slopes: 3.24 * 3.24 * 2.45 ≈ 25.72 m³.
            tmp_double = trench_width * trench_length * trench_depth; 
            dr["trench_volume"] = tmp_double; 
            #endregion
          }
          else
          {
            dr["depth_node"] = System.DBNull.Value;
            dr["depth"] = System.DBNull.Value;
            dr["width"] = System.DBNull.Value;
            dr["length"] = System.DBNull.Value;
            dr["trench_volume"] = System.DBNull.Value;
          }
          #endregion
          #endregion


          // add row after computation
          if (add_row) dtTench.Rows.Add(dr);
        }
      }

      #endregion
    }

  #endregion
  }
}
