/*
 * Builds a longitudinal profile from the current line selection. The selected, enabled features of
 * the named line tables are gathered and handed to an ordering helper, and the ordered chain opens
 * a profile window. The transfer procedure walks that chain and writes each link's end nodes,
 * their neighbouring reach and pipe links, the link itself, optional attribute values and, when
 * adding, crossing points and section ids. Everything goes into one sellaTiaLongProfile passed by
 * ref, and node and link writes each share a private worker switched by an add/update flag.
 * Terrain breaks from a DMT plug-in can then be appended as numbered terrain nodes.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;

using sellaTia.TypeLib;
using sellaTia.LongProfile;

namespace sellaTia.Brararex.Welratia
{
	/// <summary>
	/// Stateless helpers; the only shared state is the profile object passed by ref and the
	/// crossing point list held by sellaTiaObvebexMain.
	/// </summary>
	static class sellaTiaObvebexLongitudinalSection
	{
		#region Long profile functions

		/// <summary>
		/// The status text and progress bar are started before any work, and the finally block ends
		/// them on every path, including the early return and any caught exception. Exceptions are
		/// logged through GlobalWriteError and not rethrown.
		/// </summary>
		internal static void ShowLongProfileOfSelection()
		{
			try
			{
				sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.status_creating_selection_long_prof"));
				sellaTiaObvebexMain.sellaTiaService.StartProgress();
				// Null here covers both an empty table list and a selection the ordering helper
				// rejects. In the second case the inner method has already shown its own warning,
				// and this method then shows the no-selection warning as well.
				List<IFeature> ListOfSelectedTokRad = GetLineFeaturesSelectionInTheRightOrder(unEdObvebexFindSelect.GetListOfLineSystemFeatureTableNames("river"));
				if (ListOfSelectedTokRad != null)
				{
					// The window is filled by OpenLongProf before Show, and the main form is
					// passed as its owner.
					sellaTiaObvebexLongProfDLL frmLongProfWithChart = new sellaTiaObvebexLongProfDLL
					{
						Text = sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.selection")
					};
					frmLongProfWithChart.OpenLongProf(ListOfSelectedTokRad);
					frmLongProfWithChart.Show(sellaTiaObvebexMain.sellaTiaService.GetMainForm());
				}
				else //if there isn't any line selection in line feature table show a message
				{
					MessageBox.Show(sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.prompt_no_selection_in_line_feature_table"), sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
					return;
				}
			}
			catch (Exception exc)
			{
				sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexLongitudinalSection:ShowLongProfileOfSelection", exc, string.Empty);
			}
			finally
			{
				sellaTiaObvebexMain.sellaTiaService.EndProgress();
				sellaTiaObvebexMain.sellaTiaService.ClearStatus();
			}
		}

		/// <summary>
		/// Returns null without any message when table_names is null or empty. Otherwise features
		/// that are both Enabled and Selected are appended table by table, in list order. The
		/// combined list is then reordered by GetEnumerableInTheRightOrder through its ref output.
		/// </summary>
		internal static List<IFeature> GetLineFeaturesSelectionInTheRightOrder(List<string> table_names)
		{
			if (table_names != null && table_names.Count > 0)
			{
				IFeatureTable ft_table = null;
				IEnumerable<IFeature> en_lst_selection = null;
				List<IFeature> lst_selection = new List<IFeature>();
				int count_line_ft = table_names.Count;
				for (int i = 0; i < count_line_ft; i++)
				{
					ft_table = sellaTiaObvebexMain.sellaTiaService.get_Table(table_names[i]);
					if (ft_table.Features.Count > 0)
					{
						// The Where filter is lazy, so Count() and AddRange each enumerate the
						// table's features again.
						en_lst_selection = ft_table.Features.Cast<IFeature>().AsEnumerable().Where(ft => ft.Enabled && ft.Selected);
						if (en_lst_selection.Count() > 0)
							lst_selection.AddRange(en_lst_selection);
					}
				}

				List<IFeature> lst_selection_ordered = null;
				// A false result means the selection cannot be put into one consistent order. The
				// user is warned, an error is logged and null is returned, so callers must treat
				// null as the failure case.
				if (!unEdObvebexFindSelect.GetEnumerableInTheRightOrder(lst_selection, ref lst_selection_ordered))
				{
					MessageBox.Show(sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.prompt_selection_not_consistent"), sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
					// Table names are joined with "', '", so the list ["a", "b"] becomes the text
					// a', 'b before it goes into the localized format.
					sellaTiaObvebexMain.GlobalWriteError(string.Empty, null, string.Format(sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.prompt_selection_not_consistent_tables"), string.Join("', '", table_names)));
					return null;
				}

				return lst_selection_ordered;
			}
			return null;
		}

		/// <summary>
		/// Insert values of attributes from sellaTia data to long profile data.
		/// </summary>
		/// <param name="sellaTiaLP">Long profile object</param>
		/// <param name="ListOfLinks">List of links to insert</param>
		/// <param name="is_it_update">true - update values, false - insert new values</param>
		/// <param name="Stationing">Start stationing in meters. If Stationing is not greater than 0 then don't set stationing</param>
		internal static void LongSectDataTransferProcedure(ref sellaTiaLongProfile sellaTiaLP, List<IFeature> ListOfLinks, bool is_it_update, float Stationing = 0)
		{
			// bResult is reused for each node write and only decides whether UpdateNodeData runs
			// for that node.
			bool bResult = false;
			IFeature node = null;
			List<IFeature> lst_from_connected = null;
			List<IFeature> lst_to_connected = null;
			List<IFeature> lst_rest = null;
			// Both link tables are fetched once, and every neighbour query below runs against
			// these two instances.
			IFeatureTable table_rreach = sellaTiaObvebexMain.sellaTiaService.get_Table("r_reach");
			IFeatureTable table_kusek = sellaTiaObvebexMain.sellaTiaService.get_Table("k_usek");
			List<Int32> IndexesOfBrararexCrossing = null;

			// ListOfLinks must already be in chain order. Only the first link writes the node from
			// GetLineDownstreamNode, while every link writes the node from GetLineUpstreamNode. A
			// chain of n links therefore makes n + 1 node writes when all nodes resolve.
			int ListCount = ListOfLinks.Count;
			int count_of_points = 0;
			for (int i = 0; i < ListCount; i++)
			{
				// Only the first link writes this end, because later links share it with the
				// previous link's other end.
				if (i == 0) //insert upstream js-node of the link
				{
					node = unEdObvebexAttributes.GetLineDownstreamNode(ListOfLinks[i]);
					if (node != null)
					{
						//list of rset links connected to js-node
						lst_to_connected = table_rreach.SelectFeatures(string.Format("TO_FEATURE='{0}' and TO_FEATURE_ID='{1}'", node.Parent.Name, node.sellaTiaID));
						//also add k_usek links
						lst_rest = table_kusek.SelectFeatures(string.Format("TO_FEATURE='{0}' and TO_FEATURE_ID='{1}'", node.Parent.Name, node.sellaTiaID));
						// SelectFeatures may return null. A list is created only when k_usek
						// results exist, so reach and pipe neighbours end up in one list. If both
						// queries are null the list stays null.
						if (lst_to_connected == null && lst_rest != null)
							lst_to_connected = new List<IFeature>();
						if (lst_rest != null)
							lst_to_connected.AddRange(lst_rest);
						// The current link is removed so it is not also written as a side branch
						// of its own node.
						if (lst_to_connected != null && lst_to_connected.Count > 0)
							lst_to_connected.Remove(ListOfLinks[i]);

						//list of rset links connected from js-node
						lst_from_connected = table_rreach.SelectFeatures(string.Format("FROM_FEATURE='{0}' and FROM_FEATURE_ID='{1}'", node.Parent.Name, node.sellaTiaID));
						//also add k_usek links
						lst_rest = table_kusek.SelectFeatures(string.Format("FROM_FEATURE='{0}' and FROM_FEATURE_ID='{1}'", node.Parent.Name, node.sellaTiaID));
						if (lst_from_connected == null && lst_rest != null)
							lst_from_connected = new List<IFeature>();
						if (lst_rest != null)
							lst_from_connected.AddRange(lst_rest);

						// In either mode the node writer also writes each neighbour link and that
						// link's far node, one level deep.
						if (is_it_update) //update js-node and connected links
							bResult = UpdateNodeToLongProfile(ref sellaTiaLP, node, lst_to_connected, lst_from_connected);
                        else //add js-node and connected links
							bResult = AddNodeToLongProfile(ref sellaTiaLP, node, lst_to_connected, lst_from_connected);

						if (bResult) //add data to js-node
						{
							// The first outbound neighbour, if any, becomes from_link, and the
							// current link becomes to_link.
							if (lst_from_connected != null && lst_from_connected.Count > 0)
								UpdateNodeData(ref sellaTiaLP, node, lst_from_connected[0], ListOfLinks[i]);
							else
								UpdateNodeData(ref sellaTiaLP, node, null, ListOfLinks[i]);
						}
					}
				}

				//insert down stream js-node of the link
				node = unEdObvebexAttributes.GetLineUpstreamNode(ListOfLinks[i]);
				if (node != null)
				{
					// These lists are re-queried for this node, replacing the first link's lists.
					lst_to_connected = table_rreach.SelectFeatures(string.Format("TO_FEATURE='{0}' and TO_FEATURE_ID='{1}'", node.Parent.Name, node.sellaTiaID));
					//also add k_usek links
					lst_rest = table_kusek.SelectFeatures(string.Format("TO_FEATURE='{0}' and TO_FEATURE_ID='{1}'", node.Parent.Name, node.sellaTiaID));
					if (lst_to_connected == null && lst_rest != null)
						lst_to_connected = new List<IFeature>();
					if (lst_rest != null)
						lst_to_connected.AddRange(lst_rest);
					// The next link in the chain is dropped from the inbound neighbours, because
					// its own iteration writes it in full. The guard skips this for the last link,
					// which has no successor.
					if (lst_to_connected != null && lst_to_connected.Count > 0 && i < ListCount - 1)
						lst_to_connected.Remove(ListOfLinks[i + 1]);

					lst_from_connected = table_rreach.SelectFeatures(string.Format("FROM_FEATURE='{0}' and FROM_FEATURE_ID='{1}'", node.Parent.Name, node.sellaTiaID));
					//also add k_usek links
					lst_rest = table_kusek.SelectFeatures(string.Format("FROM_FEATURE='{0}' and FROM_FEATURE_ID='{1}'", node.Parent.Name, node.sellaTiaID));
					if (lst_from_connected == null && lst_rest != null)
						lst_from_connected = new List<IFeature>();
					if (lst_rest != null)
						lst_from_connected.AddRange(lst_rest);
					// The current link is dropped from its own outbound neighbours for the same
					// reason.
					if (lst_from_connected != null && lst_from_connected.Count > 0)
						lst_from_connected.Remove(ListOfLinks[i]);

					if (is_it_update) //update js-node and connected links
						bResult = UpdateNodeToLongProfile(ref sellaTiaLP, node, lst_to_connected, lst_from_connected);
                    else //add js-node and connected links
						bResult = AddNodeToLongProfile(ref sellaTiaLP, node, lst_to_connected, lst_from_connected);

					if (bResult) //add data to js-node
					{
						// The next link in the chain is used as the outgoing link while another
						// link follows; for the last link the first remaining inbound link found
						// at the node is used instead, or nothing.
						if (i < ListCount - 1)
							UpdateNodeData(ref sellaTiaLP, node, ListOfLinks[i], ListOfLinks[i + 1]);
						else if (lst_to_connected != null && lst_to_connected.Count > 0)
							UpdateNodeData(ref sellaTiaLP, node, ListOfLinks[i], lst_to_connected[0]);
						else
							UpdateNodeData(ref sellaTiaLP, node, ListOfLinks[i], null);
					}
				}

				// The link is written only after both of its nodes. UpdateLineData then copies its
				// optional attributes, which it does for r_reach links only.
				if (is_it_update) //update tok/rad in profile
					UpdateLineToLongProfile(ref sellaTiaLP, ListOfLinks[i]);
                else //add tok/rad to profile
					AddLineToLongProfile(ref sellaTiaLP, ListOfLinks[i]);

				UpdateLineData(ref sellaTiaLP, ListOfLinks[i]);

				//add tok/rad crossings to profile
				if (!is_it_update)
				{
					// Crossings are added only in add mode. The returned values are indexes into
					// sellaTiaObvebexMain.ListOfCrossingPoints.
					IndexesOfBrararexCrossing = sellaTiaObvebexMain.GetIndexesOfCrossingPointsOnLine(ListOfLinks[i]);
					if (IndexesOfBrararexCrossing != null && IndexesOfBrararexCrossing.Count > 0)
					{
						count_of_points = IndexesOfBrararexCrossing.Count;
						for (int k = 0; k < count_of_points; k++)
							AddCrossingToLongProfile(ref sellaTiaLP, sellaTiaObvebexMain.ListOfCrossingPoints[IndexesOfBrararexCrossing[k]]);
					}

					// Section link ids are registered in chain order, one for each link.
					sellaTiaLP.AddSectionLink(ListOfLinks[i].sellaTiaID);
				}
				
				// A positive Stationing is set again on every iteration with the same value. Zero
				// or a negative value leaves stationing untouched.
				if (Stationing > 0)
					sellaTiaLP.SetStartStationing(Stationing);
			}
		}

		/// <summary>
		/// Add passes bAdd = true, while Update relies on the default false. This flag is the only
		/// difference between the two paths.
		/// </summary>
		private static bool AddNodeToLongProfile(ref sellaTiaLongProfile sellaTiaLP, IFeature node, List<IFeature> lst_of_to_connected, List<IFeature> lst_of_from_connected)
		{
			return Node_ToLongProfile(ref sellaTiaLP, node, lst_of_to_connected, lst_of_from_connected, true);
		}

		internal static bool UpdateNodeToLongProfile(ref sellaTiaLongProfile sellaTiaLP, IFeature node, List<IFeature> lst_of_to_connected, List<IFeature> lst_of_from_connected)
		{
			return Node_ToLongProfile(ref sellaTiaLP, node, lst_of_to_connected, lst_of_from_connected);
		}

		/// <summary>
		/// Writes the node itself, then each neighbour link together with its far node, and for
		/// r_junction nodes also the cross section. Neighbours are written with null neighbour
		/// lists, so the recursion stops after one level. A neighbour link is written only when its
		/// far node write succeeds. Returns false for a null node or a failed node write.
		/// </summary>
		private static bool Node_ToLongProfile(ref sellaTiaLongProfile sellaTiaLP, IFeature node, List<IFeature> lst_of_to_connected, List<IFeature> lst_of_from_connected, bool bAdd = false)
		{
			bool bResult = false;
			if (node != null)
			{
				double terrain_level = unEdObvebexAttributes.GetJunctionTerrainLevel(node);
				double invert_level = unEdObvebexAttributes.GetJunctionInvertLevel(node);

				// Non-k_uzel nodes keep NaN length, and Convert.ToSingle passes NaN through as
				// float NaN.
				double node_leng = double.NaN;
				string note = string.Empty;
				if (node.Parent.Name.Equals("k_uzel"))
					node_leng = unEdObvebexAttributes.GetNodeLength(node);

				// Non-k_uzel nodes keep type 3. For k_uzel a shape of 2 stays 2, and every other
				// shape value, for example 1 or 5, becomes 0.
				int nodeType = 3;
				if (node.Parent.Name.Equals("k_uzel"))
				{
					note = unEdObvebexAttributes.GetNodeNote(node);

					//0 = hydro_junction, 1 = pipe, 2 = channel
					nodeType = unEdObvebexAttributes.GetNodeShape(node);
					if (nodeType == 1)
						nodeType = 0;
					else if (nodeType == 2)
						nodeType = 2;
					else
						nodeType = 0;
				}

				// The position is taken from the first vertex only. The third value is depth,
				// terrain minus invert: 250.0 and 247.5 give 2.5.
				if (bAdd)
					bResult = sellaTiaLP.NodeAdd(node.sellaTiaID, node.GraphicObject.Vertexes[0].X, node.GraphicObject.Vertexes[0].Y,
						Convert.ToSingle(terrain_level), Convert.ToSingle(terrain_level - invert_level), Convert.ToSingle(node_leng),
						nodeType, note, node.Parent.Name);
				else
					bResult = sellaTiaLP.NodeUpdate(node.sellaTiaID, node.GraphicObject.Vertexes[0].X, node.GraphicObject.Vertexes[0].Y,
						Convert.ToSingle(terrain_level), Convert.ToSingle(terrain_level - invert_level), Convert.ToSingle(node_leng),
						nodeType, note, node.Parent.Name);

				if (bResult)
				{
					IFeature link = null;
					if (lst_of_to_connected != null && lst_of_to_connected.Count > 0)
					{
						foreach (IFeature connected_link in lst_of_to_connected)
						{
							// For inbound links this takes the node GetLineUpstreamNode returns.
							// For outbound links below, it takes the node GetLineDownstreamNode
							// returns.
							link = unEdObvebexAttributes.GetLineUpstreamNode(connected_link);
							if (bAdd)
							{
								if (AddNodeToLongProfile(ref sellaTiaLP, link, null, null))
									AddLineToLongProfile(ref sellaTiaLP, connected_link);
							}
							else
							{
								if (UpdateNodeToLongProfile(ref sellaTiaLP, link, null, null))
									UpdateLineToLongProfile(ref sellaTiaLP, connected_link);
							}
						}
					}
					if (lst_of_from_connected != null && lst_of_from_connected.Count > 0)
					{
						foreach (IFeature connected_link in lst_of_from_connected)
						{
							link = unEdObvebexAttributes.GetLineDownstreamNode(connected_link);
							if (bAdd)
							{
								if (AddNodeToLongProfile(ref sellaTiaLP, link, null, null))
									AddLineToLongProfile(ref sellaTiaLP, connected_link);
							}
							else
							{
								if (UpdateNodeToLongProfile(ref sellaTiaLP, link, null, null))
									UpdateLineToLongProfile(ref sellaTiaLP, connected_link);
							}
						}
					}

					//cast to profile - only for junction with cross section
					if (node.Parent.Name.Equals("r_junction"))
					{
						//get cross section
						string cs_name = unEdObvebexAttributes.GetJunctionCrossSectionName(node);
						// An empty name skips the cross section. A section with two or fewer
						// vertices is skipped as well.
						if (cs_name.Length > 0)
						{
							IFeature cs = sellaTiaObvebexMain.sellaTiaService.get_Table("r_cross_section").get_Feature(cs_name);
							if (cs != null && cs.GraphicObject.Vertexes.Count > 2)
							{
								float[] csy = null;
								float[] csh = null;
								string[] csdesc = null;
								int[] cstype = null;
								// csy is read at every vertex index, so the filled arrays must be
								// at least as long as the vertex list.
								unEdObvebexAttributes.FillCrossSectionSpecification(cs, ref csy, ref csh, ref csdesc, ref cstype);

								List<int> cstype_lst = cstype.ToList();

								//min invert level
								int min_h_index = cstype_lst.IndexOf(1);
								if (min_h_index < 0)
									min_h_index = cstype_lst.IndexOf(2);

								//max water level
								int max_h_index = cstype_lst.IndexOf(3);
								if (max_h_index < 0)
									max_h_index = cstype_lst.IndexOf(101);

								//max terrain level
								int max_t_index = cstype_lst.LastIndexOf(4);
								if (max_t_index < 0)
									max_t_index = cstype_lst.LastIndexOf(102);

								//fill cross section point type list
								List<cCrossSectionPoint> ListOfCross = new List<cCrossSectionPoint>();
								int cs_point_count = cs.GraphicObject.Vertexes.Count;
								for (int j = 0; j < cs_point_count; j++)
								{
									cCrossSectionPoint cspt = new cCrossSectionPoint(cs.GraphicObject.Vertexes[j].X, cs.GraphicObject.Vertexes[j].Y,
										Convert.ToSingle(cs.GraphicObject.Vertexes[j].Z), csy[j], 0);
									// When two indexes point to the same vertex, water level wins,
									// then invert, then terrain. Every other point keeps type 0
									// from the constructor.
									if (j == max_h_index)
										cspt.type = 1; //water level
									else if (j == min_h_index)
										cspt.type = 2; //invert level
									else if (j == max_t_index)
										cspt.type = 3; //terrain level
									ListOfCross.Add(cspt);
								}

								sellaTiaLP.NodeCrossSectionUpdate(node.sellaTiaID, ListOfCross, max_h_index, min_h_index, max_t_index);
							}
						}
					}
				}
			}
			return bResult;
		}

		/// <summary>
		/// For each optional node attribute the profile lists, two values are resolved. The
		/// in-value comes from to_link's column named by GetNodeOptionalAttributName_In, then the
		/// node's own column, then the junction invert level. The out-value does the same with
		/// from_link and the _Out name. Returns the last NodeDataUpdate result, or false when there
		/// are no attributes.
		/// </summary>
		private static bool UpdateNodeData(ref sellaTiaLongProfile sellaTiaLP, IFeature node, IFeature from_link, IFeature to_link)
		{
			bool bResult = false;
			if (node != null)
			{
				float v_d_node = 0, v_h_node = 0;
				string an_d_node = string.Empty;
                string an_h_node = string.Empty;
                List<string> lst_attrs = new List<string>();
				sellaTiaLP.GetListOfOptionalAttributes_Nodes(ref lst_attrs);
				if (lst_attrs != null && lst_attrs.Count > 0)
				{
					for (int i = 0, count_of_fields = lst_attrs.Count; i < count_of_fields; i++)
					{
						// int.MaxValue, stored as the float 2147483648, marks "not found yet". A
						// stored value equal to it would count as missing.
						v_d_node = int.MaxValue;
                        an_d_node = sellaTiaLP.GetNodeOptionalAttributName_In(lst_attrs[i]);
						if (an_d_node.Length > 0 && to_link != null)
						{
							// Both a missing column and a DBNull value fall through to the next
							// source.
							if (to_link.Parent.DataTable.Columns.Contains(an_d_node) && to_link.DataRow[an_d_node].GetType() != typeof(System.DBNull))
								v_d_node = Convert.ToSingle(to_link.DataRow[an_d_node]);
						}
						if (v_d_node == int.MaxValue)
						{
							if (node.Parent.DataTable.Columns.Contains(lst_attrs[i]) && node.DataRow[lst_attrs[i]].GetType() != typeof(System.DBNull))
								v_d_node = Convert.ToSingle(node.DataRow[lst_attrs[i]]);
						}
						if (v_d_node == int.MaxValue)
							v_d_node = unEdObvebexAttributes.GetJunctionInvertLevel(node);

						v_h_node = int.MaxValue;
                        an_h_node = sellaTiaLP.GetNodeOptionalAttributName_Out(lst_attrs[i]);
						if (an_h_node.Length > 0 && from_link != null)
						{
							if (from_link.Parent.DataTable.Columns.Contains(an_h_node) && from_link.DataRow[an_h_node].GetType() != typeof(System.DBNull))
								v_h_node = Convert.ToSingle(from_link.DataRow[an_h_node]);
						}
						if (v_h_node == int.MaxValue)
						{
							if (node.Parent.DataTable.Columns.Contains(lst_attrs[i]) && node.DataRow[lst_attrs[i]].GetType() != typeof(System.DBNull))
								v_h_node = Convert.ToSingle(node.DataRow[lst_attrs[i]]);
						}
						if (v_h_node == int.MaxValue)
							v_h_node = unEdObvebexAttributes.GetJunctionInvertLevel(node);

						bResult = sellaTiaLP.NodeDataUpdate(node.sellaTiaID, lst_attrs[i], v_d_node, v_h_node);
					}
				}
			}
			return bResult;
		}

		private static bool AddLineToLongProfile(ref sellaTiaLongProfile sellaTiaLP, IFeature link)
		{
			return Line_ToLongProfile(ref sellaTiaLP, link, true);
		}

		private static bool UpdateLineToLongProfile(ref sellaTiaLongProfile sellaTiaLP, IFeature link)
		{
			return Line_ToLongProfile(ref sellaTiaLP, link, false);
		}

		/// <summary>
		/// Both end nodes must resolve; otherwise nothing is written and the method returns false.
		/// </summary>
		private static bool Line_ToLongProfile(ref sellaTiaLongProfile sellaTiaLP, IFeature link, bool bAdd = false)
		{
			bool bResult = false;
			if (link != null)
			{
				IFeature node_up = unEdObvebexAttributes.GetLineUpstreamNode(link);
				IFeature node_dn = unEdObvebexAttributes.GetLineDownstreamNode(link);

				if (node_up != null && node_dn != null)
				{
					double up_terrain_lev = unEdObvebexAttributes.GetJunctionTerrainLevel(node_up);
					double dn_terrain_lev = unEdObvebexAttributes.GetJunctionTerrainLevel(node_dn);
					double up_level = 0, dn_level = 0, profile_h = 0, profile_w = 0;
					int pr_type = 3;
					if (link.Parent.Name.Equals("k_usek"))
					{
						up_level = unEdObvebexAttributes.GetPipeUpstreamLevel(link, false);
						dn_level = unEdObvebexAttributes.GetPipeDownstreamLevel(link, false);
						profile_h = unEdObvebexAttributes.GetPipeProfileHeight(link);
						profile_w = unEdObvebexAttributes.GetPipeProfileWidth(link);
						pr_type = unEdObvebexAttributes.GetPipeProfileType(link);
						// Pipe profile types are mapped as follows: 1 becomes 0, 2 and 3 become 1,
						// 4 becomes 2, and any other value becomes 0. Non-pipe links keep 3.
						if (pr_type == 1)
							pr_type = 0;
						else if (pr_type == 2)
							pr_type = 1;
						else if (pr_type == 3)
							pr_type = 1;
						else if (pr_type == 4)
							pr_type = 2;
						else
							pr_type = 0;
					}
					else
					{
						// For non-pipe links both levels are the end nodes' invert levels. Height
						// is upstream terrain minus upstream invert, and width is the upstream
						// node's width.
						up_level = unEdObvebexAttributes.GetJunctionInvertLevel(node_up);
						dn_level = unEdObvebexAttributes.GetJunctionInvertLevel(node_dn);
						//rset
						profile_h = up_terrain_lev - up_level;
						profile_w = unEdObvebexAttributes.GetJunctionWidth(node_up);
					}

					// The type passed to the profile is 0 for k_usek, 2 for r_reach and -1 for any
					// other table.
					int AddFtype = -1;
					if (link.Parent.Name.Equals("k_usek"))
                        AddFtype = 0;
                    else if (link.Parent.Name.Equals("r_reach"))
						AddFtype = 2;

					if (bAdd)
						bResult = sellaTiaLP.LinkAdd(link.sellaTiaID, node_up.sellaTiaID, node_dn.sellaTiaID, 
							Convert.ToSingle(up_terrain_lev - up_level), Convert.ToSingle(dn_terrain_lev - dn_level), Convert.ToSingle(profile_h), 
							Convert.ToSingle(profile_w), pr_type, link.Parent.Name, AddFtype);
					else
						bResult = sellaTiaLP.LinkUpdate(link.sellaTiaID, node_up.sellaTiaID, node_dn.sellaTiaID, 
							Convert.ToSingle(up_terrain_lev - up_level), Convert.ToSingle(dn_terrain_lev - dn_level), Convert.ToSingle(profile_h), 
							Convert.ToSingle(profile_w), pr_type, link.Parent.Name, AddFtype);

					//add link route
					if (link.GraphicObject.Vertexes.Count > 2)
					{
						List<cPoint3D> link_list = new List<cPoint3D>();
						for (int j = 0, count_of_vert = link.GraphicObject.Vertexes.Count; j < count_of_vert; j++)
						{
							cPoint3D vertex = new cPoint3D(link.GraphicObject.Vertexes[j].X, link.GraphicObject.Vertexes[j].Y, Convert.ToSingle(link.GraphicObject.Vertexes[j].Z));
							link_list.Add(vertex);
						}
						bResult = sellaTiaLP.LinkRouteUpdate(link.sellaTiaID, link_list);
					}
				}
			}
			return bResult;
		}

		/// <summary>
		/// Applies only to r_reach links. Each optional link attribute present as a column and not
		/// DBNull is passed as the raw cell object. Returns the last LinkDataUpdate result, or
		/// false when nothing was written.
		/// </summary>
		private static bool UpdateLineData(ref sellaTiaLongProfile sellaTiaLP, IFeature link)
		{
			bool bResult = false;
			if (link != null && link.Parent.Name.Equals("r_reach"))
			{
				object val = null;
				List<string> lst_attrs = new List<string>();
				sellaTiaLP.GetListOfOptionalAttributes_Links(ref lst_attrs);
				if (lst_attrs != null && lst_attrs.Count > 0)
				{
					for (int i = 0, count_of_fields = lst_attrs.Count; i < count_of_fields; i++)
                    {
						if (link.Parent.DataTable.Columns.Contains(lst_attrs[i]) && link.DataRow[lst_attrs[i]].GetType() != typeof(System.DBNull))
						{
							val = link.DataRow[lst_attrs[i]];
							bResult = sellaTiaLP.LinkDataUpdate(link.sellaTiaID, lst_attrs[i], val);
						}
					}
				}
			}
			return bResult;
		}

		private static void AddCrossingToLongProfile(ref sellaTiaLongProfile sellaTiaLP, sellaTiaObvebexMain.structCrossingPoint cs)
		{
			// The crossing type is 0 only when vyska is positive and equal to sirka, and 2
			// otherwise. So 0.8/0.8 gives 0, 0.8/1.2 gives 2, and 0/0 gives 2.
			int iCrossType = 2;
			if (cs.vyska > 0 && cs.vyska == cs.sirka)
				iCrossType = 0;
			sellaTiaLP.CrossingAdd(cs.sellatia_id, cs.point.X, cs.point.Y, Convert.ToSingle(cs.point.Z), cs.vyska, cs.sirka, iCrossType, cs.description);
		}

		/// <summary>
		/// Returns true whenever the DMT plug-in is loaded and reports is_dmt, even if no breaks
		/// are found. It returns false for an empty list or a missing plug-in. Terrain node
		/// numbering runs on across every segment and link: breaks of 2 and then 3 give T0–T1, then
		/// T2–T4.
		/// </summary>
		internal static bool FindAndInsertTerrainBreakes(ref sellaTiaLongProfile sellaTiaLP, List<IFeature> ListOfUsek)
		{
			bool bRes = false;
			if (ListOfUsek != null && ListOfUsek.Count > 0)
			{
				IPlugin PlugInCad = sellaTiaObvebexMain.sellaTiaService.GetPlugIn("sellaTia.DMT.dll");
				if (PlugInCad != null)
				{
					if (PlugInCad.RunFunction("is_dmt"))
					{
						List<unEdPoint> BreakPointList = new List<unEdPoint>();
						int count_of_line_ft = ListOfUsek.Count;
						int count_of_usek_points = 0;
						int terrainNodeIndex = 0;
						for (int i = 0; i < count_of_line_ft; i++)
						{
							// A line with n vertices has n - 1 segments, so a single-vertex line
							// contributes none.
							count_of_usek_points = ListOfUsek[i].GraphicObject.Vertexes.Count - 1;
							for (int j = 0; j < count_of_usek_points; j++)
							{
								// One list is reused for every segment, so it is cleared before
								// the plug-in fills it again.
								BreakPointList.Clear();
								PlugInCad.RunFunction("get_terrain_breaks", ListOfUsek[i].GraphicObject.Vertexes[j], ListOfUsek[i].GraphicObject.Vertexes[j + 1], BreakPointList);
								if (BreakPointList.Count > 0)
								{
									AddTerrainNodesToLongProfile(ref sellaTiaLP, BreakPointList, terrainNodeIndex);
									// The callee advances only its own copy of index, so the
									// caller's counter must be moved forward here.
									terrainNodeIndex += BreakPointList.Count;
								}
							}
						}
						bRes = true;
					}
				}
			}
			return bRes;
		}

		/// <summary>
		/// Adds each point as node "T" plus a running index, with the point's Z as terrain, NaN for
		/// depth and length, and type -1. For example, index 4 with two points gives T4 and T5.
		/// </summary>
		internal static void AddTerrainNodesToLongProfile(ref sellaTiaLongProfile sellaTiaLP, List<unEdPoint> list_of_points, int index)
		{
			int count = list_of_points.Count;
			for (int j = 0; j < count; j++)
			{
				sellaTiaLP.NodeAdd("T" + index.ToString(), list_of_points[j].X, list_of_points[j].Y, Convert.ToSingle(list_of_points[j].Z), Single.NaN, Single.NaN, -1);
				index++;
			}
		}
		#endregion //Long Profile functions
	}
}
