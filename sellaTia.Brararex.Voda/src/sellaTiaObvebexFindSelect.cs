namespace sellaTia.Brararex.Voda
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Windows.Forms;
    using sellaTia;
    using sellaTia.Common;
    using sellaTia.TypeLib;

    internal static class sellaTiaObvebexFindSelect
    {
        #region FIND INPUT - OUTPUT POINTS
        /// <summary>
        /// Deduce list of point feature table names from system attribute dataset.
        /// </summary>
        /// <param name="system_dataset_name">The name of system attribute dataset.</param>
        /// <returns>List of point feature table names.</returns>
        internal static List<string> GetListOfPointFeatureTableNames(string system_dataset_name = "voda")
        {
            // Returns null, not an empty list, when the dataset has no feature tables. It returns
            // an empty list when tables exist but none are point tables.
            var list_of_system_feature_table_names = unEdObvebexMain.unEdService.GetListOfSystemFeatureTableNames(system_dataset_name);
            if (list_of_system_feature_table_names != null && list_of_system_feature_table_names.Count > 0)
            {
                var list_of_point_feature_table_names = new List<string>();
                for (int index = 0; index < list_of_system_feature_table_names.Count; index++)
                {
                    // Classification uses the FeatureType of each table as the service reports it.
                    // The table order of the service is kept.
                    if (unEdObvebexMain.unEdService.get_Table(list_of_system_feature_table_names[index]).FeatureType == enumFeatureType.Point)
                    { list_of_point_feature_table_names.Add(list_of_system_feature_table_names[index]); }
                }
                return list_of_point_feature_table_names;
            }
            return null;
        }

        /// <summary>
        /// Deduce list of line system feature table names from system attribute dataset.
        /// </summary>
        /// <param name="system_dataset_name">The name of system attribute dataset.</param>
        /// <returns>List of line system feature table names.</returns>
        internal static List<string> GetListOfLineSystemFeatureTableNames(string system_dataset_name = "voda")
        {
            // Null when the dataset has no tables. Otherwise a possibly empty list of the line
            // tables, in the order the service gives them.
            var list_of_system_feature_table_names = unEdObvebexMain.unEdService.GetListOfSystemFeatureTableNames(system_dataset_name);
            if (list_of_system_feature_table_names != null && list_of_system_feature_table_names.Count > 0)
            {
                var list_of_line_system_feature_table_names = new List<string>();
                for (int index = 0; index < list_of_system_feature_table_names.Count; index++)
                {
                    if (unEdObvebexMain.unEdService.get_Table(list_of_system_feature_table_names[index]).FeatureType == enumFeatureType.Edge)
                    { list_of_line_system_feature_table_names.Add(list_of_system_feature_table_names[index]); }
                }
                return list_of_line_system_feature_table_names;
            }
            return null;
        }

        /// <summary>
        /// Gets all the valid upstream points that are not connected with line and are located at the beginning of a network.
        /// </summary>
        /// <param name="boolWatershedDividingPointOnly">
        /// TRUE - all the input points that are connected at least with 2 lines,
        /// FALSE - all the input points that are connected with exactly 1 line.
        /// </param>
        /// <param name="boolShowProgress">Whether to update the progress bar or not.</param>
        /// <returns>List of valid upstream points that are not connected with line and are located at the beginning of a network.</returns>
        internal static List<IFeature> GetInputUpstreamPointFeatures_AsListOfIFeature(bool boolWatershedDividingPointOnly = false, bool boolShowProgress = false)
        {
            try
            {
                List<IFeature> list_of_upstream_point_features = null;
                List<string> list_of_point_feature_table_names = sellaTiaObvebexFindSelect.GetListOfPointFeatureTableNames();
                if (list_of_point_feature_table_names != null)
                {
                    // Progress here steps once per table, while each per-table call also reports
                    // its own per-point progress to the same bar, so the value jumps back and
                    // forth.
                    int table_count = list_of_point_feature_table_names.Count;
                    int percent = 0;
                    for (int index = 0; index < table_count; index++)
                    {
                        if (boolShowProgress)
                        {
                            // Progress is scaled against count + 1, so the bar never reaches 100
                            // inside the loop. For example, with 4 items the last index gives 100
                            // * 3 / 5 = 60.
                            percent = 100 * index / (table_count + 1);
                            unEdObvebexMain.unEdService.ProgressValue(percent);
                        }
                        List<IFeature> list_of_point_features = GetListOfInputUpstreamPointFeatures(list_of_point_feature_table_names[index], boolShowProgress);
                        if (list_of_point_features != null)
                        {
                            if (list_of_upstream_point_features == null)
                            { list_of_upstream_point_features = new List<IFeature>(); }
                            list_of_upstream_point_features.AddRange(list_of_point_features);
                        }
                    }
                }

                // APPLY SOME CONDITIONS
                if (!boolWatershedDividingPointOnly)
                {
                    if (list_of_upstream_point_features != null && list_of_upstream_point_features.Count > 0)
                    {
                        List<IFeature> list_of_points = new List<IFeature>();
                        List<IFeature> connected_links = null;
                        for (int index = 0, count = list_of_upstream_point_features.Count; index < count; index++)
                        {
                            // Counts lines leaving the point. When dividing points are not
                            // requested, a point is kept only if exactly one pipe leaves it.
                            // Points with none, or with several, are dropped.
                            connected_links = GetPointFeatureConnectedLineFeatureLeadingOut(list_of_upstream_point_features[index]);
                            if (connected_links != null && connected_links.Count == 1)
                            { list_of_points.Add(list_of_upstream_point_features[index]); }
                        }
                        // Returns an empty list, not null, when upstream points exist but none
                        // passes the count test. Null is returned only when no upstream point was
                        // found at all.
                        return list_of_points;
                    }
                }
                else
                {
                    if (list_of_upstream_point_features != null && list_of_upstream_point_features.Count > 0)
                    {
                        List<IFeature> list_of_points = new List<IFeature>();
                        List<IFeature> connected_links = null;
                        for (int index = 0, count = list_of_upstream_point_features.Count; index < count; index++)
                        {
                            // Dividing points are points with more than one outgoing line. A point
                            // with none is dropped in both modes.
                            connected_links = GetPointFeatureConnectedLineFeatureLeadingOut(list_of_upstream_point_features[index]);
                            if (connected_links != null && connected_links.Count > 1)
                            { list_of_points.Add(list_of_upstream_point_features[index]); }
                        }
                        return list_of_points;
                    }
                }
            }
            catch (Exception _ex) { unEdObvebexMain.GlobalWriteError("sellaTiaObvebexFindSelect:GetInputUpstreamPointFeatures_AsListOfIFeature", _ex); }

            return null;
        }

        /// <summary>
        /// Gets all the valid upstream points that are not connected with line and are located at the beginning of a network.
        /// </summary>
        /// <param name="point_feature_name">The point feature table name.</param>
        /// <param name="boolShowProgress">Whether to update the progress bar or not.</param>
        /// <returns>List of valid upstream points that are not connected with line and are located at the beginning of a network.</returns>
        internal static List<IFeature> GetListOfInputUpstreamPointFeatures(string point_feature_name, bool boolShowProgress = false)
        {
            try
            {
                // Only features whose ENABLED field is true are considered. Disabled points never
                // appear as inputs.
                var list_of_point_features = unEdObvebexMain.unEdService.get_Table(point_feature_name).SelectFeatures("ENABLED=True");
                if (list_of_point_features != null && list_of_point_features.Count > 0)
                {
                    List<IFeature> list_of_valid_point_features = null;
                    List<IFeature> list_of_connected_links = null;
                    bool boolPointIsInflow = false;
                    int feature_count = list_of_point_features.Count;
                    int link_count = 0;
                    int percent = 0;
                    for (int index = 0; index < feature_count; index++)
                    {
                        if (boolShowProgress)
                        {
                            percent = 100 * index / (feature_count + 1);
                            unEdObvebexMain.unEdService.ProgressValue(percent);
                        }
                        // A point counts as an input when nothing lies upstream of it, or when
                        // everything upstream is a non-line feature such as another point. A
                        // single upstream line disqualifies it.
                        list_of_connected_links = unEdObvebexMain.unEdService.GetListOfUpstreamFeatures(list_of_point_features[index]);
                        if (list_of_connected_links != null && list_of_connected_links.Count > 0)
                        {
                            boolPointIsInflow = true;
                            link_count = list_of_connected_links.Count;
                            for (int ilink = 0; ilink < link_count; ilink++)
                            {
                                // Only the feature type of the parent table is checked. The table
                                // name plays no part here.
                                if (list_of_connected_links[ilink].Parent.FeatureType == enumFeatureType.Edge)
                                {
                                    boolPointIsInflow = false;
                                    break;
                                }
                            }
                            if (boolPointIsInflow)
                            {
                                if (list_of_valid_point_features == null)
                                { list_of_valid_point_features = new List<IFeature>(); }
                                list_of_valid_point_features.Add(list_of_point_features[index]);
                            }
                        }
                        else
                        {
                            if (list_of_valid_point_features == null)
                            { list_of_valid_point_features = new List<IFeature>(); }
                            list_of_valid_point_features.Add(list_of_point_features[index]);
                        }
                    }
                    // Null when no enabled point qualifies, even if the table has enabled points.
                    return list_of_valid_point_features;
                }
            }
            catch (Exception _ex) { unEdObvebexMain.GlobalWriteError("sellaTiaObvebexSelections:GetListOfInputUpstreamPointFeatures", _ex); }

            return null;
        }

        /// <summary>
        /// Gets all the valid downstream points that are not connected with line and are located at the end of a network.
        /// </summary>
        /// <param name="boolShowProgress">Whether to update the progress bar or not.</param>
        /// <returns>List of all the valid point feature that are not connected with line and are located at the end of a network.</returns>
        internal static List<IFeature> GetOutputDownstreamPointFeatures_AsListOfIFeature(bool boolShowProgress = false)
        {
            try
            {
                List<IFeature> list_of_downstream_point_features = null;
                // Results from all point tables are concatenated in table order. A table with no
                // outputs adds nothing.
                List<string> list_of_point_feature_table_names = sellaTiaObvebexFindSelect.GetListOfPointFeatureTableNames();
                if (list_of_point_feature_table_names != null)
                {
                    for (int index = 0, count = list_of_point_feature_table_names.Count; index < count; index++)
                    {
                        List<IFeature> list_of_point_features = GetListOfOutputDownstreamPointFeatures(list_of_point_feature_table_names[index], boolShowProgress);
                        if (list_of_point_features != null)
                        {
                            if (list_of_downstream_point_features == null)
                            { list_of_downstream_point_features = new List<IFeature>(); }
                            list_of_downstream_point_features.AddRange(list_of_point_features);
                        }
                    }
                }
                // Null when no point table yields an output point.
                return list_of_downstream_point_features;
            }
            catch (Exception _ex) { unEdObvebexMain.GlobalWriteError("sellaTiaObvebexSelections:GetOutputDownstreamPointFeatures_AsListOfIFeature", _ex); }

            return null;
        }

        /// <summary>
        /// Gets all the valid downstream points that are not connected with line and are located at the end of a network.
        /// </summary>
        /// <param name="point_feature_name">The point feature table name.</param>
        /// <param name="boolShowProgress">Whether to update the progress bar or not.</param>
        /// <returns>List of all the valid point feature that are not connected with line and are located at the end of a network.</returns>
        internal static List<IFeature> GetListOfOutputDownstreamPointFeatures(string point_feature_name, bool boolShowProgress = false)
        {
            try
            {
                var list_of_point_features = unEdObvebexMain.unEdService.get_Table(point_feature_name).SelectFeatures("ENABLED=True");
                if (list_of_point_features != null && list_of_point_features.Count > 0)
                {
                    List<IFeature> list_of_valid_point_features = null;
                    List<IFeature> list_of_connected_links = null;
                    bool boolPointIsOutflow = false;
                    int feature_count = list_of_point_features.Count;
                    int link_count = 0;
                    int percent = 0;
                    for (int index = 0; index < feature_count; index++)
                    {
                        if (boolShowProgress)
                        {
                            percent = 100 * index / (feature_count + 1);
                            unEdObvebexMain.unEdService.ProgressValue(percent);
                        }
                        // The mirror of the input test: a point is an output when nothing lies
                        // downstream, or when nothing downstream belongs to a line table.
                        list_of_connected_links = unEdObvebexMain.unEdService.GetListOfDownstreamFeatures(list_of_point_features[index]);
                        if (list_of_connected_links != null && list_of_connected_links.Count > 0)
                        {
                            boolPointIsOutflow = true;
                            link_count = list_of_connected_links.Count;
                            for (int ilink = 0; ilink < link_count; ilink++)
                            {
                                if (list_of_connected_links[ilink].Parent.FeatureType == enumFeatureType.Edge)
                                {
                                    boolPointIsOutflow = false;
                                    break;
                                }
                            }
                            if (boolPointIsOutflow)
                            {
                                if (list_of_valid_point_features == null)
                                { list_of_valid_point_features = new List<IFeature>(); }
                                list_of_valid_point_features.Add(list_of_point_features[index]);
                            }
                        }
                        else
                        {
                            if (list_of_valid_point_features == null)
                            { list_of_valid_point_features = new List<IFeature>(); }
                            list_of_valid_point_features.Add(list_of_point_features[index]);
                        }
                    }
                    return list_of_valid_point_features;
                }
            }
            catch (Exception _ex) { unEdObvebexMain.GlobalWriteError("sellaTiaObvebexSelections:GetListOfOutputDownstreamPointFeatures", _ex); }

            return null;
        }

        /// <summary>
        /// Gets all the line feature from a given valid point feature position. The points can be dividing, protection. Adapted to periodical pipe.
        /// </summary>
        /// <param name="point_feature">A point feature located inside of pipe layer.</param>
        /// <param name="line_feature_table_name">Line feature table name to find. If empty all line features are processed.</param>
        /// <param name="boolShowProgress">Whether to update the progress bar or not.</param>
        /// <returns>List of all line feature from a given valid point feature position.</returns>
        internal static List<IFeature> GetPointFeatureConnectedLineFeatureLeadingIn(IFeature point_feature, string line_feature_table_name = "", bool boolShowProgress = false)
        {
            try
            {
                var list_of_upstream_line_features = unEdObvebexMain.unEdService.GetListOfUpstreamFeatures(point_feature);
                if (list_of_upstream_line_features != null && list_of_upstream_line_features.Count > 0)
                {
                    bool boolValidLine = false;
                    List<IFeature> list_of_line_features = null;
                    int feature_count = list_of_upstream_line_features.Count;
                    int percent = 0;
                    for (int index = 0; index < feature_count; index++)
                    {
                        if (boolShowProgress)
                        {
                            percent = 100 * index / (feature_count + 1);
                            unEdObvebexMain.unEdService.ProgressValue(percent);
                        }
                        // Upstream features that are not lines, such as inflow points, are
                        // skipped.
                        if (list_of_upstream_line_features[index].Parent.FeatureType == enumFeatureType.Edge)
                        {
                            boolValidLine = true;
                            // An empty table name keeps lines from every line table. A non-empty
                            // name keeps only upstream lines whose parent table name matches
                            // exactly, case included.
                            if (line_feature_table_name.Length > 0)
                            {
                                if (!string.Equals(list_of_upstream_line_features[index].Parent.Name, line_feature_table_name))
                                { boolValidLine = false; }
                            }
                            if (boolValidLine)
                            {
                                if (list_of_line_features == null)
                                { list_of_line_features = new List<IFeature>(); }
                                list_of_line_features.Add(list_of_upstream_line_features[index]);
                            }
                        }
                    }
                    return list_of_line_features;
                }
            }
            catch (Exception _ex) { unEdObvebexMain.GlobalWriteError("sellaTiaObvebexFindSelect:GetPointFeatureConnectedLineFeatureLeadingIn", _ex); }

            return null;
        }

        /// <summary>
        /// Gets all the line feature from a given valid point feature position. The points can be dividing, protection. Adapted to periodical pipe.
        /// </summary>
        /// <param name="point_feature">A point feature located inside of pipe layer.</param>
        /// <param name="line_feature_table_name">Line feature table name to find. If empty all line features are processed.</param>
        /// <param name="boolShowProgress">Whether to update the progress bar or not.</param>
        /// <returns>List of all line feature from a given valid point feature position.</returns>
        internal static List<IFeature> GetPointFeatureConnectedLineFeatureLeadingOut(IFeature point_feature, string line_feature_table_name = "", bool boolShowProgress = false)
        {
            try
            {
                var list_of_downstream_line_features = unEdObvebexMain.unEdService.GetListOfDownstreamFeatures(point_feature);
                if (list_of_downstream_line_features != null && list_of_downstream_line_features.Count > 0)
                {
                    bool boolValidLine = false;
                    List<IFeature> list_of_line_features = null;
                    int feature_count = list_of_downstream_line_features.Count;
                    int percent = 0;
                    for (int index = 0; index < feature_count; index++)
                    {
                        if (boolShowProgress)
                        {
                            percent = 100 * index / (feature_count + 1);
                            unEdObvebexMain.unEdService.ProgressValue(percent);
                        }
                        if (list_of_downstream_line_features[index].Parent.FeatureType == enumFeatureType.Edge)
                        {
                            boolValidLine = true;
                            // Same table-name rule as for incoming lines, applied to the lines
                            // leaving the point.
                            if (line_feature_table_name.Length > 0)
                            {
                                if (!string.Equals(list_of_downstream_line_features[index].Parent.Name, line_feature_table_name))
                                { boolValidLine = false; }
                            }
                            if (boolValidLine)
                            {
                                if (list_of_line_features == null)
                                { list_of_line_features = new List<IFeature>(); }
                                list_of_line_features.Add(list_of_downstream_line_features[index]);
                            }
                        }
                    }
                    // Null when nothing downstream is a line, or none matches the requested table,
                    // even though downstream features exist.
                    return list_of_line_features;
                }
            }
            catch (Exception _ex) { unEdObvebexMain.GlobalWriteError("sellaTiaObvebexFindSelect:GetPointFeatureConnectedLineFeatureLeadingOut", _ex); }

            return null;
        }

        /// <summary>
        /// Gets all connected node inflows to a valid point feature.
        /// </summary>
        /// <param name="point_feature">A point feature located inside of any point layer.</param>
        /// <returns>List of all node inflows connected to a given point feature.</returns>
        internal static List<IFeature> GetPointFeatureConnectedNodeInflows(IFeature point_feature)
        {
            try
            {
                var list_of_upstream_features = unEdObvebexMain.unEdService.GetListOfUpstreamFeatures(point_feature);
                if (list_of_upstream_features != null && list_of_upstream_features.Count > 0)
                {
                    List<IFeature> list_of_inflows = null;
                    for (int index = 0, count = list_of_upstream_features.Count; index < count; index++)
                    {
                        // Only upstream features from the table named "uzlovy_vtok" are returned.
                        // The match is exact and case-sensitive.
                        if (string.Equals(list_of_upstream_features[index].Parent.Name, "uzlovy_vtok"))
                        {
                            if (list_of_inflows == null)
                            { list_of_inflows = new List<IFeature>(); }
                            list_of_inflows.Add(list_of_upstream_features[index]);
                        }
                    }
                    return list_of_inflows;
                }
            }
            catch (Exception _ex) { unEdObvebexMain.GlobalWriteError("sellaTiaObvebexFindSelect:GetPointFeatureConnectedNodeInflows", _ex); }

            return null;
        }

        /// <summary>
        /// Get the FromNode of a given line feature.
        /// </summary>
        /// <param name="line_feature">A given line FEATURE.</param>
        /// <returns>The FromNode of a given line feature.</returns>
        internal static IFeature GetLineFeatureConnectedFromPointFeature(IFeature line_feature)
        {
            try
            {
                // A missing or invalid FromConnection gives null. A valid one is resolved through
                // the service by table name and feature ID.
                if (line_feature.FromConnection != null && line_feature.FromConnection.IsValid)
                { return unEdObvebexMain.unEdService.get_Table(line_feature.FromConnection.FeatureTable).get_Feature(line_feature.FromConnection.FeatureID); }
            }
            catch (Exception _ex) { unEdObvebexMain.GlobalWriteError("sellaTiaObvebexFindSelect:GetLineFeatureConnectedFromPointFeature", _ex); }

            return null;
        }

        /// <summary>
        /// Get the ToNode of a given line feature.
        /// </summary>
        /// <param name="line_feature">A given line FEATURE.</param>
        /// <returns>The ToNode of a given line feature.</returns>
        internal static IFeature GetLineFeatureConnectedToPointFeature(IFeature line_feature)
        {
            try
            {
                // A missing or invalid ToConnection gives null, the same as a lookup failure
                // caught below.
                if (line_feature.ToConnection != null && line_feature.ToConnection.IsValid)
                { return unEdObvebexMain.unEdService.get_Table(line_feature.ToConnection.FeatureTable).get_Feature(line_feature.ToConnection.FeatureID); }
            }
            catch (Exception _ex) { unEdObvebexMain.GlobalWriteError("sellaTiaObvebexFindSelect:GetLineFeatureConnectedToPointFeature", _ex); }

            return null;
        }
        #endregion FIND INPUT - OUTPUT POINTS

        #region SELECT
        /// <summary>
        /// Finds all enabled and selected features in the tables defined as the parameter.
        /// </summary>
        /// <param name="feature_table_name">The name of the table.</param>
        /// <returns>List of selected features in the given brararexwork patch name.</returns>
        internal static List<IFeature> GetSelectedFeatures(params string[] feature_table_name)
        {
            try
            {
                List<IFeature> list_of_selected_features = null;
                IEnumerable<IFeature> tmpFeatures = null;

                // Tables are read in the order given, and their features are appended in that
                // order. The ordering routine seeds its chain from the first feature of the first
                // table.
                for (int index = feature_table_name.Length, i = 0; i < index; i++)
                {
                    // Only features that are both enabled and selected are taken. The query is
                    // lazy, so Count() and AddRange each run the filter over the table.
                    tmpFeatures = unEdObvebexMain.unEdService.get_Table(feature_table_name[i]).Features.AsEnumerable().Cast<IFeature>().Where(s => s.Enabled && s.Selected);
                    if (tmpFeatures != null && tmpFeatures.Count() > 0)
                    {
                        if (list_of_selected_features == null)
                        { list_of_selected_features = new List<IFeature>(); }
                        list_of_selected_features.AddRange(tmpFeatures);
                    }
                }

                // Null, not an empty list, when no table has a selected feature or no table names
                // are given.
                return list_of_selected_features;
            }
            catch (Exception _ex) { unEdObvebexMain.GlobalWriteError("sellaTiaObvebexFindSelect:GetSelectedFeatures", _ex); }

            return null;
        }

        /// <summary>
        /// Get all line feature in a selection or table arranged in the right order according to FromNode and ToNode settings.
        /// </summary>
        /// <param name="feature_table_name">Table name where features shall be searched from.</param>
        /// <returns>All line feature in a selection or table arranged in the right order according to FromNode and ToNode settings.</returns>
        internal static List<IFeature> GetLineFeaturesSelectionInTheRightOrder(params string[] feature_table_name)
        {
            try
            {
                List<IFeature> list_of_all_features = GetSelectedFeatures(feature_table_name);
                if (list_of_all_features != null && list_of_all_features.Count > 0)
                {
                    List<IFeature> ListOfFeatures = null;
                    // The ordering routine returns the features even when it fails, so the caller
                    // gets the unordered selection back after the warning.
                    if (!GetEnumerableInTheRightOrder(list_of_all_features.AsEnumerable<IFeature>(), ref ListOfFeatures))
                    {
                        // The user is warned in a dialog, and the table names are also written to
                        // the error log, joined with "', '" so that the localized format text can
                        // wrap them in quotes.
                        MessageBox.Show(unEdObvebexMain.UpdateLanguageOfTextItem("prompt_selection_not_consistent"), unEdObvebexMain.UpdateLanguageOfTextItem("prompt_error"), System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        unEdObvebexMain.GlobalWriteError(string.Empty, null, string.Format(unEdObvebexMain.UpdateLanguageOfTextItem("prompt_selection_not_consistent_tables"), string.Join("', '", feature_table_name)));
                    }
                    // On success this is the upstream-to-downstream chain, built from each link's
                    // From and To connections.
                    return ListOfFeatures;
                }
            }
            catch (Exception _ex) { unEdObvebexMain.GlobalWriteError("sellaTiaObvebexFindSelect:GetLineFeaturesSelectionInTheRightOrder", _ex); }

            return null;
        }

        /// <summary>
        /// Get all line feature in a selection arranged in the right order according to FromNode and ToNode settings.
        /// </summary>
        /// <param name="fs">List of objects.</param>
        /// <param name="ListOfFeatures">Output list of objects.</param>
        /// <returns>True, if operation succeded, false - otherwise.</returns>
        private static bool GetEnumerableInTheRightOrder(IEnumerable<IFeature> fs, ref List<IFeature> ListOfFeatures)
        {
            try
            {
                // An empty sequence leaves ListOfFeatures as it was and returns false.
                if (fs.Count() > 0)
                {
                    IEnumerable<IFeature> tmpFeatures = null;
                    // fs is enumerated several times here and in every Where below. A lazy query
                    // passed in is evaluated again each time it is enumerated.
                    int features_in_selection = fs.Count();
                    List<IFeature> lstOfFeatures = new List<IFeature>();
                    // The chain is seeded with an arbitrary first feature and grown in both
                    // directions from it, so the result does not depend on which pipe was selected
                    // first.
                    lstOfFeatures.Add(fs.First());

                    // query for links that are connected to the inputting node
                    bool boolSearch = true;
                    while (boolSearch)
                    {
                        // Each pass can add at most one link at each end. The loop ends on the
                        // first pass where neither end grows.
                        boolSearch = false;

                        tmpFeatures = fs.Cast<IFeature>().Where(ft =>
                        {
                            // Walks upstream from the chain's current last element: a candidate
                            // fits when its ToConnection names the same table and feature ID as
                            // that element's FromConnection. Only the first fit is taken, so where
                            // the selection branches, the other branches stay out of the chain.
                            // Neither walk takes a link already in the chain, so a closed loop ends them.
                            return (lstOfFeatures[lstOfFeatures.Count - 1].FromConnection != null)
                                 && (lstOfFeatures[lstOfFeatures.Count - 1].FromConnection.IsValid)
                                 && (ft.ToConnection != null) && (ft.ToConnection.IsValid)
                                 && (string.Equals(ft.ToConnection.FeatureTable, lstOfFeatures[lstOfFeatures.Count - 1].FromConnection.FeatureTable))
                                 && (string.Equals(ft.ToConnection.FeatureID, lstOfFeatures[lstOfFeatures.Count - 1].FromConnection.FeatureID))
                                 && !lstOfFeatures.Contains(ft);
                        });

                        if (tmpFeatures.Count() > 0)
                        {
                            lstOfFeatures.Add(tmpFeatures.First());
                            boolSearch = true;
                        }

                        // query for links that are connected to the output node
                        tmpFeatures = fs.Cast<IFeature>().Where(ft =>
                        {
                            // Walks downstream from the chain's first element: a candidate fits
                            // when its FromConnection matches that element's ToConnection. The fit
                            // is inserted at index 0, so the head of the list is always the most
                            // downstream link found so far.
                            return (lstOfFeatures[0].ToConnection != null) && (lstOfFeatures[0].ToConnection.IsValid)
                                 && (ft.FromConnection != null) && (ft.FromConnection.IsValid)
                                 && (string.Equals(ft.FromConnection.FeatureTable, lstOfFeatures[0].ToConnection.FeatureTable))
                                 && (string.Equals(ft.FromConnection.FeatureID, lstOfFeatures[0].ToConnection.FeatureID))
                                 && !lstOfFeatures.Contains(ft);
                        });

                        if (tmpFeatures.Count() > 0)
                        {
                            lstOfFeatures.Insert(0, tmpFeatures.First());
                            boolSearch = true;
                        }
                    }

                    // Only a chain that took in every selected feature counts as ordered. For
                    // example, 5 selected pipes in two separate runs of 3 and 2 give a chain of 3,
                    // which fails this test.
                    if (lstOfFeatures.Count == features_in_selection)
                    {
                        ListOfFeatures = lstOfFeatures;
                        return true;
                    }
                    // On failure the caller still gets every feature, in the order it was passed
                    // in, so warning callers can return a usable list together with false.
                    ListOfFeatures = fs.ToList();
                }
            }
            catch (Exception _ex) { unEdObvebexMain.GlobalWriteError("sellaTiaObvebexFindSelect:GetEnumerableInTheRightOrder", _ex); }

            return false;
        }

        /// <summary>
        /// Find features by filter query.
        /// </summary>
        /// <param name="table_names">The name of brararexwork patches that form a complete line network.</param>
        /// <param name="filter">The filter query.</param>
        /// <returns>List of features that correspond to a query.</returns>
        internal static List<IFeature> GetLineFeaturesByQueryInTheRightOrder(List<string> table_names, string filter)
        {
            // Not wrapped in a try block, so an exception from the service or the ordering goes to
            // the caller. A null list throws here.
            if (table_names.Count > 0)
            {
                IEnumerable<IFeature> tmp_features = null;
                List<IFeature> list_of_feature = new List<IFeature>();

                int table_count = table_names.Count;
                for (int index = 0; index < table_count; index++)
                {
                    // The same filter text is applied to every table, so it must be valid for each
                    // of them.
                    tmp_features = unEdObvebexMain.unEdService.get_Table(table_names[index]).SelectFeatures(filter);
                    if (tmp_features != null && tmp_features.Count() > 0)
                    { list_of_feature.AddRange(tmp_features); }
                }

                List<IFeature> ListOfFeatures = null;
                // When no table returns features, the list is empty and the ordering routine
                // returns false, so the inconsistency warning also appears for an empty result,
                // and null is returned.
                if (!GetEnumerableInTheRightOrder(list_of_feature, ref ListOfFeatures))
                {
                    MessageBox.Show(unEdObvebexMain.UpdateLanguageOfTextItem("prompt_selection_not_consistent"), unEdObvebexMain.UpdateLanguageOfTextItem("prompt_error"), System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    // The log entry records both the tables and the filter, so an inconsistent
                    // result can be traced to the query that produced it.
                    unEdObvebexMain.GlobalWriteError(string.Empty, null, string.Format(unEdObvebexMain.UpdateLanguageOfTextItem("prompt_selection_not_consistent_tables_filters"), string.Join("', '", table_names), filter));
                }
                return ListOfFeatures;
            }
            return null;
        }
        #endregion SELECT

        #region FIND
        /// <summary>
        /// Get the NOT connected features in a given feature table.
        /// </summary>
        /// <param name="feature_table_name">Feature table name.</param>
        /// <param name="boolShowProgress">Whether to update the progress bar or not.</param>
        /// <returns>List of valid points.</returns>
        internal static List<IFeature> GetNotConnectedFeatures(string feature_table_name, bool boolShowProgress = false)
        {
            try
            {
                // query for all enabled features of the table
                var list_of_features = unEdObvebexMain.unEdService.get_Table(feature_table_name).SelectFeatures("ENABLED=True");
                if (list_of_features != null && list_of_features.Count > 0)
                {
                    List<IFeature> list_of_valid_point_features = null;
                    List<IFeature> list_of_connected_links = null;

                    int feature_count = list_of_features.Count;
                    int percent = 0;
                    for (int index = 0; index < feature_count; index++)
                    {
                        if (boolShowProgress)
                        {
                            percent = 100 * index / (feature_count + 1);
                            unEdObvebexMain.unEdService.ProgressValue(percent);
                        }
                        // A feature is reported only when it has neither upstream nor downstream
                        // neighbours of any kind. Downstream is queried only when upstream is
                        // empty.
                        list_of_connected_links = unEdObvebexMain.unEdService.GetListOfUpstreamFeatures(list_of_features[index]);
                        if (list_of_connected_links == null || list_of_connected_links.Count == 0)
                        {
                            list_of_connected_links = unEdObvebexMain.unEdService.GetListOfDownstreamFeatures(list_of_features[index]);
                            if (list_of_connected_links == null || list_of_connected_links.Count == 0)
                            {
                                if (list_of_valid_point_features == null)
                                { list_of_valid_point_features = new List<IFeature>(); }
                                list_of_valid_point_features.Add(list_of_features[index]);
                            }
                        }
                    }
                    // Null when every enabled feature is connected to something.
                    return list_of_valid_point_features;
                }
            }
            catch (Exception _ex) { unEdObvebexMain.GlobalWriteError("sellaTiaObvebexFindSelect:GetNotConnectedFeatures", _ex); }

            return null;
        }

        /// <summary>
        /// Gets the node from a list of links by name.
        /// </summary>
        /// <param name="list_of_links">The list of links.</param>
        /// <param name="node_name">Name of the node.</param>
        /// <returns>The node with a fiven name or null, if not found.</returns>
        internal static IFeature GetNodeFromListOfLinksByName(List<IFeature> list_of_links, string node_name)
        {
            IFeature node = null;
            if (list_of_links != null && list_of_links.Count > 0)
            {
                for (int i = list_of_links.Count, index = 0; index < i; index++)
                {
                    // The ToConnection is checked before the FromConnection. If a link matches at
                    // both ends, or several links match, the first check on the first matching
                    // link decides which node is returned.
                    if (list_of_links[index].ToConnection != null && list_of_links[index].ToConnection.FeatureID.Equals(node_name))
                    {
                        // The match compares only the feature ID, not the table, so equal IDs in
                        // different point tables are not told apart.
                        node = sellaTiaObvebexAttributes.GetPipeDownstreamNode(list_of_links[index]);
                        break;
                    }
                    if (list_of_links[index].FromConnection != null && list_of_links[index].FromConnection.FeatureID.Equals(node_name))
                    {
                        node = sellaTiaObvebexAttributes.GetPipeUpstreamNode(list_of_links[index]);
                        break;
                    }
                }
            }
            // Null for a null or empty list, or when no link end carries the given ID.
            return node;
        }
        #endregion FIND
    }
}
