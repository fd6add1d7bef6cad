/*
 * Reads and writes attribute columns of cross-section, reach, junction, line, node and pipe
 * features through each feature's DataRow. A DBNull column maps to a sentinel: NULL_VALUE for
 * numbers and an empty string for text. Setters reverse this, so passing the sentinel or an empty
 * string clears the column back to DBNull. Cross-section geometry is turned into station/elevation
 * arrays by summing vertex-to-vertex distances. The full variant also tags vertexes that have a
 * junction of the "r_junction" table lying on them, and re-bases stations on the begin junction.
 * The reach and pipe getters fall back to geometry or to the connected node when their own column
 * is empty, unless direct_value is true.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using sellaTia.TypeLib;
using sellaTia.Common;

namespace sellaTia.Brararex.Welratia
{
    internal static class unEdObvebexAttributes
    {
        /// <summary>
        /// Sentinel for "no value". Float getters return it converted to float (2147483648f). Float
        /// setters compare against the same converted value, so any float equal to it clears the
        /// column. GetNodeShape returns it as the exact int.
        /// </summary>
        public const int NULL_VALUE = int.MaxValue;

        // r_cross_section

        internal static float GetCrossSectionStationing(IFeature cross_section)
        {
            // The DBNull check must come first, because Convert.ToSingle throws on DBNull instead
            // of returning a default.
            if (cross_section.DataRow["chainage"] is DBNull)
                return NULL_VALUE;
            return Convert.ToSingle(cross_section.DataRow["chainage"]);
        }

        /// <summary>
        /// Calling this without a value clears the column, since the default is the sentinel.
        /// </summary>
        internal static void SetCrossSectionStationing(IFeature cross_section, float value = NULL_VALUE)
        {
            if (value == NULL_VALUE)
                cross_section.DataRow["chainage"] = DBNull.Value;
            else
                cross_section.DataRow["chainage"] = value;
        }

        internal static string GetCrossSectionRiverName(IFeature cross_section)
        {
            if (cross_section.DataRow["c_r_river"] is DBNull)
                return string.Empty;
            return (string)cross_section.DataRow["c_r_river"];
        }

        internal static void SetCrossSectionRiverName(IFeature cross_section, string value = "")
        {
            // Only an empty string clears the column; whitespace is stored as given.
            if (value.Length < 1)
                cross_section.DataRow["c_r_river"] = DBNull.Value;
            else
                cross_section.DataRow["c_r_river"] = value;
        }

        internal static string GetCrossSectionDescription(IFeature cross_section)
        {
            if (cross_section.DataRow["description"] is DBNull)
                return string.Empty;
            return (string)cross_section.DataRow["description"];
        }

        internal static void SetCrossSectionDescription(IFeature cross_section, string value = "")
        {
            if (value.Length < 1)
                cross_section.DataRow["description"] = DBNull.Value;
            else
                cross_section.DataRow["description"] = value;
        }

        /// <summary>
        /// Lowest vertex elevation of the cross-section. It is NULL_VALUE when the geometry has no
        /// vertexes, because the arrays then stay null.
        /// </summary>
        internal static float GetCrossSectionLowerLevel(IFeature cross_section)
        {
            float[] x = null;
            float[] z = null;
            FillCrossSectionXZSpecification(cross_section, ref x, ref z);
            if (z != null && z.Length > 0)
                return z.Min();
            return NULL_VALUE;
        }

        /// <summary>
        /// Highest vertex elevation, with the same NULL_VALUE fallback as the lower level.
        /// </summary>
        internal static float GetCrossSectionHigherLevel(IFeature cross_section)
        {
            float[] x = null;
            float[] z = null;
            FillCrossSectionXZSpecification(cross_section, ref x, ref z);
            if (z != null && z.Length > 0)
                return z.Max();
            return NULL_VALUE;
        }

        /// <summary>
        /// Horizontal width between the vertexes tagged with junction types 3 and 4 when both are
        /// present, otherwise between the first and last vertex. The shift to the begin junction in
        /// FillCrossSectionSpecification does not change this difference. Example: x = [-2, 0, 2.5,
        /// 7] with types [-1, 1, 3, 4] gives 7 - 2.5 = 4.5. The result is NULL_VALUE, as a double,
        /// when there are no vertexes.
        /// </summary>
        internal static double GetCrossSectionLength(IFeature cross_section)
        {
            float[] x = null;
            float[] z = null;
            string[] jnames = null;
            int[] jtypes = null;
            FillCrossSectionSpecification(cross_section, ref x, ref z, ref jnames, ref jtypes);
            if (x != null && x.Length > 0)
            {
                List<int> types = jtypes.ToList();
                int start_index = 0;
                int end_index = types.Count - 1;
                // IndexOf takes the first occurrence. FillCrossSectionSpecification leaves at most
                // one vertex tagged 3 and one tagged 4, because a better candidate clears the
                // earlier tag.
                if (types.Contains(3) && types.Contains(4))
                {
                    start_index = types.IndexOf(3);
                    end_index = types.IndexOf(4);
                }
                return (x[end_index] - x[start_index]);
            }
            return NULL_VALUE;
        }

        /// <summary>
        /// Same station/elevation computation as FillCrossSectionSpecification, without the
        /// junction lookup. The ref arrays are left untouched when the geometry has no vertexes.
        /// </summary>
        private static void FillCrossSectionXZSpecification(IFeature cross_section, ref float[] x, ref float[] z)
        {
            int vec_count = cross_section.GraphicObject.Vertexes.Count();
            if (vec_count > 0)
            {
                x = new float[vec_count];
                z = new float[vec_count];
                double dist = 0.0d;
                for (int i = 0; i < vec_count; i++)
                {
                    z[i] = Convert.ToSingle(cross_section.GraphicObject.Vertexes[i].Z);
                    if (i == 0)
                    {
                        x[i] = 0.0f;
                    }
                    else
                    {
                        dist = sellaTiaObvebexMain.PointToPointDistance(cross_section.GraphicObject.Vertexes[i], cross_section.GraphicObject.Vertexes[i - 1]);
                        // Each station is the previous one plus the 3D-agnostic distance returned
                        // by PointToPointDistance, rounded to 3 decimals at every step. Rounding
                        // therefore accumulates per vertex. Example: points (0,0), (3,4), (3,10)
                        // give x = 0, 5, 11.
                        x[i] = Convert.ToSingle(Math.Round(x[i - 1] + dist, 3));
                    }
                }
            }
        }

        /// <summary>
        /// Produces four parallel arrays, one entry per vertex: station, elevation, and the ID and
        /// SubType of a junction found at that vertex. An empty string and -1 mean no junction. The
        /// arrays are left untouched when the geometry has no vertexes.
        /// </summary>
        internal static void FillCrossSectionSpecification(IFeature cross_section, ref float[] x_distances, ref float[] z_elevation, ref string[] junction_names, ref int[] junction_types)
        {
            int vec_count = cross_section.GraphicObject.Vertexes.Count();
            if (vec_count > 0)
            {
                // initialize arrays
                x_distances = new float[vec_count];
                z_elevation = new float[vec_count];
                junction_names = new string[vec_count];
                junction_types = new int[vec_count];
                // obtain related junction
                List<IFeature> junctions = sellaTiaObvebexMain.sellaTiaService.get_Table("r_junction").SelectFeatures(string.Format("ENABLED=true and c_r_cross_section='{0}'", cross_section.sellaTiaID?.Replace("'", "''")));
                // loop over vertexes
                double dist = 0.0d;
                // Reused twice: first it holds a junction's invert level, then, after the loop,
                // the station of the begin vertex.
                float terrain_level = 0.0f;
                int junctions_count = 0;
                // Index of the vertex currently holding the begin (SubType 1 or 2), end (3) and
                // critical (4) junction; -1 means none yet. Each kind keeps a single vertex.
                int junc_types_begin_index = -1;
                int junc_types_end_index = -1;
                int junc_types_critical_index = -1;
                // Decides whether the junction matched at this vertex is written into the output
                // arrays.
                bool junc_types_is_ok = false;
                for (int i = 0; i < vec_count; i++)
                {
                    // X, Z
                    z_elevation[i] = Convert.ToSingle(cross_section.GraphicObject.Vertexes[i].Z);
                    if (i == 0)
                    {
                        x_distances[i] = 0.0f;
                    }
                    else
                    {
                        dist = sellaTiaObvebexMain.PointToPointDistance(cross_section.GraphicObject.Vertexes[i], cross_section.GraphicObject.Vertexes[i - 1]);
                        x_distances[i] = Convert.ToSingle(Math.Round(x_distances[i - 1] + dist, 3));
                    }
                    // relevant junctions
                    junction_names[i] = string.Empty;
                    junction_types[i] = -1;
                    if ((junctions != null) && (junctions.Count > 0))
                    {
                        junctions_count = junctions.Count;
                        for (int j = 0; j < junctions_count; j++)
                        {
                            dist = sellaTiaObvebexMain.PointToPointDistance(cross_section.GraphicObject.Vertexes[i].X, cross_section.GraphicObject.Vertexes[i].Y, junctions[j].GraphicObject.Vertexes[0].X, junctions[j].GraphicObject.Vertexes[0].Y);
                            // A junction counts as lying on the vertex when its first vertex is
                            // within 0.1 in plan (XY). Every branch below ends in break, so only
                            // the first such junction in the list is considered for a vertex, even
                            // if it is rejected.
                            if (dist < 0.1f)
                            {
                                // assert terrain level
                                junc_types_is_ok = false;
                                if ((junctions[j].SubType == 1) || (junctions[j].SubType == 2)) // junction types river passage, sluice
                                {
                                    terrain_level = GetJunctionInvertLevel(junctions[j]);
                                    // SubType 1 or 2 is accepted only when the junction has no
                                    // "dno" value or "dno" matches the vertex elevation within
                                    // 0.01. A later match replaces an earlier begin vertex only if
                                    // it is lower, and the earlier vertex's tag is then cleared.
                                    // Example: begin at vertex 2 with z = 101.2, then a match at
                                    // vertex 5 with z = 100.8, gives begin = 5 and vertex 2
                                    // untagged.
                                    if ((terrain_level == NULL_VALUE) || (Math.Abs(terrain_level - z_elevation[i]) < 0.01f))
                                    {
                                        if (junc_types_begin_index > -1)
                                        {
                                            if (z_elevation[i] < z_elevation[junc_types_begin_index])
                                            {
                                                junction_names[junc_types_begin_index] = string.Empty;
                                                junction_types[junc_types_begin_index] = -1;
                                                junc_types_begin_index = i;
                                                junc_types_is_ok = true;
                                            }
                                        }
                                        else
                                        {
                                            junc_types_begin_index = i;
                                            junc_types_is_ok = true;
                                        }
                                    }
                                }
                                else if (junctions[j].SubType == 3) // junction type reach end
                                {
                                    // End junctions keep the higher vertex instead; a lower or
                                    // equal later match is rejected.
                                    if (junc_types_end_index > -1)
                                    {
                                        if (z_elevation[i] > z_elevation[junc_types_end_index])
                                        {
                                            junction_names[junc_types_end_index] = string.Empty;
                                            junction_types[junc_types_end_index] = -1;
                                            junc_types_end_index = i;
                                            junc_types_is_ok = true;
                                        }
                                    }
                                    else
                                    {
                                        junc_types_end_index = i;
                                        junc_types_is_ok = true;
                                    }
                                }
                                else if (junctions[j].SubType == 4) // junction type critical spot
                                {
                                    // Critical junctions also keep the highest matching vertex,
                                    // clearing the previous one.
                                    if (junc_types_critical_index > -1)
                                    {
                                        if (z_elevation[i] > z_elevation[junc_types_critical_index])
                                        {
                                            junction_names[junc_types_critical_index] = string.Empty;
                                            junction_types[junc_types_critical_index] = -1;
                                            junc_types_critical_index = i;
                                            junc_types_is_ok = true;
                                        }
                                    }
                                    else
                                    {
                                        junc_types_critical_index = i;
                                        junc_types_is_ok = true;
                                    }
                                }
                                else
                                {
                                    // Any other SubType is always recorded, with no single-vertex
                                    // rule, so several vertexes may carry it.
                                    junc_types_is_ok = true;
                                }                                
                                // assign junction to terrain level
                                if (!junc_types_is_ok) break;
                                junction_names[i] = junctions[j].sellaTiaID;
                                junction_types[i] = junctions[j].SubType;
                                break;
                            }
                        }
                    }
                }
                // coordinates should be relative to the begin of hydraulic profile
                if (junc_types_begin_index >= 0)
                {
                    // Shifts all stations so that the begin vertex is at 0, which makes stations
                    // before it negative. Example: x = [0, 2, 5.5] with begin index 1 gives [-2,
                    // 0, 3.5]. Without a begin junction the stations stay relative to the first
                    // vertex.
                    terrain_level = x_distances[junc_types_begin_index];
                    for (int i = 0; i < vec_count; i++)
                    {
                        x_distances[i] = Convert.ToSingle(Math.Round((double)(x_distances[i] - terrain_level), 3));
                    }
                }
            }
        }

        // r_reach

        internal static string GetReachRiverName(string r_reach)
        {
            // Looks the reach up by its "unedid" in the table's DataTable and uses the first
            // matching row. Single quotes are doubled so that the ID can sit inside the filter
            // literal. A null ID becomes an empty literal.
            System.Data.DataRow[] rows = sellaTiaObvebexMain.sellaTiaService.get_Table("r_reach").DataTable.Select(string.Format("unedid='{0}'", r_reach?.Replace("'", "''")));
            if ((rows != null) && rows.Length >= 1 && !(rows[0]["c_r_river"] is DBNull))            
                return (string)rows[0]["c_r_river"];            
            return string.Empty;
        }

        /// <summary>
        /// Writes to the first row matching the ID; nothing changes when no row matches.
        /// </summary>
        internal static void SetReachRiverName(string r_reach, string value = "")
        {
            System.Data.DataRow[] rows = sellaTiaObvebexMain.sellaTiaService.get_Table("r_reach").DataTable.Select(string.Format("unedid='{0}'", r_reach?.Replace("'", "''")));
            if ((rows != null) && (rows.Length >= 1))
            {
                if (value.Length < 1)
                    rows[0]["c_r_river"] = DBNull.Value;
                else
                    rows[0]["c_r_river"] = value;
            }
        }

        internal static string GetReachRiverName(IFeature reach)
        {
            if (reach.DataRow["c_r_river"] == DBNull.Value)
                return string.Empty;
            return (string)reach.DataRow["c_r_river"];
        }

        internal static void SetReachRiverName(IFeature reach, string value = "")
        {
            if (value.Length < 1)
                reach.DataRow["c_r_river"] = DBNull.Value;
            else
                reach.DataRow["c_r_river"] = value;
        }

        /// <summary>
        /// A stored "length" always wins. If it is empty, the polyline length of the geometry is
        /// computed unless direct_value is true, in which case NULL_VALUE is returned.
        /// </summary>
        internal static float GetReachLength(IFeature reach, bool direct_value = false)
        {
            if (reach.DataRow["length"] != DBNull.Value)
                return Convert.ToSingle(reach.DataRow["length"]);
            if (!direct_value)
                return Convert.ToSingle(sellaTiaObvebexMain.LengthOfPolyline(reach.GraphicObject.Vertexes));
            return NULL_VALUE;
        }

        internal static void SetReachLength(IFeature reach, float value = NULL_VALUE)
        {
            if (value == NULL_VALUE)
                reach.DataRow["length"] = DBNull.Value;
            else
                reach.DataRow["length"] = value;
        }

        /// <summary>
        /// Resolves the FromConnection's table and feature ID through the service. It returns null
        /// when there is no connection or the ID is empty.
        /// </summary>
        internal static IFeature GetReachUpstreamJunction(IFeature reach)
        {
            if ((reach.FromConnection != null) && (reach.FromConnection.FeatureID.Length > 0))
                return sellaTiaObvebexMain.sellaTiaService.get_Table(reach.FromConnection.FeatureTable).get_Feature(reach.FromConnection.FeatureID);
            return null;
        }

        /// <summary>
        /// Downstream counterpart through ToConnection, with the same null cases.
        /// </summary>
        internal static IFeature GetReachDownstreamJunction(IFeature reach)
        {
            if ((reach.ToConnection != null) && (reach.ToConnection.FeatureID.Length > 0))
                return sellaTiaObvebexMain.sellaTiaService.get_Table(reach.ToConnection.FeatureTable).get_Feature(reach.ToConnection.FeatureID);
            return null;
        }

        // r_junction

        internal static string GetJunctionRiverName(IFeature juction)
        {
            if (juction.DataRow["c_r_river"] != DBNull.Value)
                return (string)juction.DataRow["c_r_river"];
            return string.Empty;
        }

        internal static void SetJunctionRiverName(IFeature junction, string value = "")
        {
            if (value.Length < 1)
                junction.DataRow["c_r_river"] = DBNull.Value;
            else
                junction.DataRow["c_r_river"] = value;
        }

        internal static string GetJunctionReachName(IFeature juction)
        {
            if (juction.DataRow["c_r_reach"] != DBNull.Value)
                return (string)juction.DataRow["c_r_reach"];
            return string.Empty;
        }

        internal static void SetJunctionReachName(IFeature junction, string value = "")
        {
            if (value.Length < 1)
                junction.DataRow["c_r_reach"] = DBNull.Value;
            else
                junction.DataRow["c_r_reach"] = value;
        }

        internal static string GetJunctionCrossSectionName(IFeature juction)
        {
            if (juction.DataRow["c_r_cross_section"] != DBNull.Value)
                return (string)juction.DataRow["c_r_cross_section"];
            return string.Empty;
        }

        internal static void SetJunctionCrossSectionName(IFeature junction, string value = "")
        {
            if (value.Length < 1)
                junction.DataRow["c_r_cross_section"] = DBNull.Value;
            else
                junction.DataRow["c_r_cross_section"] = value;
        }

        /// <summary>
        /// Reads column "dno". It is also used for nodes reached from pipes and for junction
        /// matching in FillCrossSectionSpecification.
        /// </summary>
        internal static float GetJunctionInvertLevel(IFeature juction)
        {
            if (juction.DataRow["dno"] != DBNull.Value)
                return Convert.ToSingle(juction.DataRow["dno"]);
            return NULL_VALUE;
        }

        internal static void SetJunctionInvertLevel(IFeature junction, float value = NULL_VALUE)
        {
            if (value == NULL_VALUE)
                junction.DataRow["dno"] = DBNull.Value;
            else
                junction.DataRow["dno"] = value;
        }

        internal static float GetJunctionTerrainLevel(IFeature juction)
        {
            if (juction.DataRow["teren"] != DBNull.Value)
                return Convert.ToSingle(juction.DataRow["teren"]);
            return NULL_VALUE;
        }

        internal static void SetJunctionTerrainLevel(IFeature junction, float value = NULL_VALUE)
        {
            if (value == NULL_VALUE)
                junction.DataRow["teren"] = DBNull.Value;
            else
                junction.DataRow["teren"] = value;
        }

        internal static float GetJunctionWidth(IFeature juction)
        {
            if (juction.DataRow["sirka"] != DBNull.Value)
                return Convert.ToSingle(juction.DataRow["sirka"]);
            return NULL_VALUE;
        }

        internal static void SetJunctionWidth(IFeature junction, float value = NULL_VALUE)
        {
            if (value == NULL_VALUE)
                junction.DataRow["sirka"] = DBNull.Value;
            else
                junction.DataRow["sirka"] = value;
        }

        internal static float GetJunctionStationing(IFeature junction)
        {
            if (junction.DataRow["chainage"] is DBNull)
                return NULL_VALUE;
            return Convert.ToSingle(junction.DataRow["chainage"]);
        }

        internal static void SetJunctionStationing(IFeature junction, float value = NULL_VALUE)
        {
            if (value == NULL_VALUE)
                junction.DataRow["chainage"] = DBNull.Value;
            else
                junction.DataRow["chainage"] = value;
        }

        // r_line, r_edge
        // pipe
        internal static IFeature GetLineUpstreamNode(IFeature line)
        {
            // Unlike the reach lookups, this also accepts a null line and requires a non-empty
            // table name before querying.
            if ((line != null) && (line.FromConnection != null) && (line.FromConnection.FeatureTable.Length > 0) && (line.FromConnection.FeatureID.Length > 0))
                return sellaTiaObvebexMain.sellaTiaService.get_Table(line.FromConnection.FeatureTable).get_Feature(line.FromConnection.FeatureID);
            return null;
        }

        internal static IFeature GetLineDownstreamNode(IFeature line)
        {
            if ((line != null) && (line.ToConnection != null) && (line.ToConnection.FeatureTable.Length > 0) && (line.ToConnection.FeatureID.Length > 0))
                return sellaTiaObvebexMain.sellaTiaService.get_Table(line.ToConnection.FeatureTable).get_Feature(line.ToConnection.FeatureID);
            return null;
        }

        // r_edge_node

        internal static float GetNodeWidth(IFeature uzel)
        {
            if (uzel.DataRow["sirka"] is DBNull)
                return NULL_VALUE;
            return Convert.ToSingle(uzel.DataRow["sirka"]);
        }

        internal static float GetNodeLength(IFeature uzel)
        {
            if (uzel.DataRow["delka"] is DBNull)
                return NULL_VALUE;
            return Convert.ToSingle(uzel.DataRow["delka"]);
        }

        /// <summary>
        /// Returns the exact int.MaxValue when empty, since this getter is int-typed.
        /// </summary>
        internal static int GetNodeShape(IFeature uzel)
        {
            if (uzel.DataRow["c_tvar"] is DBNull)
                return NULL_VALUE;
            return Convert.ToInt32(uzel.DataRow["c_tvar"]);
        }

        /// <summary>
        /// Any exception here, for example from a row without a "poznamka" column, is logged and
        /// turned into an empty string.
        /// </summary>
        internal static string GetNodeNote(IFeature uzel)
        {
            try
            {
                if (uzel.DataRow["poznamka"].GetType() != typeof(DBNull)) return Convert.ToString(uzel.DataRow["poznamka"]);
            }
            catch (Exception ex)
            {
                sellaTiaObvebexMain.GlobalWriteError("unEdObvebexAttributes:GetNodeNote", ex);
            }
            return string.Empty;
        }

        // r_pipe

        internal static float GetPipeUpstreamLevel(IFeature usek, bool direct_value = false)
        {
            // A stored "vtok" wins. If it is empty, the "dno" of the upstream node is used, unless
            // direct_value is true or there is no upstream node, in which case NULL_VALUE is
            // returned.
            if (usek.DataRow["vtok"] is DBNull)
            {
                if (!direct_value)
                {
                    IFeature node_from = GetLineUpstreamNode(usek);
                    if (node_from != null) return GetJunctionInvertLevel(node_from);
                }
                return NULL_VALUE;
            }
            return Convert.ToSingle(usek.DataRow["vtok"]);
        }

        internal static float GetPipeDownstreamLevel(IFeature usek, bool direct_value = false)
        {
            // Mirror of the upstream level, using "vytok" and the downstream node's "dno".
            if (usek.DataRow["vytok"] is DBNull)
            {
                if (!direct_value)
                {
                    IFeature node_from = GetLineDownstreamNode(usek);
                    if (node_from != null) return GetJunctionInvertLevel(node_from);
                }
                return NULL_VALUE;
            }
            return Convert.ToSingle(usek.DataRow["vytok"]);
        }

        /// <summary>
        /// Returns -1 rather than NULL_VALUE when empty. The value is unboxed directly, so the
        /// column has to hold an Int32.
        /// </summary>
        internal static int GetPipeProfileType(IFeature usek)
        {
            if (usek.DataRow["c_profil_typ"] is DBNull)
                return -1;
            return (int)usek.DataRow["c_profil_typ"];
        }

        internal static float GetPipeProfileWidth(IFeature usek)
        {
            if (usek.DataRow["sirka"] is DBNull)
                return NULL_VALUE;
            return Convert.ToSingle(usek.DataRow["sirka"]);
        }

        internal static float GetPipeProfileHeight(IFeature usek)
        {
            if (usek.DataRow["vyska"] is DBNull)
                return NULL_VALUE;
            return Convert.ToSingle(usek.DataRow["vyska"]);
        }
    }
}
