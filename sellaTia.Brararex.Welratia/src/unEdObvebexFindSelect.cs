/*
 * Query helpers over the river network that read the service's tables and each feature's From/To
 * connections. They list distinct river names, and collect the enabled reaches of a river, trying
 * to chain them into one connected sequence. They also pick the first reach of a given river
 * entering and leaving a junction, filter a node's upstream or downstream features by table name,
 * and list the edge-type tables of a dataset. Several helpers return null rather than an empty
 * list when nothing matches.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using sellaTia.TypeLib;
using sellaTia.Common;

namespace sellaTia.Brararex.Welratia
{
    internal static class unEdObvebexFindSelect
    {
        /// <summary>
        /// Gets list of all river names in current project
        /// </summary>
        internal static List<string> GetListOfRiverNames(string strQuery = "")
        {
            string riv_name = string.Empty;
            List<string> lstRivNames = null;
            // The filter skips null and empty names. Duplicates are dropped as they are met, and
            // the result is null when no row qualifies.
            DataRow[] dRows = sellaTiaObvebexMain.sellaTiaService.get_Table("c_river").DataTable.Select("not name is null and Len(name)>0");
            if ((dRows != null) && (dRows.Length > 0))
                for (int i = dRows.Length, x = 0; x < i; x++)
                {
                    riv_name = dRows[x]["name"].ToString();
                    {
                        if (lstRivNames == null)
                            lstRivNames = new List<string>();
                        if (!lstRivNames.Contains(riv_name))
                            lstRivNames.Add(riv_name);
                    }
                }
            return lstRivNames;
        }

        /// <summary>
        /// Gets the reaches of a river and determines whether they could be ordered into one connected line
        /// </summary>
        internal static List<IFeature> GetLineOfRiverReachesInTheRightOrder(string river_name, ref bool is_in_the_right_order)
        {
            // Only ENABLED reaches are included. When they cannot be chained, the unordered list
            // is returned with the flag false; it may be null when the query returns null.
            List<IFeature> lstRivRes = sellaTiaObvebexMain.sellaTiaService.get_Table("r_reach").SelectFeatures(string.Format("ENABLED=true and c_r_river='{0}'", river_name?.Replace("'", "''")));
            if ((lstRivRes != null) && (lstRivRes.Count > 0))
            {
                List<IFeature> lstRivResInTheOrder = null;
                if (GetEnumerableInTheRightOrder(lstRivRes.AsEnumerable(), ref lstRivResInTheOrder))
                {
                    is_in_the_right_order = true;
                    return lstRivResInTheOrder;
                }
            }
            is_in_the_right_order = false;
            return lstRivRes;
        }

        /// <summary>
        /// Tries to order the enumerable of Features
        /// </summary>
        internal static bool GetEnumerableInTheRightOrder(IEnumerable<IFeature> fs, ref List<IFeature> ListOfFeatures)
        {
            try
            {
                // Seeds the chain with the first feature, then grows it at both ends until neither
                // end changes. At the tail it appends a feature whose ToConnection equals the last
                // feature's FromConnection; at the head it inserts one whose FromConnection equals
                // the first feature's ToConnection. Each end considers only the first candidate,
                // and that end stops if the candidate is already in the chain. Example: A.From =
                // J1, B.To = J1, B.From = J2, C.To = J2 gives [A, B, C].
                if (fs.Count() > 0)
                {
                    IEnumerable<IFeature> FeatureAppend = null;
                    int fs_count = fs.Count();
                    List<IFeature> lstOfFeatures = new List<IFeature>();
                    lstOfFeatures.Add(fs.First());
                    bool WhileFlag = true;
                    while (WhileFlag)
                    {
                        WhileFlag = false;
                        FeatureAppend = fs.Cast<IFeature>().Where(ft => ((lstOfFeatures[lstOfFeatures.Count - 1].FromConnection != null) && (lstOfFeatures[lstOfFeatures.Count - 1].FromConnection.IsValid) && (ft.ToConnection != null) && (ft.ToConnection.IsValid) && (string.Equals(ft.ToConnection.FeatureTable, lstOfFeatures[lstOfFeatures.Count - 1].FromConnection.FeatureTable)) && (string.Equals(ft.ToConnection.FeatureID, lstOfFeatures[lstOfFeatures.Count - 1].FromConnection.FeatureID))));
                        if ((FeatureAppend.Count() > 0) && (!lstOfFeatures.Contains(FeatureAppend.First())))
                        {
                            lstOfFeatures.Add(FeatureAppend.First());
                            WhileFlag = true;
                        }
                        FeatureAppend = fs.Cast<IFeature>().Where(ft => (lstOfFeatures[0].ToConnection != null) && (lstOfFeatures[0].ToConnection.IsValid) && (ft.FromConnection != null) && (ft.FromConnection.IsValid) && (string.Equals(ft.FromConnection.FeatureTable, lstOfFeatures[0].ToConnection.FeatureTable)) && (string.Equals(ft.FromConnection.FeatureID, lstOfFeatures[0].ToConnection.FeatureID)));
                        if ((FeatureAppend.Count() > 0) && (!lstOfFeatures.Contains(FeatureAppend.First())))
                        {
                            lstOfFeatures.Insert(0, FeatureAppend.First());
                            WhileFlag = true;
                        }
                    }
                    // Success only when every feature ended up in the one chain. Otherwise the
                    // caller gets the input order and false. For empty input or an exception,
                    // false is returned and ListOfFeatures is not touched.
                    if (lstOfFeatures.Count == fs_count)
                    {
                        ListOfFeatures = lstOfFeatures;
                        return true;
                    }
                    ListOfFeatures = fs.ToList();
                    return false;
                }
            }
            catch (Exception ex)
            {
                sellaTiaObvebexMain.GlobalWriteError("unEdObvebexFindSelect:GetEnumerableInTheRightOrder", ex);
            }
            return false;
        }

        /// <summary>
        /// Takes the first incoming and the first outgoing reach whose river name equals river_name
        /// exactly. A ref argument is left with its previous value when nothing matches, so callers
        /// should initialise both.
        /// </summary>
        internal static void GetReachesLeadingInAndOutJunctionByRiverName(IFeature junction, string river_name, ref IFeature reach_in, ref IFeature reach_out)
        {
            int reach_count = 0;
            List<IFeature> flist = GetNodeConnectedLineFeatureLeadingIn(junction, "r_reach");
            if ((flist != null) && (flist.Count > 0))
            {
                reach_count = flist.Count;
                for (int x = 0; x < reach_count; x++)
                {
                    if (unEdObvebexAttributes.GetReachRiverName(flist[x]).Equals(river_name))
                    {
                        reach_in = flist[x];
                        break;
                    }
                }
            }            
            flist = GetNodeConnectedLineFeatureLeadingOut(junction, "r_reach");
            if ((flist != null) && (flist.Count > 0))
            {
                reach_count = flist.Count;
                for (int x = 0; x < reach_count; x++)
                {
                    if (unEdObvebexAttributes.GetReachRiverName(flist[x]).Equals(river_name))
                    {
                        reach_out = flist[x];
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Keeps the upstream features whose parent table name matches exactly. It returns null
        /// both when the service finds none and when none match.
        /// </summary>
        internal static List<IFeature> GetNodeConnectedLineFeatureLeadingIn(IFeature node, string line_feature_table_name)
        {
            List<IFeature> fs = sellaTiaObvebexMain.sellaTiaService.GetListOfUpstreamFeatures(node);
            if ((fs != null) && (fs.Count > 0))
            {
                List<IFeature> fs_sel = null;
                for (int i = fs.Count, x = 0; x < i; x++)
                    if (string.Equals(fs[x].Parent.Name, line_feature_table_name))
                    {
                        if (fs_sel == null) fs_sel = new List<IFeature>();
                        fs_sel.Add(fs[x]);
                    }
                return fs_sel;
            }
            return null;
        }

        internal static List<IFeature> GetNodeConnectedLineFeatureLeadingOut(IFeature node, string line_feature_table_name)
        {
            List<IFeature> fs = sellaTiaObvebexMain.sellaTiaService.GetListOfDownstreamFeatures(node);
            if ((fs != null) && (fs.Count > 0))
            {
                List<IFeature> fs_sel = null;
                for (int i = fs.Count, x = 0; x < i; x++)
                    if (String.Equals(fs[x].Parent.Name, line_feature_table_name))
                    {
                        if (fs_sel == null) fs_sel = new List<IFeature>();
                        fs_sel.Add(fs[x]);
                    }
                return fs_sel;
            }
            return null;
        }

        /// <summary>
        /// Returns the tables of the dataset whose feature type is Edge, or null when there are
        /// none.
        /// </summary>
        internal static List<string> GetListOfLineSystemFeatureTableNames(string dataset_name = "river")
        {
            List<string> tbl_names = sellaTiaObvebexMain.sellaTiaService.GetListOfSystemFeatureTableNames(dataset_name);
            if ((tbl_names != null) && (tbl_names.Count > 0))
            {
                List<string> line_tbl_names = null;
                for (int i = tbl_names.Count, x = 0; x<i; x++)
                    if (sellaTiaObvebexMain.sellaTiaService.get_Table(tbl_names[x]).FeatureType == enumFeatureType.Edge)
                    {
                        if (line_tbl_names == null) line_tbl_names = new List<string>();
                        line_tbl_names.Add(tbl_names[x]);
                    }
                if ((line_tbl_names != null) && (line_tbl_names.Count > 0))
                    return line_tbl_names;
            }
            return null;
        }

    }
}
