/*
 * Implements a Windows Forms dialog for viewing and editing junction features of the "r_junction"
 * table. A grid lists the junctions chosen by a filter: "ENABLED=True", optionally
 * "SELECTED=True", plus an extra condition. Clicking a row loads that junction into the edit
 * controls and highlights it in the view. OK writes the controls back to the feature. The toolbar
 * adds a query mode, in which the edit controls become search fields, and bulk actions that reuse
 * the last grid filter to select, rename or fill in river, reach and cross-section names from
 * geometry. Other forms can call AccelerateDialogueLoad before showing the dialog so the grid
 * holds a single junction, then call ShowFeature to focus it.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Windows.Forms;
using sellaTia.Common;
using sellaTia.TypeLib;


namespace sellaTia.Brararex.Welratia
{
	#region CLASS FOR DIALOG: UPDATE DATA OF JUNCTION

	/// <summary>
	/// Form holding the junction editor; its private fields carry the current junction id, grid
	/// row, query text and mode flags shared by all handlers.
	/// </summary>
	public class unEdObvebexJunction : System.Windows.Forms.Form
	{
		#region INITIALIZATION

		#region CONSTRUCTION AND DESTRUCTION

		/// <summary>
		/// is_loaded is reset before the designer runs so the subtype combobox is bound to the
		/// classificator on the first Load.
		/// </summary>
		public unEdObvebexJunction()
		{
			is_loaded = false;
			//This call is required by the Windows Form Designer.
			InitializeComponent();
		}

		/// <summary>
		/// Standard designer dispose; releases the components container when disposing from code.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		#endregion

		#endregion

		#region EVENTS

		/// <summary>
		/// Load handler. Unless AccelerateDialogueLoad already filled the grid, it fills the grid
		/// with enabled junctions and shows the first row.
		/// </summary>
		private void unEdObvebexJunction_Load(object sender, System.EventArgs e)
		{
			try
			{
				// protection against conversion of text in DataGrid
				DataGrid.Tag = "DONOTTRANSLATE";

				// update language of this dialogue
				sellaTiaObvebexMain.UpdateLanguageOfForm(this);

				// fill values in comboboxes on form
				// values from classificator are used, so it is called when the form
				// is being displayed for the first time
				PrepareDialogueBeforeDisplay();

				// test flag of acceleration (if the function 'AccelerateDialogLoad' was activated)
				if (!_mAcceleratedLoad)
				{
					// set mode of non-query in text boxes of dialogue
					SetQueryState(false);

					// fills data grid according to selected records in the table,
					// fills controls with data of selected item
					FillGridByTableData(false);
					// Row 0 of a grid that found no junctions has no UNEDID column, so
					// GetJunctionData does nothing and the controls stay empty.
					GetJunctionData(0);
				}

				// unset mode of acceleration
				if (_mAcceleratedLoad)
				{
					// In the accelerated path the grid was already filled with the single
					// junction; the one-off UNEDID condition is dropped so later refills show
					// every enabled junction.
					_mQuery = string.Empty;
					_mAcceleratedLoad = false;
				}
			}
			catch (Exception ex)
			{
				sellaTiaObvebexMain.GlobalWriteError("unEdObvebexJunction:unEdObvebexJunction_Load", ex);
			}
		}

		/// <summary>
		/// Keeps the split container between the top-left margin and the OK/Cancel panel, which is
		/// anchored bottom-right and so moves with the form.
		/// </summary>
		private void unEdObvebexJunction_Resize(object sender, System.EventArgs e)
		{
			try
			{
				// update width of split container
				// minimal size of form will be sufficient
				// width of split container will reserve 25 pixels from right side
				SplitContainer1.Width = this.Width - SplitContainer1.Left - 25;

				// update height of split container
				// upper edge of exit buttons will begin 5 pixel after end of container
				SplitContainer1.Height = TableLayoutPanel1.Top - SplitContainer1.Top - 5;
			}
			catch (Exception ex)
			{
				// Layout errors are logged rather than raised, so a resize never interrupts the
				// user.
				sellaTiaObvebexMain.GlobalWriteError("unEdObvebexJunction:unEdObvebexJunction_Resize", ex);
			}
		}
		/// <summary>
		/// Removes the map highlight of the junction currently loaded so it does not stay
		/// highlighted after the editor closes.
		/// </summary>
		private void unEdObvebexJunction_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
		{
			try
			{
				// cancel highlight of feature
				if (_mUnEdID.Length > 0)
				{
					// get_Feature is looked up by the current id; a failure here is caught and
					// logged below, and closing continues.
					sellaTiaObvebexMain.sellaTiaService.HighlightFeature("r_junction",
						sellaTiaObvebexMain.sellaTiaService.get_Table("r_junction").get_Feature(_mUnEdID).Index,
						false);
				}	// if there is theme of focused feature and unedid of original feature
			}
			catch (Exception ex)
			{
				sellaTiaObvebexMain.GlobalWriteError("unEdObvebexJunction:unEdObvebexJunction_FormClosing", ex);
			}
		}

		/// <summary>
		/// Writes the controls to the feature only when a junction is loaded; the property grid is
		/// refreshed afterwards to show the new values.
		/// </summary>
		private void bApply_Click(object sender, System.EventArgs e)
		{
			if (_mUnEdID != null && _mUnEdID.Length > 0)
			{
				SetJunctionData();
				sellaTiaObvebexMain.sellaTiaService.UpdatePropertyGrid();
			}
		}

		/// <summary>
		/// Setting DialogResult before Close lets a caller using ShowDialog see Cancel.
		/// </summary>
		private void bCancel_Click(object sender, System.EventArgs e)
		{

			DialogResult = DialogResult.Cancel;
			Close();

		}
		/// <summary>
		/// Header clicks arrive with RowIndex -1 and are ignored; _mIsFillingGrid also blocks loads
		/// while it is set.
		/// </summary>
		private void DataGrid_CellMouseClick(object sender, DataGridViewCellMouseEventArgs e)
		{
			// event is activated even when header is being selected
			if (e.RowIndex > -1 && !_mIsFillingGrid)
			{
				/// real index of row, that has been clicked
				GetJunctionData(e.RowIndex);
			}	// when clicked not on item of header
		}

		private void DataGrid_KeyUp(object sender, KeyEventArgs e)
		{
		}

		/// <summary>
		/// Clicking the main part of the split button opens its drop-down, so the button and its
		/// arrow act the same.
		/// </summary>
		private void toolFce_ButtonClick(object sender, EventArgs e)
		{
			toolFce.ShowDropDown();
		}
		/// <summary>
		/// Offers enabled river names in a picker, preselecting the current river text; nothing
		/// opens when no rivers are returned.
		/// </summary>
		private void btnRiver_Click(object sender, EventArgs e)
		{
			List<string> list_of_rivers = unEdObvebexFindSelect.GetListOfRiverNames("ENABLED=true");

			if(list_of_rivers != null && list_of_rivers.Count > 0)
			{
				sellaTiaList frmList = new sellaTiaList();
				frmList.Text = sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem(
					"sellaTia.Brararex.Welratia.list_of_rivers");
				frmList.ListData_ListOfString(list_of_rivers);

				if(tbRiver.Text.Length > 0) frmList.SetSelectedBySellaTiaId(tbRiver.Text);

				frmList.ShowDialog(this);

				// The text box changes only on OK with a non-empty choice; Cancel or an empty pick
				// keeps the typed value.
				if(frmList.DialogResult == DialogResult.OK && frmList.SelectedSellatiaID.Length > 0)
				{
					tbRiver.Text = frmList.SelectedSellatiaID;
				}	// if a value has been selected

				// Forms shown with ShowDialog are not disposed on close, so the picker is disposed
				// explicitly.
				frmList.Close();
				frmList.Dispose();
			}	// if there are some targets
		}

		/// <summary>
		/// Picker for reaches: when a river is entered it lists that river's enabled reaches,
		/// otherwise, or when none match, it lists all reaches.
		/// </summary>
		private void btnReach_Click(object sender, EventArgs e)
		{
			sellaTiaList frmList = new sellaTiaList();
			frmList.Text = sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem(
				"sellaTia.Brararex.Welratia.list_of_reaches");

			// list reaches of entered river
			if (tbRiver.Text.Length > 0)
			{
				// Single quotes in the river name are doubled so a name such as A'b yields the
				// literal 'A''b' in the condition.
				List<IFeature> list_of_reaches =
						sellaTiaObvebexMain.sellaTiaService.get_Table("r_reach").SelectFeatures(
					"ENABLED=true and c_r_river='" + tbRiver.Text.Replace("'", "''") + "'");
				if (list_of_reaches != null && list_of_reaches.Count > 0)
				{
					frmList.ListData_SellaTiaIDsOfListOfFeatures(list_of_reaches);
				}
				else frmList.ListAllFeatures("r_reach", "UNEDID");
			}	// if user selected some river in textbox.
			else frmList.ListAllFeatures("r_reach", "UNEDID");	// else do that list all reaches

			frmList.ShowDialog(this);

			if(frmList.DialogResult == DialogResult.OK && frmList.SelectedSellatiaID.Length > 0)
			{
				tbReach.Text = frmList.SelectedSellatiaID;
			}	// if a value has been selected

			frmList.Close();
			frmList.Dispose();
		}

		/// <summary>
		/// Same flow as btnReach_Click but for cross sections of the entered river, falling back to
		/// all cross sections.
		/// </summary>
		private void btnCrossSection_Click(object sender, EventArgs e)
		{
			sellaTiaList frmList = new sellaTiaList();
			frmList.Text = sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem(
				"sellaTia.Brararex.Welratia.list_of_cross_sections");

			// list cross sections of entered river
			if (tbRiver.Text.Length > 0)
			{
				List<IFeature> list_of_cross_sections = sellaTiaObvebexMain.sellaTiaService.get_Table(
					"r_cross_section").SelectFeatures(
					"ENABLED=true and c_r_river='" + tbRiver.Text.Replace("'", "''") + "'");
				if (list_of_cross_sections != null && list_of_cross_sections.Count > 0)
				{
					frmList.ListData_SellaTiaIDsOfListOfFeatures(list_of_cross_sections);
				}
				else frmList.ListAllFeatures("r_cross_section", "UNEDID");
			}	// if user selected some river in textbox.
			else frmList.ListAllFeatures("r_cross_section", "UNEDID");	// else do that list all cross sections

			frmList.ShowDialog(this);

			if (frmList.DialogResult == DialogResult.OK && frmList.SelectedSellatiaID.Length > 0)
			{
				tbCrossSection.Text = frmList.SelectedSellatiaID;
			}	// if a value has been selected

			frmList.Close();
			frmList.Dispose();
		}
		/// <summary>
		/// Invert and terrain both feed the depth box, so either edit recomputes it.
		/// </summary>
		private void txtInvert_TextChanged(object sender, EventArgs e)
		{
			RecomputeJunctionDepth();
		}

		private void txtTerrain_TextChanged(object sender, EventArgs e)
		{
			RecomputeJunctionDepth();
		}

		/// <summary>
		/// Resets query mode and refills the grid with only the junctions that are both selected
		/// and enabled.
		/// </summary>
		private void toolDataIn_Click(object sender, EventArgs e)
		{
			SetQueryState(false);
			FillGridByTableData(true);
		}

		/// <summary>
		/// Re-runs the filter stored by the last grid fill and marks each matching junction as
		/// selected, then redraws the view.
		/// </summary>
		private void toolDataOut_Click(object sender, EventArgs e)
		{
			// if there is not any condition, selection was not called yet
			if (_mSqlDataGrid.Length > 0)
			{
				List<IFeature> list_of_junctions = sellaTiaObvebexMain.sellaTiaService.get_Table("r_junction").SelectFeatures(
						_mSqlDataGrid);

				// call selection
				if (list_of_junctions != null && list_of_junctions.Count > 0)
				{
					for (int i = 0, n = list_of_junctions.Count; i < n; ++i) list_of_junctions[i].Selected = true;
				}

				sellaTiaObvebexMain.sellaTiaService.Redraw();	// reflect selection
			}	// if the same filter is in data grid, as it was in the last search,
			// records can be selected, otherwise (for instance select 'SELECTED=True'
			// from 'SELECTED=True and ENABLED=True') another query must be called

		}

		/// <summary>
		/// Renames every junction matched by the last grid filter and carries the new ids into the
		/// current selection and the grid rows.
		/// </summary>
		private void toolDataRename_Click(object sender, EventArgs e)
		{
			// if there is not any condition, selection was not called yet
			if (_mSqlDataGrid.Length > 0)
			{
				List<IFeature> list_of_junctions = sellaTiaObvebexMain.sellaTiaService.get_Table("r_junction").SelectFeatures(
						_mSqlDataGrid);

				// call selection
				if (list_of_junctions != null && list_of_junctions.Count > 0)
				{
					List<string> old_uneds = null;

					// rename junctions and fill list of old unedids
					sellaTiaObvebexMain.RenameListOfFeatures(this, ref list_of_junctions, ref old_uneds);

					// test return values
					if(old_uneds != null)
					{
						// update selected uned_id
						if (_mUnEdID.Length > 0)
						{
							// If the loaded junction was renamed, _mUnEdID moves to its new id so
							// later applies and highlights still find it.
							int index = old_uneds.IndexOf(_mUnEdID);

							// test existence of old junction
							if(index > - 1)
							{
								_mUnEdID = list_of_junctions[index].sellaTiaID;
							}	// if old was found
						}	// if there is selected junction in main part

						// rename junctions also in grid
						if(DataGrid.RowCount == list_of_junctions.Count)
						{
							int index = 0;
							for (int i = DataGrid.RowCount, j = 0; j < i; ++j)
							{
								index = old_uneds.IndexOf(DataGrid["UNEDID", j].Value.ToString());
								if(index > -1)
								{
									// change uned_id in connected objects
									DoRenamingInConnectedObjects(old_uneds[index],
										list_of_junctions[index].sellaTiaID);

									// set new uned_id in data grid
									DataGrid["UNEDID", j].Value = list_of_junctions[index].sellaTiaID;
								}	// if old was found
							}	// for all items in grid
						}	// if almost the same count

						// update shown values of landmark
						if(_mRowIndex > -1) GetJunctionData(_mRowIndex);
					}	// if some values can be changed
				}

				sellaTiaObvebexMain.sellaTiaService.Redraw();	// reflect selection
			}
			
		}

		/// <summary>
		/// Fills in names for junctions of the last grid filter from geometry: the first enabled
		/// cross section within 0.1 of a junction's point gives its cross-section name, and the
		/// first enabled reach within 0.1 gives its reach and river names.
		/// </summary>
		private void toolDataUpdateByLocation_Click(object sender, EventArgs e)
		{
			// if there is not any condition, selection was not called yet
			if (_mSqlDataGrid.Length > 0)
			{
				List<IFeature> list_of_junctions = sellaTiaObvebexMain.sellaTiaService.get_Table("r_junction").SelectFeatures(
						_mSqlDataGrid);
				// call selection
				if (list_of_junctions != null && list_of_junctions.Count > 0)
				{
					// assigned[i] records whether junction i touched a cross section; the reach
					// pass uses it to choose the subtype.
					int nCount_j = list_of_junctions.Count;
					int nCount_1d = 0;	// count of 1D objects in each dataset
					double x_dist = 0.0;
					unEdPoint v = null;
					unEdPoint pt_locus = null;

					bool[] assigned = new bool[nCount_j];	// junction is assigned to cross section

					// list of cross sections
					List<IFeature> list_of_1d = sellaTiaObvebexMain.sellaTiaService.get_Table("r_cross_section").SelectFeatures(
						"ENABLED=True");
					if(list_of_1d != null && list_of_1d.Count > 0)
					{
						nCount_1d = list_of_1d.Count;
						for (int i = 0; i < nCount_j; ++i)
						{
							assigned[i] = false;

							if(list_of_junctions[i] != null)
							{
								// A junction is a point feature; its first vertex is taken as its
								// position.
								v = list_of_junctions[i].GraphicObject.Vertexes[0];
								for(int j = 0; j < nCount_1d; ++j)
								{
									if (list_of_1d[j] != null)
									{
										// test distance
										if(sellaTiaObvebexMain.PointToPolylineDistance(list_of_1d[j].GraphicObject.Vertexes, v, ref pt_locus, ref x_dist, true) < 0.1)
										{
											// write name of cross section to junction
											unEdObvebexAttributes.SetJunctionCrossSectionName(list_of_junctions[i],
												list_of_1d[j].sellaTiaID);
											assigned[i] = true;

											// test position of junction on the beginning or end of cross section
											if (sellaTiaObvebexMain.PointToPointDistance(v,
												list_of_1d[j].GraphicObject.Vertexes[0]) < 0.1)
											{
												list_of_junctions[i].SubType = 101;	// on the beginning
											}	// if junction is positioned on the beginning
											else if(sellaTiaObvebexMain.PointToPointDistance(v,
												list_of_1d[j].GraphicObject.Vertexes[list_of_1d[j].GraphicObject.Vertexes.Count - 1]) < 0.1)
											{
												list_of_junctions[i].SubType = 102;	// on the end
											}	// if junction is positioned on the beginning or on the end
											
											// Only the first matching cross section is used; later
											// ones in the list are not tested for this junction.
											break;
										}	// if distance lower than 0.1 and test on contact with the beginning point
									}	// if item exists
								}	// through all items in the dataset
							}	// if item exists
						}	// through all items in the dataset
					}

					// list of reaches
					list_of_1d = sellaTiaObvebexMain.sellaTiaService.get_Table("r_reach").SelectFeatures(
						"ENABLED=True");
					if (list_of_1d != null && list_of_1d.Count > 0)
					{
						nCount_1d = list_of_1d.Count;
						for (int i = 0; i < nCount_j; ++i)
						{
							if (list_of_junctions[i] != null)
							{
								v = list_of_junctions[i].GraphicObject.Vertexes[0];
								for (int j = 0; j < nCount_1d; ++j)
								{
									if (list_of_1d[j] != null)
									{
										// test distance
										if (sellaTiaObvebexMain.PointToPolylineDistance(list_of_1d[j].GraphicObject.Vertexes, v, ref pt_locus, ref x_dist, true) < 0.1)
										{
											// write name of reach to junction
											unEdObvebexAttributes.SetJunctionReachName(list_of_junctions[i],
												list_of_1d[j].sellaTiaID);

											// write name of river on which is reach placed
											unEdObvebexAttributes.SetJunctionRiverName(list_of_junctions[i],
												unEdObvebexAttributes.GetReachRiverName(list_of_1d[j]));

											// A junction on both a cross section and a reach is
											// switched to subtype 2, replacing 101 or 102 set
											// above.
											if (assigned[i])
												list_of_junctions[i].SubType = 2;	// switch to connecting junction

											break;
										}	// if distance lower than 0.1
									}	// if item exists
								}	// through all items in the dataset
							}	// if item exists
						}	// through all items in the dataset
					}

					// update shown values of landmark
					if (_mRowIndex > -1) GetJunctionData(_mRowIndex);
				}

				sellaTiaObvebexMain.sellaTiaService.Redraw();	// reflect selection
			}	// if accurate query was not started from other part of this dialog
		}

		/// <summary>
		/// Toggles query mode. The highlight is removed first because entering query mode forgets
		/// the loaded junction.
		/// </summary>
		private void toolQuery_Click(object sender, EventArgs e)
		{
			if (_mUnEdID.Length > 0)
			{
				sellaTiaObvebexMain.sellaTiaService.HighlightFeature("r_junction",
					sellaTiaObvebexMain.sellaTiaService.get_Table("r_junction").get_Feature(_mUnEdID).Index,
					false);
			}

			// switch new mode
			if (_mIsQuery)
			{
				_mIsQuery = false;
				// Leaving query mode without running a query refills the grid from the stored
				// query text.
				FillGridByTableData(false);	// fill normal, values are filled in according to flag
			}
			else
			{
				// Entering query mode empties the grid and every field so the fields can be typed
				// as search criteria.
				_mIsQuery = true;
				_mUnEdID = string.Empty;

				// set controls
				DataGrid.DataSource = null;
				DataGrid.RowCount = 0;
				tbUnEdId.Text = string.Empty;
				tbRiver.Text = string.Empty;
				tbReach.Text = string.Empty;
				tbCrossSection.Text = string.Empty;
				sellaTiaObvebexMain.ClearComboBox(cbSubType);
				txtXCoor.Text = string.Empty;
				txtYCoor.Text = string.Empty;
				txtTerrain.Text = string.Empty;
				txtInvert.Text = string.Empty;
				txtCDepth.Text = string.Empty;
				tbStationing.Text = string.Empty;
			}

			// Enables or disables the controls that have no meaning in the chosen mode.
			SetQueryState(_mIsQuery);	// set query mode of dialog
		}

		/// <summary>
		/// Builds a condition from the query fields, joining non-empty ones with " and ", clearing
		/// each field as it is read, then refills the grid and returns to edit mode.
		/// </summary>
		private void toolSelect_Click(object sender, EventArgs e)
		{
			_mQuery = string.Empty;
			// Numeric fields are used only when they start with one of these operators and have
			// more text after it.
			string[] a_operands = new string[] { "=", ">", "<" };

			if (tbUnEdId.Text.Length > 0)
			{
				if (_mQuery.Length > 0) _mQuery += " and ";
				_mQuery += "UNEDID like '" + tbUnEdId.Text.Replace("'", "''") + "'";
			}
			tbUnEdId.Text = string.Empty;



			if (tbRiver.Text.Length > 0)
			{
				if (_mQuery.Length > 0) _mQuery += " and ";
				_mQuery += "c_r_river like '" + tbRiver.Text.Replace("'", "''") + "'";
			}
			tbRiver.Text = string.Empty;


			if (tbReach.Text.Length > 0)
			{
				if (_mQuery.Length > 0) _mQuery += " and ";
				_mQuery += "c_r_reach like '" + tbReach.Text.Replace("'", "''") + "'";
			}
			tbReach.Text = string.Empty;


			if (tbCrossSection.Text.Length > 0)
			{
				if (_mQuery.Length > 0) _mQuery += " and ";
				_mQuery += "c_r_cross_section like '" + tbCrossSection.Text.Replace("'", "''") + "'";
			}
			tbCrossSection.Text = string.Empty;



			// Example: ">243" in the invert box appends dno>243; a lone ">" or "243" is ignored.
			if (txtInvert.Text.Length > 1 && a_operands.Contains(txtInvert.Text.Substring(0, 1)))
			{
				if (_mQuery.Length > 0) _mQuery += " and ";
				_mQuery += "dno" + txtInvert.Text;
			}
			txtInvert.Text = string.Empty;


			if (txtTerrain.Text.Length > 1 && a_operands.Contains(txtTerrain.Text.Substring(0, 1)))
			{
				if (_mQuery.Length > 0) _mQuery += " and ";
				_mQuery += "teren" + txtTerrain.Text;
			}
			txtTerrain.Text = string.Empty;


			if (txtWidth.Text.Length > 1 && a_operands.Contains(txtWidth.Text.Substring(0, 1)))
			{
				if (_mQuery.Length > 0) _mQuery += " and ";
				_mQuery += "sirka" + txtWidth.Text;
			}
			txtWidth.Text = string.Empty;


			if (tbStationing.Text.Length > 1 && a_operands.Contains(tbStationing.Text.Substring(0, 1)))
			{
				if (_mQuery.Length > 0) _mQuery += " and ";
				_mQuery += "chainage" + tbStationing.Text;
			}
			tbStationing.Text = string.Empty;


			if (cbSubType.SelectedIndex > -1)
			{
				if (_mQuery.Length > 0) _mQuery += " and ";
				// The subtype is matched on the combobox's ValueMember value, the classificator
				// figure, not on the shown name.
				_mQuery += "SUB_TYPE=" + cbSubType.SelectedValue;
			}
			sellaTiaObvebexMain.ClearComboBox(cbSubType);




			// The grid is filled before SetQueryState, because SetQueryState clears _mQuery and
			// the condition would be lost.
			FillGridByTableData(false);	// select records and fill grid
			SetQueryState(false);	// switch to normal mode
		}



		/// <summary>
		/// Called by other forms before the dialog is shown: fills the grid with only the given
		/// junction so Load skips its normal fill.
		/// </summary>
		public void AccelerateDialogueLoad(string uned_id)
		{
			// SetQueryState clears _mQuery, so it must run before the UNEDID condition is set
			// below.
			if (!this.Visible) SetQueryState(false);

			// set flag of acceleration
			_mAcceleratedLoad = true;

			// set query SQL to return junction
			_mQuery = "UNEDID = '" + (uned_id ?? string.Empty).Replace("'", "''") + "'";

			// fill grid of model
			FillGridByTableData(false);
		}
		
		/// <summary>
		/// Scrolls to and loads the grid row whose UNEDID equals the given id; zero or several
		/// matching rows leave the grid and controls as they are.
		/// </summary>
		public void ShowFeature(string uned_id)
		{
			int i_row_index = -1;

			// highlight feature in model grid
			IEnumerable<DataGridViewRow> list_row = DataGrid.Rows.Cast<DataGridViewRow>().Where(
				r => String.Equals(r.Cells["UNEDID"].Value.ToString(), uned_id));
			if(list_row != null && list_row.Count() == 1) i_row_index = list_row.First().Index;

			// test row index
			if(i_row_index > -1)
			{
				// set order
				DataGrid.FirstDisplayedScrollingRowIndex = i_row_index;	// set focus on searched feature
				// The same cell becomes the first displayed and the current cell so the row is
				// both visible and marked.
				DataGrid.FirstDisplayedCell = DataGrid["UNEDID", i_row_index];
				DataGrid.CurrentCell = DataGrid["UNEDID", i_row_index];

				GetJunctionData(i_row_index);	// update shown values

				// rewrite focus to grid
				DataGrid.Focus();
			}	// if row index is > - 1 (some row is selected in grid)

			// unset mode of acceleration
			if (_mAcceleratedLoad)
			{
				// Ends accelerated mode here as well, for the path where ShowFeature runs without
				// a new Load.
				_mQuery = string.Empty;
				_mAcceleratedLoad = false;
			}
		}

		/// <summary>
		/// Refreshes only when the given id is the junction already loaded, so calls about other
		/// junctions are ignored.
		/// </summary>
		public void RefreshFeatureData(string uned_id)
		{
			// test existence of opened window and uned_id
			if (string.Equals(_mUnEdID, uned_id)) ShowFeature(uned_id);
		}
		#endregion

		#region METHODS

		#region PRIVATE

		/// <summary>
		/// Binds the subtype combobox to the classificator once per dialog instance; is_loaded
		/// stops rebinding on later loads.
		/// </summary>
		private void PrepareDialogueBeforeDisplay()
		{
			// test flag of one-time fill
			if (is_loaded) return;

			// fictive clear comboboxes
			cbSubType.Items.Clear();

			// tuple gates
			cbSubType.DataSource = sellaTiaObvebexMain.sellaTiaService.get_Table("c_r_junction_subtype").DataTable;
			// "figure" is the stored subtype value and "name" the shown text, so SelectedValue
			// reads and writes the figure.
			cbSubType.ValueMember = "figure";
			cbSubType.DisplayMember = "name";

			// switch the mode of one-time fill
			is_loaded = true;
		}

		/// <summary>
		/// Alternative grid fill that binds the junction DataTable through a BindingSource filter,
		/// built the same way as in FillGridByTableData, and hides every column except the five
		/// listed.
		/// </summary>
		private void FillGridByTableData_BindingSource(bool boolSelectedRecords = false)
		{
			// Data in text boxes for text queries are not changed by this function,
			// when set data, select comparision symbol and text to data.

			IFeatureTable list_of_junctions = sellaTiaObvebexMain.sellaTiaService.get_Table("r_junction");
			DataGrid.DataSource = null;
			DataGrid.ColumnCount = 0;
			DataGrid.RowCount = 0;

			if (list_of_junctions.DataTable.Columns.Count > 0)
			{
				BindingSource bs = new BindingSource();
				bs.DataSource = list_of_junctions.DataTable;

				if (boolSelectedRecords) bs.Filter = "SELECTED=True and ENABLED=True";
				else bs.Filter = "ENABLED=True";

				// With _mQuery "c_r_river like 'X'" and selected records the filter becomes
				// "SELECTED=True and ENABLED=True and c_r_river like 'X'".
				if (_mQuery.Length > 0) bs.Filter += " and " + _mQuery;

				DataGrid.DataSource = bs;

				for (int i = DataGrid.ColumnCount, j = 0; j < i; ++j)
				{
					string s_field_name = DataGrid.Columns[j].Name;

					if (s_field_name == "UNEDID" || s_field_name == "SUB_TYPE" ||
						s_field_name == "c_r_river" || s_field_name == "c_r_reach" ||
						s_field_name == "chainage")
					{
						DataGrid.Columns[j].Visible = true;
						DataGrid.Columns[j].HeaderText = list_of_junctions.DataTable.Columns[DataGrid.Columns[j].Name].Caption;
						DataGrid.Columns[j].SortMode = DataGridViewColumnSortMode.NotSortable;
					}
					else DataGrid.Columns[j].Visible = false;
				}	// through all columns
			}
		}

		// select junctions by set condition and fill data grid
		// when controls are empty, SQL query is not called in data table,
		// not higher number of records is catched
		private void FillGridByTableData(bool boolSelectedRecords = false)
		{
			// The previous row index is void once the grid is rebuilt.
			_mRowIndex = -1;
			_mSqlDataGrid = string.Empty;  // SQL query for selecting of data

			// base clear
			DataGrid.DataSource = null;
			DataGrid.ColumnCount = 0;
			DataGrid.RowCount = 0;

			// make SQL query for selection of records
			if (boolSelectedRecords) _mSqlDataGrid = "SELECTED=True and ENABLED=True";
			else _mSqlDataGrid = "ENABLED=True";

			// test accurate query
			if (_mQuery.Length > 0) _mSqlDataGrid += " and " + _mQuery;


			IFeatureTable ft_r_junction = sellaTiaObvebexMain.sellaTiaService.get_Table("r_junction");
			List<IFeature> list_of_junctions = ft_r_junction.SelectFeatures(_mSqlDataGrid);

			// When nothing matches, the grid stays with no columns, which GetJunctionData and
			// GetListOfDisplayedFeatures treat as empty.
			if (list_of_junctions != null && list_of_junctions.Count > 0)
			{
				// add columns and rows to grid for showing data
				DataGrid.ColumnCount = 4;
				DataGrid.RowCount = list_of_junctions.Count;

				DataGrid.Columns[0].Name = "UNEDID";
				DataGrid.Columns[0].HeaderText = ft_r_junction.DataTable.Columns["UNEDID"].Caption;
				DataGrid.Columns[0].SortMode = DataGridViewColumnSortMode.NotSortable;

				DataGrid.Columns[1].Name = "c_r_river";
				DataGrid.Columns[1].HeaderText = ft_r_junction.DataTable.Columns["c_r_river"].Caption;
				DataGrid.Columns[1].SortMode = DataGridViewColumnSortMode.NotSortable;

				DataGrid.Columns[2].Name = "c_r_reach";
				DataGrid.Columns[2].HeaderText = ft_r_junction.DataTable.Columns["c_r_reach"].Caption;
				DataGrid.Columns[2].SortMode = DataGridViewColumnSortMode.NotSortable;

				DataGrid.Columns[3].Name = "chainage";
				DataGrid.Columns[3].HeaderText = ft_r_junction.DataTable.Columns["chainage"].Caption;
				DataGrid.Columns[3].SortMode = DataGridViewColumnSortMode.NotSortable;

				DataGridViewComboBoxColumn dgvc_combo_box = new DataGridViewComboBoxColumn();
				dgvc_combo_box.Name = "SUB_TYPE";
				dgvc_combo_box.HeaderText = ft_r_junction.DataTable.Columns["SUB_TYPE"].Caption;
				dgvc_combo_box.SortMode = DataGridViewColumnSortMode.NotSortable;

				// tuple gates
				dgvc_combo_box.DataSource = sellaTiaObvebexMain.sellaTiaService.get_Table("c_r_junction_subtype").DataTable;
				dgvc_combo_box.ValueMember = "figure";
				dgvc_combo_box.ValueType = sellaTiaObvebexMain.sellaTiaService.get_Table("c_r_junction_subtype").DataTable.Columns["figure"].DataType;
				dgvc_combo_box.DisplayMember = "name";
				dgvc_combo_box.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton;
				dgvc_combo_box.FlatStyle = FlatStyle.Flat;

				// Inserted at index 1, giving the order UNEDID, SUB_TYPE, river, reach, chainage;
				// cells are addressed by name, so the insert does not shift the fill below.
				DataGrid.Columns.Insert(1, dgvc_combo_box);


				// The cell value is converted to the figure column's own type so it matches a
				// combobox item and the name can be shown.
				bool b_data_type_is_bigint = false;
				// test data type of subtype column in classificator
				if (sellaTiaObvebexMain.sellaTiaService.get_Table("c_r_junction_subtype").DataTable.Columns["figure"].DataType == typeof(Int64))
				{
					b_data_type_is_bigint = true;
				}

				for (int i = DataGrid.RowCount, j = 0; j < i; ++j)
				{
					DataGrid["UNEDID", j].Value = list_of_junctions[j].DataRow["UNEDID"];
					if (b_data_type_is_bigint)
					{
						DataGrid["SUB_TYPE", j].Value = Convert.ToInt64(list_of_junctions[j].DataRow["SUB_TYPE"]);
					}
					else DataGrid["SUB_TYPE", j].Value = Convert.ToInt32(list_of_junctions[j].DataRow["SUB_TYPE"]);
					DataGrid["c_r_river", j].Value = list_of_junctions[j].DataRow["c_r_river"];
					DataGrid["c_r_reach", j].Value = list_of_junctions[j].DataRow["c_r_reach"];
					DataGrid["chainage", j].Value = list_of_junctions[j].DataRow["chainage"];
				}
			}	// if there are some tables to fill
		}

		/// <summary>
		/// Switches between query and edit mode; every call also clears _mQuery. Coordinates and
		/// depth are not queryable, so they are disabled in query mode, and OK/Cancel are hidden.
		/// </summary>
		private void SetQueryState(bool boolQuery)
		{
			_mQuery = string.Empty;	// SQL query for selecting of data

			_mIsQuery = boolQuery;
			toolQuery.Checked = _mIsQuery;
			toolSelect.Visible = _mIsQuery;

			txtXCoor.Enabled = !_mIsQuery;
			txtYCoor.Enabled = !_mIsQuery;
			txtCDepth.Enabled = !_mIsQuery;

			TableLayoutPanel1.Visible = !_mIsQuery;
		}

		/// <summary>
		/// Loads the junction in the given grid row: stores the row and id, highlights the feature,
		/// and fills every edit control from its attributes and geometry.
		/// </summary>
		private void GetJunctionData(int row_index)
		{
			if (row_index < 0) return;

			// test existence of requested columns
			if (DataGrid.Columns.Contains("UNEDID"))
			{
				/// real index for row
				_mRowIndex = row_index;

				// get marked junction
				_mUnEdID = DataGrid.Rows[row_index].Cells["UNEDID"].Value.ToString();
				IFeature i_feature = sellaTiaObvebexMain.sellaTiaService.get_Table("r_junction").get_Feature(
					_mUnEdID);

				// highlight vertex in view
				sellaTiaObvebexMain.sellaTiaService.HighlightFeature("r_junction",
					i_feature.Index, true);

				tbUnEdId.Text = i_feature.sellaTiaID;

				// The combobox is cleared before SelectedValue is set so a subtype not in the
				// classificator leaves no stale choice.
				int i_subtype = i_feature.SubType;
				sellaTiaObvebexMain.ClearComboBox(cbSubType);
				cbSubType.SelectedValue = i_subtype;

				tbRiver.Text = unEdObvebexAttributes.GetJunctionRiverName(i_feature);
				tbReach.Text = unEdObvebexAttributes.GetJunctionReachName(i_feature);
				tbCrossSection.Text = unEdObvebexAttributes.GetJunctionCrossSectionName(i_feature);

				// int.MaxValue is the code's "no value" mark in both directions: read here as an
				// empty box, written by SetJunctionData for an empty or unparsable box.
				float f_value = unEdObvebexAttributes.GetJunctionInvertLevel(i_feature);
				if (f_value != int.MaxValue) txtInvert.Text = f_value.ToString("N3");
				else txtInvert.Text = string.Empty;

				f_value = unEdObvebexAttributes.GetJunctionTerrainLevel(i_feature);
				if (f_value != int.MaxValue) txtTerrain.Text = f_value.ToString("N3");
				else txtTerrain.Text = string.Empty;

				f_value = unEdObvebexAttributes.GetJunctionWidth(i_feature);
				if (f_value != int.MaxValue) txtWidth.Text = f_value.ToString("N3");
				else txtWidth.Text = string.Empty;

				f_value = unEdObvebexAttributes.GetJunctionStationing(i_feature);
				if (f_value != int.MaxValue) tbStationing.Text = f_value.ToString("N3");
				else tbStationing.Text = string.Empty;
				

				// from graphic object
				txtXCoor.Text = Math.Round(i_feature.GraphicObject.Vertexes[0].X, 3).ToString();
				txtYCoor.Text = Math.Round(i_feature.GraphicObject.Vertexes[0].Y, 3).ToString();
			}
		}	// for row index > - 1

		/// <summary>
		/// Writes the edit controls back to the loaded junction: id, subtype, names, levels, width,
		/// stationing and position, then refreshes the grid row and controls.
		/// </summary>
		private void SetJunctionData()
		{
			if (_mUnEdID.Length < 1) return;

			IFeature i_feature = sellaTiaObvebexMain.sellaTiaService.get_Table("r_junction").get_Feature(_mUnEdID);
			string s_uned_id = i_feature.sellaTiaID;
			// The id is read back from the feature after assignment, so the stored id is whatever
			// the feature holds.
			i_feature.sellaTiaID = tbUnEdId.Text;
			_mUnEdID = i_feature.sellaTiaID;

			// test changing of uned_id
			if(!string.Equals(s_uned_id, _mUnEdID))
			{
				tbUnEdId.Text = _mUnEdID;

				// if grid is empty data grid was not filled, accelerated loading
				// from other form of hydrologic analysis
				// fill data grid with one row for return to normal editing mode
				if (DataGrid.Rows.Count < 1) AccelerateDialogueLoad(_mUnEdID);
				else
				{
					// a listed row takes the new uned_id, so ShowFeature below and a later click
					// on the row find the renamed junction
					foreach (DataGridViewRow row in DataGrid.Rows)
					{
						if (String.Equals(row.Cells["UNEDID"].Value.ToString(), s_uned_id)) row.Cells["UNEDID"].Value = _mUnEdID;
					}
				}
			}	// if uned_id has been changed

			// subtype
			int subtype = -1;
			// Subtype is -1 when nothing is selected or the figure is not an integer; it is
			// written only when it differs from the current value.
			if (cbSubType.SelectedItem != null && cbSubType.ValueMember.Length > 0 && 
				!int.TryParse(((DataRowView)cbSubType.SelectedItem).Row[cbSubType.ValueMember].ToString(),
				out subtype)) subtype = -1;
			if (i_feature.SubType != subtype) i_feature.SubType = subtype;

			// names of aggregated landmarks
			unEdObvebexAttributes.SetJunctionRiverName(i_feature, tbRiver.Text);
			unEdObvebexAttributes.SetJunctionReachName(i_feature, tbReach.Text);
			unEdObvebexAttributes.SetJunctionCrossSectionName(i_feature, tbCrossSection.Text);

			// other attributes
			float value = 0f;

			// An empty or unparsable box stores int.MaxValue, so clearing a box removes the value
			// instead of keeping the old one.
			if (txtInvert.Text.Length > 0 && float.TryParse(txtInvert.Text, out value))
			{
				unEdObvebexAttributes.SetJunctionInvertLevel(i_feature, value);
			}
			else unEdObvebexAttributes.SetJunctionInvertLevel(i_feature, int.MaxValue);


			if (txtTerrain.Text.Length > 0 && float.TryParse(txtTerrain.Text, out value))
			{
				unEdObvebexAttributes.SetJunctionTerrainLevel(i_feature, value);
			}
			else unEdObvebexAttributes.SetJunctionTerrainLevel(i_feature, int.MaxValue);


			if (txtWidth.Text.Length > 0 && float.TryParse(txtWidth.Text, out value))
			{
				unEdObvebexAttributes.SetJunctionWidth(i_feature, value);
			}
			else unEdObvebexAttributes.SetJunctionWidth(i_feature, int.MaxValue);

			if (tbStationing.Text.Length > 0 && float.TryParse(tbStationing.Text, out value))
			{
				unEdObvebexAttributes.SetJunctionStationing(i_feature, value);
			}
			else unEdObvebexAttributes.SetJunctionStationing(i_feature, int.MaxValue);


			// vertex position
			List<unEdPoint> list_v = sellaTiaObvebexMain.GetHardCopyOfListOfVertexes(
				i_feature.GraphicObject.Vertexes);	// own list of vertices

			// Starts from the current point so an unparsable X or Y keeps that coordinate.
			unEdPoint o_point = new unEdPoint(list_v[0].X, list_v[0].Y, list_v[0].Z);

			double x_coord = 0.0;
			// test value of X and Y coordinate
			if (double.TryParse(txtXCoor.Text, out x_coord))
			{
				o_point.X = x_coord;
			}
			if (double.TryParse(txtYCoor.Text, out x_coord))
			{
				o_point.Y = x_coord;
			}

			// Example: moving X from 100.000 to 100.050 is a 0.05 shift and is not written;
			// 100.200 is written.
			if (sellaTiaObvebexMain.PointToPointDistance(list_v[0], o_point) > 0.1)
			{
				list_v[0].Copy(o_point);

				sellaTiaObvebexMain.SetValueOfGraphicObjectVertexes(list_v, ref i_feature, true);	// set new value
			}

			ShowFeature(_mUnEdID);	// refresh data shown in grid and forms
		}
		
		private void DoRenamingInConnectedObjects(string old_name, string new_name)
		{
			/// do nothing now.  Only for continuinity.
			/// now, there are not next objects
		}


		/// <summary>
		/// Compute difference between invert level and terrain level.
		/// </summary>
		private void RecomputeJunctionDepth()
		{
			float f_il = 0;
			float f_tl = 0;

			// get invert level
			if (float.TryParse(this.txtInvert.Text, out f_il) &&
				float.TryParse(this.txtTerrain.Text, out f_tl))
			{
				this.txtCDepth.Text = Math.Round(f_tl - f_il, 3).ToString();
			}
			else this.txtCDepth.Text = string.Empty;
		}

		/// <summary>
		/// Collects the features behind the grid rows by looking up each row's UNEDID; ids with no
		/// feature are skipped, and the result is null rather than an empty list when nothing is
		/// found.
		/// </summary>
		private List<IFeature> GetListOfDisplayedFeatures()
		{
			List<IFeature> f_list = null;

			/// columns must be added and rows must be added to grid
			if (DataGrid.RowCount > 0 && DataGrid.ColumnCount > 0 && DataGrid.Columns.Contains("UNEDID"))
			{
				string s_unedid = string.Empty;
				IFeature tmp_feature = null;

				for (int i = DataGrid.RowCount, j = 0; j < i; ++j)
				{
					s_unedid = DataGrid.Rows[j].Cells["UNEDID"].Value.ToString();
					tmp_feature = sellaTiaObvebexMain.sellaTiaService.get_Table("r_junction").get_Feature(s_unedid);
					if (tmp_feature != null)
					{
						if (f_list == null) f_list = new List<IFeature>();
						f_list.Add(tmp_feature);
					}	// tmp_feature is not null
				}	// through all rows in grid
			}	// if there is something in grid

			return f_list;
		}
		#endregion

		#endregion

		#region WIN FORM DESIGNER
		/// <summary>
		/// Panel holding OK and Cancel; hidden in query mode and used as the lower bound when the
		/// form is resized.
		/// </summary>
		internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;
		internal System.Windows.Forms.Button bApply;
		internal System.Windows.Forms.Button bCancel;
		internal System.Windows.Forms.ToolStrip ToolStrip1;
		internal System.Windows.Forms.ToolStripSplitButton toolFce;
		internal System.Windows.Forms.ToolStripMenuItem toolDataIn;
		internal System.Windows.Forms.ToolStripMenuItem toolDataOut;
		internal System.Windows.Forms.ToolStripMenuItem toolDataRename;
		internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator1;
		internal System.Windows.Forms.ToolStripButton toolQuery;
		internal System.Windows.Forms.ToolStripButton toolSelect;
		internal System.Windows.Forms.SplitContainer SplitContainer1;
		internal System.Windows.Forms.TextBox tbRiver;
		internal System.Windows.Forms.ComboBox cbSubType;
		internal System.Windows.Forms.Label lblSubType;
		internal System.Windows.Forms.Label lblStationing;
		internal System.Windows.Forms.TextBox tbStationing;
		internal System.Windows.Forms.Label lblUnEdId;
		internal System.Windows.Forms.Label lblRiver;
		internal System.Windows.Forms.TextBox tbUnEdId;
		/// <summary>
		/// Grid of listed junctions; rows are edited only from code, and each cell is addressed by
		/// column name.
		/// </summary>
		internal System.Windows.Forms.DataGridView DataGrid;
		internal System.Windows.Forms.TextBox tbCrossSection;
		internal System.Windows.Forms.Label lblCrossSection;
		internal System.Windows.Forms.TextBox tbReach;
		internal System.Windows.Forms.Label lblReach;
		internal System.Windows.Forms.TextBox txtWidth;
		internal System.Windows.Forms.Label lblWidth;
		internal System.Windows.Forms.TextBox txtTerrain;
		internal System.Windows.Forms.Label lblXCoor;
		internal System.Windows.Forms.Label lblTerrain;
		internal System.Windows.Forms.TextBox txtXCoor;
		internal System.Windows.Forms.TextBox txtInvert;
		internal System.Windows.Forms.Label lblYCoor;
		internal System.Windows.Forms.Label lblInvert;
		internal System.Windows.Forms.TextBox txtYCoor;
		internal System.Windows.Forms.TextBox txtCDepth;
		internal System.Windows.Forms.Button btnRiver;
		internal System.Windows.Forms.Button btnCrossSection;
		internal System.Windows.Forms.Button btnReach;
		internal System.Windows.Forms.ToolStripMenuItem toolDataUpdateByLocation;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Designer-built layout: edit controls in the upper split panel, the grid in the lower
		/// one, and toolbar and OK/Cancel at the bottom.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(unEdObvebexJunction));
			this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
			this.bApply = new System.Windows.Forms.Button();
			this.bCancel = new System.Windows.Forms.Button();
			this.ToolStrip1 = new System.Windows.Forms.ToolStrip();
			this.toolFce = new System.Windows.Forms.ToolStripSplitButton();
			this.toolDataIn = new System.Windows.Forms.ToolStripMenuItem();
			this.toolDataOut = new System.Windows.Forms.ToolStripMenuItem();
			this.toolDataRename = new System.Windows.Forms.ToolStripMenuItem();
			this.ToolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
			this.toolQuery = new System.Windows.Forms.ToolStripButton();
			this.toolSelect = new System.Windows.Forms.ToolStripButton();
			this.SplitContainer1 = new System.Windows.Forms.SplitContainer();
			this.btnCrossSection = new System.Windows.Forms.Button();
			this.btnReach = new System.Windows.Forms.Button();
			this.btnRiver = new System.Windows.Forms.Button();
			this.txtWidth = new System.Windows.Forms.TextBox();
			this.lblWidth = new System.Windows.Forms.Label();
			this.txtCDepth = new System.Windows.Forms.TextBox();
			this.txtTerrain = new System.Windows.Forms.TextBox();
			this.lblXCoor = new System.Windows.Forms.Label();
			this.lblTerrain = new System.Windows.Forms.Label();
			this.txtXCoor = new System.Windows.Forms.TextBox();
			this.txtInvert = new System.Windows.Forms.TextBox();
			this.lblYCoor = new System.Windows.Forms.Label();
			this.lblInvert = new System.Windows.Forms.Label();
			this.txtYCoor = new System.Windows.Forms.TextBox();
			this.tbCrossSection = new System.Windows.Forms.TextBox();
			this.lblCrossSection = new System.Windows.Forms.Label();
			this.tbReach = new System.Windows.Forms.TextBox();
			this.lblReach = new System.Windows.Forms.Label();
			this.tbRiver = new System.Windows.Forms.TextBox();
			this.cbSubType = new System.Windows.Forms.ComboBox();
			this.lblSubType = new System.Windows.Forms.Label();
			this.tbUnEdId = new System.Windows.Forms.TextBox();
			this.lblRiver = new System.Windows.Forms.Label();
			this.lblStationing = new System.Windows.Forms.Label();
			this.lblUnEdId = new System.Windows.Forms.Label();
			this.tbStationing = new System.Windows.Forms.TextBox();
			this.DataGrid = new System.Windows.Forms.DataGridView();
			this.toolDataUpdateByLocation = new System.Windows.Forms.ToolStripMenuItem();
			this.TableLayoutPanel1.SuspendLayout();
			this.ToolStrip1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.SplitContainer1)).BeginInit();
			this.SplitContainer1.Panel1.SuspendLayout();
			this.SplitContainer1.Panel2.SuspendLayout();
			this.SplitContainer1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.DataGrid)).BeginInit();
			this.SuspendLayout();
			// 
			// TableLayoutPanel1
			// 
			this.TableLayoutPanel1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.TableLayoutPanel1.ColumnCount = 2;
			this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
			this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
			this.TableLayoutPanel1.Controls.Add(this.bApply, 0, 0);
			this.TableLayoutPanel1.Controls.Add(this.bCancel, 1, 0);
			this.TableLayoutPanel1.Location = new System.Drawing.Point(331, 300);
			this.TableLayoutPanel1.Name = "TableLayoutPanel1";
			this.TableLayoutPanel1.RowCount = 1;
			this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
			this.TableLayoutPanel1.Size = new System.Drawing.Size(146, 29);
			this.TableLayoutPanel1.TabIndex = 1;
			// 
			// bApply
			// 
			this.bApply.Anchor = System.Windows.Forms.AnchorStyles.None;
			this.bApply.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.bApply.Location = new System.Drawing.Point(3, 3);
			this.bApply.Name = "bApply";
			this.bApply.Size = new System.Drawing.Size(67, 23);
			this.bApply.TabIndex = 0;
			this.bApply.Text = "OK";
			this.bApply.Click += new System.EventHandler(this.bApply_Click);
			// 
			// bCancel
			// 
			this.bCancel.Anchor = System.Windows.Forms.AnchorStyles.None;
			this.bCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.bCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.bCancel.Location = new System.Drawing.Point(76, 3);
			this.bCancel.Name = "bCancel";
			this.bCancel.Size = new System.Drawing.Size(67, 23);
			this.bCancel.TabIndex = 1;
			this.bCancel.Text = "Cancel";
			this.bCancel.Click += new System.EventHandler(this.bCancel_Click);
			// 
			// ToolStrip1
			// 
			this.ToolStrip1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None;
			this.ToolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolFce,
            this.ToolStripSeparator1,
            this.toolQuery,
            this.toolSelect});
			this.ToolStrip1.Location = new System.Drawing.Point(9, 303);
			this.ToolStrip1.Name = "ToolStrip1";
			this.ToolStrip1.Size = new System.Drawing.Size(184, 25);
			this.ToolStrip1.TabIndex = 6;
			this.ToolStrip1.Text = "ToolStrip1";
			// 
			// toolFce
			// 
			this.toolFce.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
			this.toolFce.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolDataIn,
            this.toolDataOut,
            this.toolDataRename,
            this.toolDataUpdateByLocation});
			this.toolFce.Image = ((System.Drawing.Image)(resources.GetObject("toolFce.Image")));
			this.toolFce.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolFce.Name = "toolFce";
			this.toolFce.Size = new System.Drawing.Size(61, 22);
			this.toolFce.Text = "Funkce";
			this.toolFce.ButtonClick += new System.EventHandler(this.toolFce_ButtonClick);
			// 
			// toolDataIn
			// 
			this.toolDataIn.Image = ((System.Drawing.Image)(resources.GetObject("toolDataIn.Image")));
			this.toolDataIn.Name = "toolDataIn";
			this.toolDataIn.Size = new System.Drawing.Size(221, 22);
			this.toolDataIn.Text = "Vybraná data do dialogu";
			this.toolDataIn.Click += new System.EventHandler(this.toolDataIn_Click);
			// 
			// toolDataOut
			// 
			this.toolDataOut.Image = ((System.Drawing.Image)(resources.GetObject("toolDataOut.Image")));
			this.toolDataOut.Name = "toolDataOut";
			this.toolDataOut.Size = new System.Drawing.Size(221, 22);
			this.toolDataOut.Text = "Nastavit data jako vybraná";
			this.toolDataOut.Click += new System.EventHandler(this.toolDataOut_Click);
			// 
			// toolDataRename
			// 
			this.toolDataRename.Name = "toolDataRename";
			this.toolDataRename.Size = new System.Drawing.Size(221, 22);
			this.toolDataRename.Text = "Přejmenovat vše";
			this.toolDataRename.Click += new System.EventHandler(this.toolDataRename_Click);
			// 
			// ToolStripSeparator1
			// 
			this.ToolStripSeparator1.Name = "ToolStripSeparator1";
			this.ToolStripSeparator1.Size = new System.Drawing.Size(6, 25);
			// 
			// toolQuery
			// 
			this.toolQuery.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolQuery.Image = ((System.Drawing.Image)(resources.GetObject("toolQuery.Image")));
			this.toolQuery.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolQuery.Name = "toolQuery";
			this.toolQuery.Size = new System.Drawing.Size(23, 22);
			this.toolQuery.Text = "Nastavit dialog pro dotaz";
			this.toolQuery.Click += new System.EventHandler(this.toolQuery_Click);
			// 
			// toolSelect
			// 
			this.toolSelect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
			this.toolSelect.Image = ((System.Drawing.Image)(resources.GetObject("toolSelect.Image")));
			this.toolSelect.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolSelect.Name = "toolSelect";
			this.toolSelect.Size = new System.Drawing.Size(82, 22);
			this.toolSelect.Text = "Provést dotaz";
			this.toolSelect.Click += new System.EventHandler(this.toolSelect_Click);
			// 
			// SplitContainer1
			// 
			this.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
			this.SplitContainer1.Location = new System.Drawing.Point(12, 12);
			this.SplitContainer1.Name = "SplitContainer1";
			this.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal;
			// 
			// SplitContainer1.Panel1
			// 
			this.SplitContainer1.Panel1.Controls.Add(this.btnCrossSection);
			this.SplitContainer1.Panel1.Controls.Add(this.btnReach);
			this.SplitContainer1.Panel1.Controls.Add(this.btnRiver);
			this.SplitContainer1.Panel1.Controls.Add(this.txtWidth);
			this.SplitContainer1.Panel1.Controls.Add(this.lblWidth);
			this.SplitContainer1.Panel1.Controls.Add(this.txtCDepth);
			this.SplitContainer1.Panel1.Controls.Add(this.txtTerrain);
			this.SplitContainer1.Panel1.Controls.Add(this.lblXCoor);
			this.SplitContainer1.Panel1.Controls.Add(this.lblTerrain);
			this.SplitContainer1.Panel1.Controls.Add(this.txtXCoor);
			this.SplitContainer1.Panel1.Controls.Add(this.txtInvert);
			this.SplitContainer1.Panel1.Controls.Add(this.lblYCoor);
			this.SplitContainer1.Panel1.Controls.Add(this.lblInvert);
			this.SplitContainer1.Panel1.Controls.Add(this.txtYCoor);
			this.SplitContainer1.Panel1.Controls.Add(this.tbCrossSection);
			this.SplitContainer1.Panel1.Controls.Add(this.lblCrossSection);
			this.SplitContainer1.Panel1.Controls.Add(this.tbReach);
			this.SplitContainer1.Panel1.Controls.Add(this.lblReach);
			this.SplitContainer1.Panel1.Controls.Add(this.tbRiver);
			this.SplitContainer1.Panel1.Controls.Add(this.cbSubType);
			this.SplitContainer1.Panel1.Controls.Add(this.lblSubType);
			this.SplitContainer1.Panel1.Controls.Add(this.tbUnEdId);
			this.SplitContainer1.Panel1.Controls.Add(this.lblRiver);
			this.SplitContainer1.Panel1.Controls.Add(this.lblStationing);
			this.SplitContainer1.Panel1.Controls.Add(this.lblUnEdId);
			this.SplitContainer1.Panel1.Controls.Add(this.tbStationing);
			// 
			// SplitContainer1.Panel2
			// 
			this.SplitContainer1.Panel2.Controls.Add(this.DataGrid);
			this.SplitContainer1.Size = new System.Drawing.Size(469, 275);
			this.SplitContainer1.SplitterDistance = 158;
			this.SplitContainer1.TabIndex = 7;
			// 
			// btnCrossSection
			// 
			this.btnCrossSection.FlatAppearance.BorderSize = 0;
			this.btnCrossSection.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnCrossSection.Image = ((System.Drawing.Image)(resources.GetObject("btnCrossSection.Image")));
			this.btnCrossSection.Location = new System.Drawing.Point(192, 107);
			this.btnCrossSection.Margin = new System.Windows.Forms.Padding(0, 0, 0, 0);
			this.btnCrossSection.Name = "btnCrossSection";
			this.btnCrossSection.Size = new System.Drawing.Size(20, 20);
			this.btnCrossSection.TabIndex = 52;
			this.btnCrossSection.TextAlign = System.Drawing.ContentAlignment.TopLeft;
			this.btnCrossSection.UseVisualStyleBackColor = true;
			this.btnCrossSection.Click += new System.EventHandler(this.btnCrossSection_Click);
			// 
			// btnReach
			// 
			this.btnReach.FlatAppearance.BorderSize = 0;
			this.btnReach.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnReach.Image = ((System.Drawing.Image)(resources.GetObject("btnReach.Image")));
			this.btnReach.Location = new System.Drawing.Point(192, 82);
			this.btnReach.Margin = new System.Windows.Forms.Padding(0);
			this.btnReach.Name = "btnReach";
			this.btnReach.Size = new System.Drawing.Size(20, 20);
			this.btnReach.TabIndex = 51;
			this.btnReach.TextAlign = System.Drawing.ContentAlignment.TopLeft;
			this.btnReach.UseVisualStyleBackColor = true;
			this.btnReach.Click += new System.EventHandler(this.btnReach_Click);
			// 
			// btnRiver
			// 
			this.btnRiver.FlatAppearance.BorderSize = 0;
			this.btnRiver.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnRiver.Image = ((System.Drawing.Image)(resources.GetObject("btnRiver.Image")));
			this.btnRiver.Location = new System.Drawing.Point(192, 56);
			this.btnRiver.Margin = new System.Windows.Forms.Padding(0);
			this.btnRiver.Name = "btnRiver";
			this.btnRiver.Size = new System.Drawing.Size(20, 20);
			this.btnRiver.TabIndex = 50;
			this.btnRiver.TextAlign = System.Drawing.ContentAlignment.TopLeft;
			this.btnRiver.UseVisualStyleBackColor = true;
			this.btnRiver.Click += new System.EventHandler(this.btnRiver_Click);
			// 
			// txtWidth
			// 
			this.txtWidth.Location = new System.Drawing.Point(345, 108);
			this.txtWidth.Name = "txtWidth";
			this.txtWidth.Size = new System.Drawing.Size(65, 20);
			this.txtWidth.TabIndex = 40;
			// 
			// lblWidth
			// 
			this.lblWidth.AutoSize = true;
			this.lblWidth.Location = new System.Drawing.Point(218, 112);
			this.lblWidth.Name = "lblWidth";
			this.lblWidth.Size = new System.Drawing.Size(54, 13);
			this.lblWidth.TabIndex = 39;
			this.lblWidth.Text = "Šířka [m]:";
			// 
			// txtCDepth
			// 
			this.txtCDepth.Enabled = false;
			this.txtCDepth.Location = new System.Drawing.Point(416, 69);
			this.txtCDepth.Name = "txtCDepth";
			this.txtCDepth.Size = new System.Drawing.Size(49, 20);
			this.txtCDepth.TabIndex = 36;
			// 
			// txtTerrain
			// 
			this.txtTerrain.Location = new System.Drawing.Point(345, 82);
			this.txtTerrain.Name = "txtTerrain";
			this.txtTerrain.Size = new System.Drawing.Size(65, 20);
			this.txtTerrain.TabIndex = 38;
			this.txtTerrain.TextChanged += new System.EventHandler(this.txtTerrain_TextChanged);
			// 
			// lblXCoor
			// 
			this.lblXCoor.AutoSize = true;
			this.lblXCoor.Location = new System.Drawing.Point(218, 6);
			this.lblXCoor.Name = "lblXCoor";
			this.lblXCoor.Size = new System.Drawing.Size(111, 13);
			this.lblXCoor.TabIndex = 30;
			this.lblXCoor.Text = "X-ová souřadnice [m]:";
			// 
			// lblTerrain
			// 
			this.lblTerrain.AutoSize = true;
			this.lblTerrain.Location = new System.Drawing.Point(218, 86);
			this.lblTerrain.Name = "lblTerrain";
			this.lblTerrain.Size = new System.Drawing.Size(78, 13);
			this.lblTerrain.TabIndex = 37;
			this.lblTerrain.Text = "Terén [m n.m.]:";
			// 
			// txtXCoor
			// 
			this.txtXCoor.Location = new System.Drawing.Point(345, 4);
			this.txtXCoor.Name = "txtXCoor";
			this.txtXCoor.Size = new System.Drawing.Size(120, 20);
			this.txtXCoor.TabIndex = 31;
			// 
			// txtInvert
			// 
			this.txtInvert.Location = new System.Drawing.Point(345, 56);
			this.txtInvert.Name = "txtInvert";
			this.txtInvert.Size = new System.Drawing.Size(65, 20);
			this.txtInvert.TabIndex = 35;
			this.txtInvert.TextChanged += new System.EventHandler(this.txtInvert_TextChanged);
			// 
			// lblYCoor
			// 
			this.lblYCoor.AutoSize = true;
			this.lblYCoor.Location = new System.Drawing.Point(218, 32);
			this.lblYCoor.Name = "lblYCoor";
			this.lblYCoor.Size = new System.Drawing.Size(111, 13);
			this.lblYCoor.TabIndex = 32;
			this.lblYCoor.Text = "Y-ová souřadnice [m]:";
			// 
			// lblInvert
			// 
			this.lblInvert.AutoSize = true;
			this.lblInvert.Location = new System.Drawing.Point(218, 59);
			this.lblInvert.Name = "lblInvert";
			this.lblInvert.Size = new System.Drawing.Size(70, 13);
			this.lblInvert.TabIndex = 34;
			this.lblInvert.Text = "Dno [m n.m.]:";
			// 
			// txtYCoor
			// 
			this.txtYCoor.Location = new System.Drawing.Point(345, 30);
			this.txtYCoor.Name = "txtYCoor";
			this.txtYCoor.Size = new System.Drawing.Size(120, 20);
			this.txtYCoor.TabIndex = 33;
			// 
			// tbCrossSection
			// 
			this.tbCrossSection.Location = new System.Drawing.Point(92, 108);
			this.tbCrossSection.Name = "tbCrossSection";
			this.tbCrossSection.Size = new System.Drawing.Size(100, 20);
			this.tbCrossSection.TabIndex = 29;
			// 
			// lblCrossSection
			// 
			this.lblCrossSection.AutoSize = true;
			this.lblCrossSection.Location = new System.Drawing.Point(2, 112);
			this.lblCrossSection.Name = "lblCrossSection";
			this.lblCrossSection.Size = new System.Drawing.Size(67, 13);
			this.lblCrossSection.TabIndex = 28;
			this.lblCrossSection.Text = "Příčný profil:";
			// 
			// tbReach
			// 
			this.tbReach.Location = new System.Drawing.Point(92, 82);
			this.tbReach.Name = "tbReach";
			this.tbReach.Size = new System.Drawing.Size(100, 20);
			this.tbReach.TabIndex = 27;
			// 
			// lblReach
			// 
			this.lblReach.AutoSize = true;
			this.lblReach.Location = new System.Drawing.Point(2, 85);
			this.lblReach.Name = "lblReach";
			this.lblReach.Size = new System.Drawing.Size(59, 13);
			this.lblReach.TabIndex = 26;
			this.lblReach.Text = "Úsek toku:";
			// 
			// tbRiver
			// 
			this.tbRiver.Location = new System.Drawing.Point(92, 56);
			this.tbRiver.Name = "tbRiver";
			this.tbRiver.Size = new System.Drawing.Size(100, 20);
			this.tbRiver.TabIndex = 25;
			// 
			// cbSubType
			// 
			this.cbSubType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbSubType.FormattingEnabled = true;
			this.cbSubType.Location = new System.Drawing.Point(52, 29);
			this.cbSubType.Name = "cbSubType";
			this.cbSubType.Size = new System.Drawing.Size(160, 21);
			this.cbSubType.TabIndex = 24;
			// 
			// lblSubType
			// 
			this.lblSubType.AutoSize = true;
			this.lblSubType.Location = new System.Drawing.Point(2, 32);
			this.lblSubType.Name = "lblSubType";
			this.lblSubType.Size = new System.Drawing.Size(28, 13);
			this.lblSubType.TabIndex = 23;
			this.lblSubType.Text = "Typ:";
			// 
			// tbUnEdId
			// 
			this.tbUnEdId.Location = new System.Drawing.Point(92, 3);
			this.tbUnEdId.Name = "tbUnEdId";
			this.tbUnEdId.Size = new System.Drawing.Size(120, 20);
			this.tbUnEdId.TabIndex = 1;
			// 
			// lblRiver
			// 
			this.lblRiver.AutoSize = true;
			this.lblRiver.Location = new System.Drawing.Point(2, 59);
			this.lblRiver.Name = "lblRiver";
			this.lblRiver.Size = new System.Drawing.Size(29, 13);
			this.lblRiver.TabIndex = 4;
			this.lblRiver.Text = "Tok:";
			// 
			// lblStationing
			// 
			this.lblStationing.AutoSize = true;
			this.lblStationing.Location = new System.Drawing.Point(2, 137);
			this.lblStationing.Name = "lblStationing";
			this.lblStationing.Size = new System.Drawing.Size(56, 13);
			this.lblStationing.TabIndex = 10;
			this.lblStationing.Text = "Staničení:";
			// 
			// lblUnEdId
			// 
			this.lblUnEdId.AutoSize = true;
			this.lblUnEdId.Location = new System.Drawing.Point(2, 6);
			this.lblUnEdId.Name = "lblUnEdId";
			this.lblUnEdId.Size = new System.Drawing.Size(41, 13);
			this.lblUnEdId.TabIndex = 0;
			this.lblUnEdId.Text = "Název:";
			// 
			// tbStationing
			// 
			this.tbStationing.Location = new System.Drawing.Point(92, 134);
			this.tbStationing.Name = "tbStationing";
			this.tbStationing.Size = new System.Drawing.Size(120, 20);
			this.tbStationing.TabIndex = 11;
			// 
			// DataGrid
			// 
			this.DataGrid.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
			this.DataGrid.AllowUserToAddRows = false;
			this.DataGrid.AllowUserToDeleteRows = false;
			this.DataGrid.AllowUserToResizeRows = false;
			this.DataGrid.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
			this.DataGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single;
			this.DataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.DataGrid.Dock = System.Windows.Forms.DockStyle.Fill;
			this.DataGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically;
			this.DataGrid.Location = new System.Drawing.Point(0, 0);
			this.DataGrid.Name = "DataGrid";
			this.DataGrid.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single;
			this.DataGrid.RowHeadersWidth = 20;
			this.DataGrid.RowTemplate.Height = 18;
			this.DataGrid.Size = new System.Drawing.Size(469, 113);
			this.DataGrid.TabIndex = 19;
			this.DataGrid.CellMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.DataGrid_CellMouseClick);
			this.DataGrid.KeyUp += new System.Windows.Forms.KeyEventHandler(this.DataGrid_KeyUp);
			// 
			// toolDataUpdateByLocation
			// 
			this.toolDataUpdateByLocation.Name = "toolDataUpdateByLocation";
			this.toolDataUpdateByLocation.Size = new System.Drawing.Size(221, 22);
			this.toolDataUpdateByLocation.Text = "Doplnit data podle umístění";
			this.toolDataUpdateByLocation.Click += new System.EventHandler(this.toolDataUpdateByLocation_Click);
			// 
			// unEdObvebexJunction
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(489, 341);
			this.Controls.Add(this.SplitContainer1);
			this.Controls.Add(this.ToolStrip1);
			this.Controls.Add(this.TableLayoutPanel1);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "unEdObvebexJunction";
			this.ShowIcon = false;
			this.Text = "Editor styčníků";
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.unEdObvebexJunction_FormClosing);
			this.Load += new System.EventHandler(this.unEdObvebexJunction_Load);
			this.Resize += new System.EventHandler(this.unEdObvebexJunction_Resize);
			this.TableLayoutPanel1.ResumeLayout(false);
			this.ToolStrip1.ResumeLayout(false);
			this.ToolStrip1.PerformLayout();
			this.SplitContainer1.Panel1.ResumeLayout(false);
			this.SplitContainer1.Panel1.PerformLayout();
			this.SplitContainer1.Panel2.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.SplitContainer1)).EndInit();
			this.SplitContainer1.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.DataGrid)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
		#region DECLARATION

		#region DATA MEMBERS

		/// <summary>
		/// flag of fill of comboboxes on form with using of classificator
		/// </summary>
		private bool is_loaded;

		/// <summary>
		/// Id of the junction loaded in the edit controls; empty when none is loaded or in query
		/// mode.
		/// </summary>
		private string _mUnEdID = string.Empty;	// gate to table to current row
		/// <summary>
		/// Grid row of the loaded junction; -1 after a refill until a row is loaded.
		/// </summary>
		private int _mRowIndex = -1;	// gate to the row of grid

		/// <summary>
		/// While true, grid clicks do not load a junction.
		/// </summary>
		private bool _mIsFillingGrid = false;	// protection against outer activation of event

		/// <summary>
		/// True while the edit controls act as query fields.
		/// </summary>
		private bool _mIsQuery = false;	// define mode of dialog
		/// <summary>
		/// Extra condition added to the grid filter; cleared by each SetQueryState call and after
		/// an accelerated load.
		/// </summary>
		private string _mQuery = string.Empty;	// SQL query for selecting of data
		/// <summary>
		/// Full filter of the last grid fill, reused by the select, rename and update-by-location
		/// actions to reach the same junctions.
		/// </summary>
		private string _mSqlDataGrid = string.Empty;  // SQL query for selecting of data

		/// <summary>
		/// Set by AccelerateDialogueLoad so Load keeps the single-row grid; cleared by Load or
		/// ShowFeature.
		/// </summary>
		private bool _mAcceleratedLoad = false; // loading flag
		
		#endregion

		#region PROPERTIES

		#endregion

		#endregion
	}

	#endregion
}
