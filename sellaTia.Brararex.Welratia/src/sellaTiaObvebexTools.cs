/*
 * Runs one of two edits on every enabled, selected reach of the r_reach table when OK is pressed:
 * reversing its connections through the service, or storing its polyline length as the reach
 * length. Loading localizes the form's texts, and Cancel closes it through CancelButton. Each run
 * is wrapped in a progress bar and followed by status, property grid and redraw updates.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using sellaTia.TypeLib;

namespace sellaTia.Brararex.Welratia
{
	/// <summary>
	/// Functions dialogue of the river network (Tools menu): the checked function runs on the
	/// selected enabled reaches, as the sewer and water tools dialogues work on selected pipes.
	/// </summary>
	public class sellaTiaObvebexTools : System.Windows.Forms.Form
	{
		#region designer code

		internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;
		internal System.Windows.Forms.Button bApply;
		internal System.Windows.Forms.Button bCancel;
		internal System.Windows.Forms.RadioButton rbChangeSelectedReachesDirection;
		internal System.Windows.Forms.RadioButton rbRecalculateSelectedReachesLength;

		private void InitializeComponent()
		{
			this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
			this.bApply = new System.Windows.Forms.Button();
			this.bCancel = new System.Windows.Forms.Button();
			this.rbChangeSelectedReachesDirection = new System.Windows.Forms.RadioButton();
			this.rbRecalculateSelectedReachesLength = new System.Windows.Forms.RadioButton();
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
			this.TableLayoutPanel1.Location = new System.Drawing.Point(278, 67);
			this.TableLayoutPanel1.Name = "TableLayoutPanel1";
			this.TableLayoutPanel1.RowCount = 1;
			this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50f));
			this.TableLayoutPanel1.Size = new System.Drawing.Size(146, 29);
			//
			//bApply
			//
			this.bApply.Anchor = System.Windows.Forms.AnchorStyles.None;
			this.bApply.Location = new System.Drawing.Point(3, 3);
			this.bApply.Name = "bApply";
			this.bApply.Size = new System.Drawing.Size(67, 23);
			this.bApply.Text = "OK";
			this.bApply.Click += new System.EventHandler(this.bApply_Click);
			//
			//bCancel
			//
			this.bCancel.Anchor = System.Windows.Forms.AnchorStyles.None;
			this.bCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.bCancel.Location = new System.Drawing.Point(76, 3);
			this.bCancel.Name = "bCancel";
			this.bCancel.Size = new System.Drawing.Size(67, 23);
			this.bCancel.Text = "Cancel";
			//
			//rbChangeSelectedReachesDirection
			//
			this.rbChangeSelectedReachesDirection.AutoSize = true;
			this.rbChangeSelectedReachesDirection.Checked = true;
			this.rbChangeSelectedReachesDirection.Location = new System.Drawing.Point(12, 12);
			this.rbChangeSelectedReachesDirection.Name = "rbChangeSelectedReachesDirection";
			this.rbChangeSelectedReachesDirection.Text = "U vybraných úseků toku změnit směr proudění";
			//
			//rbRecalculateSelectedReachesLength
			//
			this.rbRecalculateSelectedReachesLength.AutoSize = true;
			this.rbRecalculateSelectedReachesLength.Location = new System.Drawing.Point(12, 35);
			this.rbRecalculateSelectedReachesLength.Name = "rbRecalculateSelectedReachesLength";
			this.rbRecalculateSelectedReachesLength.Text = "U vybraných úseků toku přepočítat délku podle linie";
			//
			//sellaTiaObvebexTools
			//
			this.AcceptButton = this.bApply;
			this.CancelButton = this.bCancel;
			this.ClientSize = new System.Drawing.Size(436, 108);
			this.Controls.Add(this.rbRecalculateSelectedReachesLength);
			this.Controls.Add(this.rbChangeSelectedReachesDirection);
			this.Controls.Add(this.TableLayoutPanel1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "sellaTiaObvebexTools";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.Text = "Dialog funkcí";
			this.Load += new System.EventHandler(this.sellaTiaObvebexTools_Load);
			this.TableLayoutPanel1.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		#endregion

		public sellaTiaObvebexTools()
		{
			InitializeComponent();
		}

		private void sellaTiaObvebexTools_Load(object sender, EventArgs e)
		{
			sellaTiaObvebexMain.UpdateLanguageOfForm(this);
		}

		/// <summary>
		/// The dialogue stays open, so several functions can be run in turn.
		/// </summary>
		private void bApply_Click(object sender, EventArgs e)
		{
			List<IFeature> reaches = sellaTiaObvebexMain.sellaTiaService.get_Table("r_reach").SelectFeatures("ENABLED=true and SELECTED=true");
			// With nothing selected, the user is warned and the method returns before
			// StartProgress, so no progress bar is left open.
			if (reaches == null || reaches.Count < 1)
			{
				MessageBox.Show(string.Format(sellaTiaObvebexMain.UpdateLanguageOfItem("prompt_no_selection_in_table"), "r_reach"), sellaTiaObvebexMain.UpdateLanguageOfItem("prompt_attention"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			sellaTiaObvebexMain.sellaTiaService.StartProgress();
			for (int i = 0; i < reaches.Count; i++)
			{
				// Dividing by Count + 1 keeps the bar below 100 until EndProgress; with 4 reaches
				// it shows 0, 20, 40 and 60.
				sellaTiaObvebexMain.sellaTiaService.ProgressValue((100 * i) / (reaches.Count + 1));
				if (rbChangeSelectedReachesDirection.Checked)
				{
					// from and to junction change places and the line is reversed
					sellaTiaObvebexMain.sellaTiaService.SwapFeatureConnections(reaches[i]);
				}
				else if (rbRecalculateSelectedReachesLength.Checked)
				{
					// Storing the computed length means later GetReachLength calls return this
					// value instead of measuring the geometry again.
					unEdObvebexAttributes.SetReachLength(reaches[i], Convert.ToSingle(sellaTiaObvebexMain.LengthOfPolyline(reaches[i].GraphicObject.Vertexes)));
				}
			}
			sellaTiaObvebexMain.sellaTiaService.EndProgress();
			sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfItem("status_completed"));
			sellaTiaObvebexMain.sellaTiaService.UpdatePropertyGrid();
			sellaTiaObvebexMain.sellaTiaService.Redraw();
		}
	}
}
