/*
 * Runs one of nine checks on the river network's reach, junction and cross-section tables and
 * marks the matching features as selected. On OK, bApply_Click finds the first checked radio
 * button and calls its Select... method. Each of these methods follows the same steps through the
 * static sellaTiaObvebexMain.sellaTiaService: start progress, post a localized status, walk a
 * feature list while updating progress, set Selected on features (one check also sets Enabled),
 * then end progress, post completion and redraw. Two combo boxes hold sub-options. They are filled
 * when the form is shown and enabled only while their radio button is checked. OK leaves the
 * dialog open, so several checks can be run in turn until Cancel closes it.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using sellaTia.TypeLib;
using System;
using System.Linq;

namespace sellaTia.Brararex.Welratia
{
	public class sellaTiaObvebexSelection : System.Windows.Forms.Form
	{
		#region designer code

		//Form overrides dispose to clean up the component list.
		[System.Diagnostics.DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			// InitializeComponent never assigns components, so it stays null here and the null
			// check is what stops a NullReferenceException on dispose.
			if (disposing && components != null) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		
		//Required by the Windows Form Designer
		private System.ComponentModel.IContainer components;
		
		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;
		/// <summary>
		/// bApply has no DialogResult, so OK runs a check without closing the form. bCancel carries
		/// DialogResult Cancel in the designer as well as in its handler.
		/// </summary>
		internal System.Windows.Forms.Button bApply;
		internal System.Windows.Forms.Button bCancel;
		/// <summary>
		/// The order of this combo's items sets the index codes read by
		/// SelectJunctionConectedToSelectedReaches: 0 both ends, 1 upstream, 2 downstream, 3 all.
		/// </summary>
		internal System.Windows.Forms.ComboBox cbSelectJunctionConectedToSelectedReaches;
		/// <summary>
		/// All radio buttons are added directly to the form's Controls, so they form one group
		/// where only one can be checked. None is checked initially.
		/// </summary>
		internal System.Windows.Forms.RadioButton rbSelectJunctionConectedToSelectedReaches;
		internal System.Windows.Forms.RadioButton rbSelectReachesWithoutConnectedJunction;
		internal System.Windows.Forms.RadioButton rbSelectReachesNotConsistentByRiverID;
		internal System.Windows.Forms.RadioButton rbSelectCrossSectionsConnectedToSelectedRiverReachPoints;
		internal System.Windows.Forms.RadioButton rbSelectCrossSectionsWithoutRiverReachPoint;
		internal System.Windows.Forms.RadioButton rbSelectJunctionNotConnected;
		internal System.Windows.Forms.RadioButton rbSelectOutletJunction;
		/// <summary>
		/// Index 0, 1 and 2 choose junction SUB_TYPE pairs 1/2, 3/4 and 101/102 in
		/// SelectJunctionNotConnected. Any other index falls to a SUB_TYPE=-1 filter.
		/// </summary>
		internal System.Windows.Forms.ComboBox cbSelectJunctionNotConnected;
		internal System.Windows.Forms.RadioButton rbSelectJunctionWithoutCrossSection;
		internal System.Windows.Forms.RadioButton rbSelectUpstreamRiverJunction;
		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
			this.bApply = new System.Windows.Forms.Button();
			this.bCancel = new System.Windows.Forms.Button();
			this.cbSelectJunctionConectedToSelectedReaches = new System.Windows.Forms.ComboBox();
			this.rbSelectJunctionConectedToSelectedReaches = new System.Windows.Forms.RadioButton();
			this.rbSelectReachesWithoutConnectedJunction = new System.Windows.Forms.RadioButton();
			this.rbSelectReachesNotConsistentByRiverID = new System.Windows.Forms.RadioButton();
			this.rbSelectCrossSectionsConnectedToSelectedRiverReachPoints = new System.Windows.Forms.RadioButton();
			this.rbSelectCrossSectionsWithoutRiverReachPoint = new System.Windows.Forms.RadioButton();
			this.rbSelectJunctionNotConnected = new System.Windows.Forms.RadioButton();
			this.rbSelectOutletJunction = new System.Windows.Forms.RadioButton();
			this.cbSelectJunctionNotConnected = new System.Windows.Forms.ComboBox();
			this.rbSelectJunctionWithoutCrossSection = new System.Windows.Forms.RadioButton();
			this.rbSelectUpstreamRiverJunction = new System.Windows.Forms.RadioButton();
			this.TableLayoutPanel1.SuspendLayout();
			this.SuspendLayout();
			//
			//TableLayoutPanel1
			//
			this.TableLayoutPanel1.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.TableLayoutPanel1.ColumnCount = 2;
			this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50f));
			this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50f));
			this.TableLayoutPanel1.Controls.Add(this.bApply, 0, 0);
			this.TableLayoutPanel1.Controls.Add(this.bCancel, 1, 0);
			this.TableLayoutPanel1.Location = new System.Drawing.Point(278, 221);
			this.TableLayoutPanel1.Name = "TableLayoutPanel1";
			this.TableLayoutPanel1.RowCount = 1;
			this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50f));
			this.TableLayoutPanel1.Size = new System.Drawing.Size(146, 29);
			this.TableLayoutPanel1.TabIndex = 2;
			//
			//bApply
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
			//bCancel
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
			//cbSelectJunctionConectedToSelectedReaches
			//
			this.cbSelectJunctionConectedToSelectedReaches.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbSelectJunctionConectedToSelectedReaches.FormattingEnabled = true;
			this.cbSelectJunctionConectedToSelectedReaches.Location = new System.Drawing.Point(295, 34);
			this.cbSelectJunctionConectedToSelectedReaches.Name = "cbSelectJunctionConectedToSelectedReaches";
			this.cbSelectJunctionConectedToSelectedReaches.Size = new System.Drawing.Size(133, 21);
			this.cbSelectJunctionConectedToSelectedReaches.TabIndex = 11;
			//
			//rbSelectJunctionConectedToSelectedReaches
			//
			this.rbSelectJunctionConectedToSelectedReaches.AutoSize = true;
			this.rbSelectJunctionConectedToSelectedReaches.Location = new System.Drawing.Point(12, 35);
			this.rbSelectJunctionConectedToSelectedReaches.Name = "rbSelectJunctionConectedToSelectedReaches";
			this.rbSelectJunctionConectedToSelectedReaches.Size = new System.Drawing.Size(228, 17);
			this.rbSelectJunctionConectedToSelectedReaches.TabIndex = 10;
			this.rbSelectJunctionConectedToSelectedReaches.Text = "Styčníky připojené na vybrané úseky toku:";
			this.rbSelectJunctionConectedToSelectedReaches.UseVisualStyleBackColor = true;
			this.rbSelectJunctionConectedToSelectedReaches.CheckedChanged += new System.EventHandler(this.rbSelectJunctionConectedToSelectedReaches_CheckedChanged);
			//
			//rbSelectReachesWithoutConnectedJunction
			//
			this.rbSelectReachesWithoutConnectedJunction.AutoSize = true;
			this.rbSelectReachesWithoutConnectedJunction.Location = new System.Drawing.Point(12, 12);
			this.rbSelectReachesWithoutConnectedJunction.Name = "rbSelectReachesWithoutConnectedJunction";
			this.rbSelectReachesWithoutConnectedJunction.Size = new System.Drawing.Size(202, 17);
			this.rbSelectReachesWithoutConnectedJunction.TabIndex = 12;
			this.rbSelectReachesWithoutConnectedJunction.Text = "Úseky toku bez napojeného styčníku";
			this.rbSelectReachesWithoutConnectedJunction.UseVisualStyleBackColor = true;
			//
			//rbSelectReachesNotConsistentByRiverID
			//
			this.rbSelectReachesNotConsistentByRiverID.AutoSize = true;
			this.rbSelectReachesNotConsistentByRiverID.Location = new System.Drawing.Point(12, 58);
			this.rbSelectReachesNotConsistentByRiverID.Name = "rbSelectReachesNotConsistentByRiverID";
			this.rbSelectReachesNotConsistentByRiverID.Size = new System.Drawing.Size(256, 17);
			this.rbSelectReachesNotConsistentByRiverID.TabIndex = 13;
			this.rbSelectReachesNotConsistentByRiverID.Text = "Nespojité úseky toku (nekozistentní dle ID Toku)";
			this.rbSelectReachesNotConsistentByRiverID.UseVisualStyleBackColor = true;
			//
			//rbSelectCrossSectionsConnectedToSelectedRiverReachPoints
			//
			this.rbSelectCrossSectionsConnectedToSelectedRiverReachPoints.AutoSize = true;
			this.rbSelectCrossSectionsConnectedToSelectedRiverReachPoints.Location = new System.Drawing.Point(12, 81);
			this.rbSelectCrossSectionsConnectedToSelectedRiverReachPoints.Name = "rbSelectCrossSectionsConnectedToSelectedRiverReachPoints";
			this.rbSelectCrossSectionsConnectedToSelectedRiverReachPoints.Size = new System.Drawing.Size(295, 17);
			this.rbSelectCrossSectionsConnectedToSelectedRiverReachPoints.TabIndex = 14;
			this.rbSelectCrossSectionsConnectedToSelectedRiverReachPoints.Text = "Příčné profily propojené s vybranými styčníky úseku toku";
			this.rbSelectCrossSectionsConnectedToSelectedRiverReachPoints.UseVisualStyleBackColor = true;
			//
			//rbSelectCrossSectionsWithoutRiverReachPoint
			//
			this.rbSelectCrossSectionsWithoutRiverReachPoint.AutoSize = true;
			this.rbSelectCrossSectionsWithoutRiverReachPoint.Location = new System.Drawing.Point(12, 104);
			this.rbSelectCrossSectionsWithoutRiverReachPoint.Name = "rbSelectCrossSectionsWithoutRiverReachPoint";
			this.rbSelectCrossSectionsWithoutRiverReachPoint.Size = new System.Drawing.Size(328, 17);
			this.rbSelectCrossSectionsWithoutRiverReachPoint.TabIndex = 15;
			this.rbSelectCrossSectionsWithoutRiverReachPoint.Text = "Příčné profily bez styčníku úseku toku (nebo se špatnou pozicí)";
			this.rbSelectCrossSectionsWithoutRiverReachPoint.UseVisualStyleBackColor = true;
			//
			//rbSelectJunctionNotConnected
			//
			this.rbSelectJunctionNotConnected.AutoSize = true;
			this.rbSelectJunctionNotConnected.Location = new System.Drawing.Point(12, 127);
			this.rbSelectJunctionNotConnected.Name = "rbSelectJunctionNotConnected";
			this.rbSelectJunctionNotConnected.Size = new System.Drawing.Size(129, 17);
			this.rbSelectJunctionNotConnected.TabIndex = 16;
			this.rbSelectJunctionNotConnected.Text = "Nepřipojené styčníky:";
			this.rbSelectJunctionNotConnected.UseVisualStyleBackColor = true;
			this.rbSelectJunctionNotConnected.CheckedChanged += new System.EventHandler(this.rbSelectJunctionNotConnected_CheckedChanged);
			//
			//rbSelectOutletJunction
			//
			this.rbSelectOutletJunction.AutoSize = true;
			this.rbSelectOutletJunction.Location = new System.Drawing.Point(12, 150);
			this.rbSelectOutletJunction.Name = "rbSelectOutletJunction";
			this.rbSelectOutletJunction.Size = new System.Drawing.Size(218, 17);
			this.rbSelectOutletJunction.TabIndex = 17;
			this.rbSelectOutletJunction.Text = "Výústní styčníky toků (výtok ze systému)";
			this.rbSelectOutletJunction.UseVisualStyleBackColor = true;
			//
			//cbSelectJunctionNotConnected
			//
			this.cbSelectJunctionNotConnected.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbSelectJunctionNotConnected.FormattingEnabled = true;
			this.cbSelectJunctionNotConnected.Location = new System.Drawing.Point(203, 126);
			this.cbSelectJunctionNotConnected.Name = "cbSelectJunctionNotConnected";
			this.cbSelectJunctionNotConnected.Size = new System.Drawing.Size(225, 21);
			this.cbSelectJunctionNotConnected.TabIndex = 18;
			//
			//rbSelectJunctionWithoutCrossSection
			//
			this.rbSelectJunctionWithoutCrossSection.AutoSize = true;
			this.rbSelectJunctionWithoutCrossSection.Location = new System.Drawing.Point(12, 196);
			this.rbSelectJunctionWithoutCrossSection.Name = "rbSelectJunctionWithoutCrossSection";
			this.rbSelectJunctionWithoutCrossSection.Size = new System.Drawing.Size(224, 17);
			this.rbSelectJunctionWithoutCrossSection.TabIndex = 19;
			this.rbSelectJunctionWithoutCrossSection.Text = "Styčníky bez připojeného příčného profilu";
			this.rbSelectJunctionWithoutCrossSection.UseVisualStyleBackColor = true;
			//
			//rbSelectUpstreamRiverJunction
			//
			this.rbSelectUpstreamRiverJunction.AutoSize = true;
			this.rbSelectUpstreamRiverJunction.Location = new System.Drawing.Point(12, 173);
			this.rbSelectUpstreamRiverJunction.Name = "rbSelectUpstreamRiverJunction";
			this.rbSelectUpstreamRiverJunction.Size = new System.Drawing.Size(245, 17);
			this.rbSelectUpstreamRiverJunction.TabIndex = 20;
			this.rbSelectUpstreamRiverJunction.Text = "Vstupní/horní styčníky toků (vtok do systému)";
			this.rbSelectUpstreamRiverJunction.UseVisualStyleBackColor = true;
			//
			//sellaTiaObvebexSelection
			//
			this.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(436, 262);
			this.Controls.Add(this.rbSelectUpstreamRiverJunction);
			this.Controls.Add(this.rbSelectJunctionWithoutCrossSection);
			this.Controls.Add(this.cbSelectJunctionNotConnected);
			this.Controls.Add(this.rbSelectOutletJunction);
			this.Controls.Add(this.rbSelectJunctionNotConnected);
			this.Controls.Add(this.rbSelectCrossSectionsWithoutRiverReachPoint);
			this.Controls.Add(this.rbSelectCrossSectionsConnectedToSelectedRiverReachPoints);
			this.Controls.Add(this.rbSelectReachesNotConsistentByRiverID);
			this.Controls.Add(this.rbSelectReachesWithoutConnectedJunction);
			this.Controls.Add(this.cbSelectJunctionConectedToSelectedReaches);
			this.Controls.Add(this.rbSelectJunctionConectedToSelectedReaches);
			this.Controls.Add(this.TableLayoutPanel1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "sellaTiaObvebexSelection";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.Text = "Výběry dat";
			this.Load += new System.EventHandler(this.sellaTiaObvebexSelection_Load);
			this.Shown += new System.EventHandler(this.sellaTiaObvebexSelection_Shown);
			this.TableLayoutPanel1.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		#endregion
		
		public sellaTiaObvebexSelection()
		{

			//This call is required by the Windows Form Designer.
			InitializeComponent();
		}
		
		
		/// <summary>
		/// Control texts are localized first. Both combos then start disabled, and only the
		/// CheckedChanged handlers enable them again.
		/// </summary>
		private void sellaTiaObvebexSelection_Load(System.Object sender, System.EventArgs e)
		{
			sellaTiaObvebexMain.UpdateLanguageOfForm(this);

			cbSelectJunctionConectedToSelectedReaches.Enabled = false;
			cbSelectJunctionNotConnected.Enabled = false;
		}

		/// <summary>
		/// Load has already run by the time Shown fires. Clear keeps items from doubling if the
		/// form is shown again. Setting SelectedIndex to 0 means a default sub-option is chosen as
		/// soon as the combo is enabled.
		/// </summary>
		private void sellaTiaObvebexSelection_Shown(object sender, EventArgs e)
		{
			//
			// selection of  junctions connected to selected reaches
			//
			cbSelectJunctionConectedToSelectedReaches.Items.Clear();
			// These four Add calls must stay in this order, because the selection code compares
			// SelectedIndex against 0 to 3.
			cbSelectJunctionConectedToSelectedReaches.Items.Add(sellaTiaObvebexMain.UpdateLanguageOfItem("upstream_downstream"));
			cbSelectJunctionConectedToSelectedReaches.Items.Add(sellaTiaObvebexMain.UpdateLanguageOfItem("upstream"));
			cbSelectJunctionConectedToSelectedReaches.Items.Add(sellaTiaObvebexMain.UpdateLanguageOfItem("downstream"));
			cbSelectJunctionConectedToSelectedReaches.Items.Add(sellaTiaObvebexMain.UpdateLanguageOfItem("all"));
			cbSelectJunctionConectedToSelectedReaches.SelectedIndex = 0;

			//
			// selection of junction not connected
			//
			cbSelectJunctionNotConnected.Items.Clear();
			// This order matches the case labels of the SUB_TYPE switch in
			// SelectJunctionNotConnected.
			cbSelectJunctionNotConnected.Items.Add(sellaTiaObvebexMain.UpdateLanguageOfItem("junction_1_2"));
			cbSelectJunctionNotConnected.Items.Add(sellaTiaObvebexMain.UpdateLanguageOfItem("junction_3_4"));
			cbSelectJunctionNotConnected.Items.Add(sellaTiaObvebexMain.UpdateLanguageOfItem("junction_101_102"));
			cbSelectJunctionNotConnected.SelectedIndex = 0;
		}
		

		/// <summary>
		/// Radio buttons are tested in a fixed order and only the first checked one runs. When none
		/// is checked, as right after opening, the click does nothing.
		/// </summary>
		private void bApply_Click(System.Object sender, System.EventArgs e)
		{
			if (rbSelectReachesWithoutConnectedJunction.Checked)
			{
				SelectReachesWithoutConnectedJunction(); // select reaches without connected junction
				return;
			}
			else if (rbSelectJunctionConectedToSelectedReaches.Checked)
			{
				SelectJunctionConectedToSelectedReaches(); // select junction connected on selected reaches
				return;
			}
			else if (rbSelectReachesNotConsistentByRiverID.Checked)
			{
				SelectReachesNotConsistentByRiverID(); // select reaches not connected by river ID
				return;
			}
			else if (rbSelectCrossSectionsConnectedToSelectedRiverReachPoints.Checked)
			{
				SelectCrossSectionsConnectedToSelectedRiverReachPoints(); // select cross sections connected on selected river reach points
				return;
			}
			else if (rbSelectCrossSectionsWithoutRiverReachPoint.Checked)
			{
				SelectCrossSectionsWithoutRiverReachPoint(); // select cross sections without river reach points connected
				return;
			}
			else if (rbSelectJunctionNotConnected.Checked)
			{
				SelectJunctionNotConnected(); // select junction without connected reaches
				return;
			}
			else if (rbSelectOutletJunction.Checked)
			{
				SelectOutletJunction(); // select outlet junction on enabled rivers
				return;
			}
			else if (rbSelectUpstreamRiverJunction.Checked)
			{
				SelectUpstreamRiverJunction(); // select river upstream junctions
				return;
			}
			else if (rbSelectJunctionWithoutCrossSection.Checked)
			{
				SelectJunctionWithoutCrossSection(); // select enabled junctions which do not have enabled cross section
				return;
			}
		}
		
		/// <summary>
		/// Setting DialogResult explicitly means the caller sees Cancel no matter how the dialog
		/// was opened.
		/// </summary>
		private void bCancel_Click(System.Object sender, System.EventArgs e)
		{
			this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.Close();
		}

		/// <summary>
		/// CheckedChanged fires on the button being unchecked as well, so picking another option
		/// disables this combo again.
		/// </summary>
		private void rbSelectJunctionConectedToSelectedReaches_CheckedChanged(object sender, System.EventArgs e)
		{
			cbSelectJunctionConectedToSelectedReaches.Enabled = rbSelectJunctionConectedToSelectedReaches.Checked;
		}

		/// <summary>
		/// Same pairing as above: the combo is usable only while its radio button is checked.
		/// </summary>
		private void rbSelectJunctionNotConnected_CheckedChanged(object sender, System.EventArgs e)
		{
			cbSelectJunctionNotConnected.Enabled = rbSelectJunctionNotConnected.Checked;
		}

		//
		// select junction connected on selected reaches
		//
		private void SelectJunctionConectedToSelectedReaches()
		{
			// An index of -1 means no item is chosen, and then nothing happens, not even progress.
			// Shown sets 0, so this mainly matters before items exist.
			int index = cbSelectJunctionConectedToSelectedReaches.SelectedIndex;
			if (index > -1) { //either downstream, upstream or all junction
				sellaTiaObvebexMain.sellaTiaService.StartProgress();
				sellaTiaObvebexMain.sellaTiaService.StatusValue(string.Format(sellaTiaObvebexMain.UpdateLanguageOfItem("status_selecting"), rbSelectJunctionConectedToSelectedReaches.Text));
				sellaTiaObvebexMain.sellaTiaService.ProgressValue(0);
				IFeatureTable tableReach = sellaTiaObvebexMain.sellaTiaService.get_Table("r_reach");
				// Only reaches that are both enabled and currently selected are used as the
				// starting set.
				List<IFeature> lineReach = tableReach.SelectFeatures("ENABLED=true and SELECTED=true");
				if (lineReach != null && lineReach.Count > 0) {
					List<IFeature> listFeature = null;
					int countLine = lineReach.Count;
					int r = 0;
					for (int pomR = 0; pomR < countLine; pomR++) {
						// Dividing by count+1 keeps progress below 100. For example, with 4
						// reaches, pomR 0..3 gives 0, 20, 40 and 60.
						r = (100 * pomR) / (countLine + 1);
						sellaTiaObvebexMain.sellaTiaService.ProgressValue(r);
						//
						// add upstream junctions
						//
						if (index == 0 | index == 1 | index == 3)
						{
							// Marks the junction the helper reports as this reach's upstream end.
							unEdObvebexAttributes.GetReachUpstreamJunction(lineReach[pomR]).Selected = true;
						}
						//
						// add downstream junctions
						//

						if (index == 0 | index == 2 | index == 3)
						{
							unEdObvebexAttributes.GetReachDownstreamJunction(lineReach[pomR]).Selected = true;
						}

						// The "all" option also selects every enabled junction whose c_r_reach
						// column holds this reach's ID, not just the two ends.
						if (index == 3)
						{ // all junctions of given reach
							listFeature = sellaTiaObvebexMain.sellaTiaService.get_Table("r_junction").SelectFeatures(string.Format("ENABLED=true and c_r_reach='{0}'", lineReach[pomR].sellaTiaID));
							if (listFeature != null && listFeature.Count > 0) {
								int countJ = listFeature.Count;
								for (int pomJ = 0; pomJ < countJ; pomJ++)
								{
									listFeature[pomJ].Selected =true;
								}
							}
						}
					}
				}
				// Finishing steps run even when no reach matched, so the status always ends with
				// completion.
				sellaTiaObvebexMain.sellaTiaService.EndProgress();
				sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfItem("status_completed"));
				sellaTiaObvebexMain.sellaTiaService.Redraw();
			}
		}

		//
		// select reaches without connected junction
		//
		private void SelectReachesWithoutConnectedJunction()
		{
			sellaTiaObvebexMain.sellaTiaService.StartProgress();
			sellaTiaObvebexMain.sellaTiaService.StatusValue(string.Format(sellaTiaObvebexMain.UpdateLanguageOfItem("status_selecting"), rbSelectReachesWithoutConnectedJunction.Text));
			sellaTiaObvebexMain.sellaTiaService.ProgressValue(0);
			IFeatureTable tableReach = sellaTiaObvebexMain.sellaTiaService.get_Table("r_reach");
			// Every enabled reach is checked, whether selected or not.
			List<IFeature> line = tableReach.SelectFeatures("ENABLED=true"); 
			if (line != null && line.Count > 0) {
				int countReach = line.Count;
				IFeature feature = null;
				int r = 0;
				for (int pomR = 0; pomR < countReach; pomR++) {
					r = (100 * pomR) / (countReach + 1);
					sellaTiaObvebexMain.sellaTiaService.ProgressValue(r);
					//
					// upstream junction
					//
					feature = unEdObvebexAttributes.GetReachUpstreamJunction(line[pomR]);
					// With no upstream junction, the reach itself is selected.
					if (feature == null) {
						line[pomR].Selected = true;
					} else {
						// An existing but disabled junction is re-enabled and selected instead of
						// the reach. This check therefore changes data, not only selection.
						if (!(feature.Enabled)) {
							feature.Enabled = true;
							feature.Selected = true;
						}
					}

					//
					// downstream junction
					//
					feature = unEdObvebexAttributes.GetReachDownstreamJunction(line[pomR]);
					// The downstream end follows the same rule. A reach missing both ends is
					// simply set Selected twice.
					if (feature == null) {
						line[pomR].Selected = true;
					} else {
						if (!(feature.Enabled)) {
							feature.Enabled = true;
							feature.Selected = true;
						}
					}
				}
			}
			sellaTiaObvebexMain.sellaTiaService.EndProgress();
			sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfItem("status_completed"));
			sellaTiaObvebexMain.sellaTiaService.Redraw();
		}

		//
		// select reaches not connected by river ID
		//
		private void SelectReachesNotConsistentByRiverID()
		{
			sellaTiaObvebexMain.sellaTiaService.StartProgress();
			sellaTiaObvebexMain.sellaTiaService.StatusValue(string.Format(sellaTiaObvebexMain.UpdateLanguageOfItem("status_selecting"), rbSelectReachesNotConsistentByRiverID.Text));
			sellaTiaObvebexMain.sellaTiaService.ProgressValue(0);
			List<string> listRiverName = unEdObvebexFindSelect.GetListOfRiverNames("");
			if (listRiverName != null && listRiverName.Count > 0) {
				List<IFeature> line  = null;
				bool notConsistent = false;
				int countRiver = listRiverName.Count;
				int r = 0;
				int countLine = 0;
				for ( int pomR = 0; pomR < countRiver; pomR++) {
					r = (100 * pomR) / (countRiver + 1);
					sellaTiaObvebexMain.sellaTiaService.ProgressValue(r);
					// notConsistent is passed by ref and read right after the call, so its value
					// for each river comes from this call.
					line = unEdObvebexFindSelect.GetLineOfRiverReachesInTheRightOrder(listRiverName[pomR], ref notConsistent);
					if (line != null && line.Count > 0) {
						// Here and in the outlet and upstream checks, a false flag is what leads
						// to the whole river being treated as broken: every reach returned for it
						// is selected.
						if (!notConsistent) { // river is not consistent
							countLine = line.Count;
							for (int pomL = 0; pomL < countLine; pomL++) {
								line[pomL].Selected = true;
							}
						}
					} else {
						// A river with no reaches is reported through GlobalWriteError instead of
						// being selected.
						sellaTiaObvebexMain.GlobalWriteError("", null, string.Format(sellaTiaObvebexMain.UpdateLanguageOfItem("prompt_river_has_no_reach"), listRiverName[pomR]));
					}
				}
			}
			sellaTiaObvebexMain.sellaTiaService.EndProgress();
			sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfItem("status_completed"));
			sellaTiaObvebexMain.sellaTiaService.Redraw();
		}

		//
		// select cross sections connected to selected river reach points
		//
		private void SelectCrossSectionsConnectedToSelectedRiverReachPoints()
		{
			sellaTiaObvebexMain.sellaTiaService.StartProgress();
			sellaTiaObvebexMain.sellaTiaService.StatusValue(string.Format(sellaTiaObvebexMain.UpdateLanguageOfItem("status_selecting"), rbSelectCrossSectionsConnectedToSelectedRiverReachPoints.Text));
			sellaTiaObvebexMain.sellaTiaService.ProgressValue(0);
			// Starts from junctions that are enabled and selected. A cross section is reached only
			// through a junction's link.
			List<IFeature> junctions = sellaTiaObvebexMain.sellaTiaService.get_Table("r_junction").SelectFeatures("ENABLED=true and SELECTED=true"); // selected junctions
			if (junctions != null && junctions.Count > 0) {
				string sellaTiaID = string.Empty;
				IFeature feature = null;
				int countJunction = junctions.Count;
				int r = 0;
				for (int pomL = 0; pomL < countJunction; pomL++) {
					// This divides by the count itself, not count+1. The guard above ensures the
					// count is at least 1, and the last value is 100*(n-1)/n.
					r = (100 * pomL) / (countJunction);
					sellaTiaObvebexMain.sellaTiaService.ProgressValue(r);
					// The name linked to the junction is used as a feature ID in r_cross_section.
					// An empty name is skipped.
					sellaTiaID = unEdObvebexAttributes.GetJunctionCrossSectionName(junctions[pomL]);
					if (sellaTiaID.Length > 0) {
						feature = sellaTiaObvebexMain.sellaTiaService.get_Table("r_cross_section").get_Feature(sellaTiaID);
						// Disabled or missing cross sections are left alone, and only enabled ones
						// are selected.
						if ((feature != null) && feature.Enabled) {
							feature.Selected = true;
						}
					}
				}
			}
			sellaTiaObvebexMain.sellaTiaService.EndProgress();
			sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfItem("status_completed"));
			sellaTiaObvebexMain.sellaTiaService.Redraw();
		}
		
		//
		// select cross sections without river reach point
		//
		private void SelectCrossSectionsWithoutRiverReachPoint()
		{
			sellaTiaObvebexMain.sellaTiaService.StartProgress();
			sellaTiaObvebexMain.sellaTiaService.StatusValue(string.Format(sellaTiaObvebexMain.UpdateLanguageOfItem("status_selecting"), rbSelectCrossSectionsWithoutRiverReachPoint.Text));
			sellaTiaObvebexMain.sellaTiaService.ProgressValue(0);
			// Every enabled cross section is examined, whatever its current selection.
			List<IFeature> line = sellaTiaObvebexMain.sellaTiaService.get_Table("r_cross_section").SelectFeatures("ENABLED=true");
			if (line != null && line.Count > 0) {
				float[] _chainage = null;
				float[] _longProfileValue = null;
				string[] _sellaTiaID = null;
				int[] _specificationCode = null;
				List<int> _specList = null;
				List<IFeature> junctions = null;
				float junctionLevel = 0;
				int countLine = line.Count;
				int r = 0;
				for (int pomL = 0; pomL < countLine; pomL++) {
					r = (100 * pomL) / (countLine);
					sellaTiaObvebexMain.sellaTiaService.ProgressValue(r);
					// The four arrays are filled in parallel, so a position found in the code list
					// also indexes the matching ID in _sellaTiaID.
					unEdObvebexAttributes.FillCrossSectionSpecification(line[pomL], ref _chainage, ref _longProfileValue, ref _sellaTiaID, ref _specificationCode);
					//
					// convert array to list
					//
					_specList = _specificationCode.ToList();
					// A section whose code list contains neither 1 nor 2 is selected at once.
					if (!_specList.Contains(1) && !_specList.Contains(2)) {
						// there is no connection with reach
						line[pomL].Selected = true;
						continue;
					}

					//
					// index for chainages
					//
					int italong = _specList.IndexOf(1);
					if (italong < 0)
					{
						italong = _specList.IndexOf(2);
					}
					int downsal = _specList.IndexOf(3);
					if (downsal < 0)
					{
						downsal = _specList.IndexOf(101);
					}
					int upsal = _specList.IndexOf(4);
					if (upsal < 0)
					{
						upsal = _specList.IndexOf(102);
					}
					// If either end code is missing, the section is selected.
					if (downsal < 0 || upsal < 0)
					{
						// there is no proper order
						line[pomL].Selected = true;
						continue;
					}

					///
					///   |----downsal---------------------------------upsal------|
					/// --o--------o--------X-------X------X--------X----X-------o--chainage
					///                     italong
					///
					if (upsal <= italong || italong <= downsal)
					{
						// there is no proper the order of chainages 
						line[pomL].Selected = true;
						continue;
					}

					//
					// search connected junctions
					//
					junctions = sellaTiaObvebexMain.sellaTiaService.get_Table("r_junction").SelectFeatures(string.Format("ENABLED=true and UNEDID='{0}'", _sellaTiaID[italong]));
					if (junctions == null || junctions.Count < 1)
					{
						// With no such junction, the section is selected.
						line[pomL].Selected = true;
						continue;
					}

					//
					// position of start and end into polyline
					//
					sellaTiaObvebexMain.PointOnPolyline_PositionInvestigation(line[pomL].GraphicObject.Vertexes,junctions[0].GraphicObject.Vertexes[0], ref downsal, ref upsal);
					if (downsal < 0 && upsal < 0)
					{ // there is no point on polyline
						line[pomL].Selected = true;
						continue;
					}

					//
					// difference with junction bottom
					//
					junctionLevel = unEdObvebexAttributes.GetJunctionInvertLevel(junctions[0]);
					// The junction's invert level must match the Z of the vertex right after
					// downsal within 0.01. For example, a level of 245.30 against a Z of 245.315
					// differs by 0.015, so the section is selected. A junction with no invert level
					// (NULL_VALUE) is always treated as a mismatch.
					if (junctionLevel == unEdObvebexAttributes.NULL_VALUE || (Math.Abs(junctionLevel - line[pomL].GraphicObject.Vertexes[downsal + 1].Z) > 0.01f))
					{
						line[pomL].Selected = true;
					}
				}
			}
			sellaTiaObvebexMain.sellaTiaService.EndProgress();
			sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfItem("status_completed"));
			sellaTiaObvebexMain.sellaTiaService.Redraw();
		}

		//
		// select junction not connected
		//
		private void SelectJunctionNotConnected()
		{
			sellaTiaObvebexMain.sellaTiaService.StartProgress();
			sellaTiaObvebexMain.sellaTiaService.StatusValue(string.Format(sellaTiaObvebexMain.UpdateLanguageOfItem("status_selecting"), rbSelectJunctionNotConnected.Text));
			sellaTiaObvebexMain.sellaTiaService.ProgressValue(0);
			bool subTypeIs3or4 = false;
			string strWhere = string.Empty;
			// For sub-options 0 and 2, a junction is selected purely for having no upstream and no
			// downstream features. Sub-option 1 adds a cross-section test.
			switch (cbSelectJunctionNotConnected.SelectedIndex) {
				case 0:
					strWhere = "ENABLED=true and (SUB_TYPE=1 or SUB_TYPE=2)";
					break;
				case 1:
					strWhere = "ENABLED=true and (SUB_TYPE=3 or SUB_TYPE=4)";
					subTypeIs3or4 = true;
					break;
				case 2:
					strWhere = "ENABLED=true and (SUB_TYPE=101 or SUB_TYPE=102)";
					break;
				default:
					strWhere = "ENABLED=true and SUB_TYPE=-1";
					break;
			}
			List<IFeature> junctions = sellaTiaObvebexMain.sellaTiaService.get_Table("r_junction").SelectFeatures(strWhere);
			if (junctions != null && junctions.Count > 0) {
				List<IFeature> lineReach = null;
				int countJunction = junctions.Count;
				int r = 0;
				for (int pomL = 0; pomL < countJunction; pomL++) {
					r = (100 * pomL) / (countJunction + 1);
					sellaTiaObvebexMain.sellaTiaService.ProgressValue(r);
					// A junction counts as unconnected only when both the upstream and the
					// downstream lists are null or empty. The downstream lookup runs only if the
					// upstream list is empty.
					lineReach = sellaTiaObvebexMain.sellaTiaService.GetListOfUpstreamFeatures(junctions[pomL]);
					if (lineReach == null || lineReach.Count < 1) {
						lineReach = sellaTiaObvebexMain.sellaTiaService.GetListOfDownstreamFeatures(junctions[pomL]);
						if (lineReach == null || lineReach.Count < 1) {
							// For sub-types 3 and 4, an unconnected junction is still left
							// unselected if it links to an existing, enabled cross section. It is
							// selected when the name is empty, or the section is missing or
							// disabled.
							if (subTypeIs3or4) { // junction 3 or 4
								string crossName = unEdObvebexAttributes.GetJunctionCrossSectionName(junctions[pomL]);
								if (crossName.Length > 0) {
									IFeature feature = sellaTiaObvebexMain.sellaTiaService.get_Table("r_cross_section").get_Feature(crossName);
									if (feature ==  null || !(feature.Enabled)) {
										junctions[pomL].Selected = true;
									}
								} else {
									junctions[pomL].Selected = true;
								}
							} else {
								junctions[pomL].Selected = true;
							}
						}
					}
				}
			}
			sellaTiaObvebexMain.sellaTiaService.EndProgress();
			sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfItem("status_completed"));
			sellaTiaObvebexMain.sellaTiaService.Redraw();
		}

		//
		// select outlet junction on enabled rivers
		//
		private void SelectOutletJunction()
		{
			sellaTiaObvebexMain.sellaTiaService.StartProgress();
			sellaTiaObvebexMain.sellaTiaService.StatusValue(string.Format(sellaTiaObvebexMain.UpdateLanguageOfItem("status_selecting"), rbSelectOutletJunction.Text));
			sellaTiaObvebexMain.sellaTiaService.ProgressValue(0);
			// Only enabled rivers are examined.
			List<string> listOfRiverName = unEdObvebexFindSelect.GetListOfRiverNames("ENABLED=true");
			if (listOfRiverName != null && listOfRiverName.Count > 0) {
				bool notConsistent = false;
				List<IFeature> linesReach;
				List<IFeature> lines;
				IFeature feature = null;
				int countRiver = listOfRiverName.Count;
				int r = 0;
				for (int pomR = 0; pomR < countRiver; pomR++) {
					r = (100 * pomR) / (countRiver);
					sellaTiaObvebexMain.sellaTiaService.ProgressValue(r);

					linesReach = unEdObvebexFindSelect.GetLineOfRiverReachesInTheRightOrder(listOfRiverName[pomR], ref notConsistent);

					// The non-short-circuit & evaluates both sides. The body runs only when
					// reaches were returned and the flag came back true.
					if ((linesReach != null && linesReach.Count > 0) & (notConsistent)) {
						// Takes the downstream junction of the first reach in the ordered list.
						// The upstream check takes the upstream junction of the last reach, so the
						// list is read as running from downstream to upstream.
						feature = unEdObvebexAttributes.GetReachDownstreamJunction(linesReach[0]);
						lines = sellaTiaObvebexMain.sellaTiaService.GetListOfDownstreamFeatures(feature);
						// The candidate is selected only if nothing lies downstream of it and it
						// belongs to the r_junction table.
						if (lines == null || lines.Count < 1) {
							if (feature.Parent.Name.Equals("r_junction")) {
								feature.Selected = true;
							}
						}
					}
				}
			}
			sellaTiaObvebexMain.sellaTiaService.EndProgress();
			sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfItem("status_completed"));
			sellaTiaObvebexMain.sellaTiaService.Redraw();
		}

		//
		// select upstream junction on enabled rivers
		//
		private void SelectUpstreamRiverJunction()
		{
			sellaTiaObvebexMain.sellaTiaService.StartProgress();
			sellaTiaObvebexMain.sellaTiaService.StatusValue(string.Format(sellaTiaObvebexMain.UpdateLanguageOfItem("status_selecting"), rbSelectUpstreamRiverJunction.Text));
			sellaTiaObvebexMain.sellaTiaService.ProgressValue(0);
			// Mirrors SelectOutletJunction at the other end of each enabled river.
			List<string> listOfRiverName = unEdObvebexFindSelect.GetListOfRiverNames("ENABLED=true");
			if (listOfRiverName != null && listOfRiverName.Count > 0) {
				bool notConsistent = false;
				List<IFeature> linesReach;
				List<IFeature> lines;
				IFeature feature = null;
				int countRiver = listOfRiverName.Count;
				int r = 0;
				int lastReach = 0;
				for (int pomR = 0; pomR < countRiver; pomR++) {
					r = (100 * pomR) / (countRiver);
					sellaTiaObvebexMain.sellaTiaService.ProgressValue(r);

					linesReach = unEdObvebexFindSelect.GetLineOfRiverReachesInTheRightOrder(listOfRiverName[pomR], ref notConsistent);

					if ((linesReach != null && linesReach.Count > 0) & (notConsistent)) {
						// The last reach in the ordered list provides the upstream-end junction.
						lastReach = (linesReach.Count - 1);
						feature = unEdObvebexAttributes.GetReachUpstreamJunction(linesReach[lastReach]);
						lines = sellaTiaObvebexMain.sellaTiaService.GetListOfUpstreamFeatures(feature);
						// The candidate is selected only when no features lie upstream of it and
						// it belongs to r_junction.
						if (lines == null || lines.Count < 1) {
							if (feature.Parent.Name.Equals("r_junction")) {
								feature.Selected = true;
							}
						}
					}
				}
			}
			sellaTiaObvebexMain.sellaTiaService.EndProgress();
			sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfItem("status_completed"));
			sellaTiaObvebexMain.sellaTiaService.Redraw();
		}

		//
		// select junction without attached cross section
		//
		private void SelectJunctionWithoutCrossSection()
		{
			sellaTiaObvebexMain.sellaTiaService.StartProgress();
			sellaTiaObvebexMain.sellaTiaService.StatusValue(string.Format(sellaTiaObvebexMain.UpdateLanguageOfItem("status_selecting"), rbSelectJunctionWithoutCrossSection.Text));
			sellaTiaObvebexMain.sellaTiaService.ProgressValue(0);
			string where = "ENABLED=true";
			// Every enabled junction is examined, whatever its current selection.
			List<IFeature> junctions = sellaTiaObvebexMain.sellaTiaService.get_Table("r_junction").SelectFeatures(where);
			if (junctions != null && junctions.Count > 0) {
				string sellaTiaID = string.Empty;
				IFeature feature = null;
				int countJunction = junctions.Count;
				int r = 0;
				for (int pomL = 0; pomL < countJunction; pomL++) {
					r = (100 * pomL) / (countJunction + 1);
					sellaTiaObvebexMain.sellaTiaService.ProgressValue(r);
					sellaTiaID = unEdObvebexAttributes.GetJunctionCrossSectionName(junctions[pomL]);
					// A junction stays unselected only when its linked name finds an enabled cross
					// section. An empty name, a missing feature or a disabled one all select it.
					if (sellaTiaID.Length > 0) {
						feature = sellaTiaObvebexMain.sellaTiaService.get_Table("r_cross_section").get_Feature(sellaTiaID);
						if (feature != null) {
							if (!(feature.Enabled)) {
								junctions[pomL].Selected = true;
							}
						} else {
							junctions[pomL].Selected = true;
						}
					} else {
						junctions[pomL].Selected = true;
					}
				}
			}
			sellaTiaObvebexMain.sellaTiaService.EndProgress();
			sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfItem("status_completed"));
			sellaTiaObvebexMain.sellaTiaService.Redraw();
		}
	}
}
