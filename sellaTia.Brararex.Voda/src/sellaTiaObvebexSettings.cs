/*
 * Builds a settings dialog whose left, owner-drawn list picks which of three group-box panels is
 * shown, while the other two are kept beyond the form's right edge. Load translates the form and
 * fills every control, and Shown then selects list index 0, which raises the list's selection
 * handler to set the title and bring the computation panel into view. Apply copies the controls
 * into the same row and members they were loaded from, then saves and redraws, and Close ends the
 * dialog. Both the loading and saving methods wrap all their steps in one try block and log
 * failures through unEdObvebexMain.GlobalWriteError.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
namespace sellaTia.Brararex.Voda
{
    /// <summary>
    /// This settings dialog reads its calculation values from row 0 of the epanet_settings table
    /// and its display values from unEdObvebexMain. Apply writes both back.
    /// </summary>
    public class sellaTiaObvebexSettings : Form
    {

#region Form's Designer

        /// <summary>
        /// The null check matters because InitializeComponent never creates the components
        /// container, so components stays null here.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// The three panels share the GB_X and GB_WIDTH constants, but gbCommon and gbLongProf
        /// start at x 627, past the 541-px client width, so only gbEpanet is in view until
        /// DisapearAllPanels moves them.
        /// </summary>
        private void InitializeComponent()
        {
            this.gbEpanet = new System.Windows.Forms.GroupBox();
            this.lblReportStep = new System.Windows.Forms.Label();
            this.txtReportStep = new System.Windows.Forms.TextBox();
            this.lblDemandMultiplier = new System.Windows.Forms.Label();
            this.txtDemandMultiplier = new System.Windows.Forms.TextBox();
            this.cbDefaultPattern = new System.Windows.Forms.ComboBox();
            this.lblCalcDuration = new System.Windows.Forms.Label();
            this.txtCalcDuration = new System.Windows.Forms.TextBox();
            this.lblCalcStep = new System.Windows.Forms.Label();
            this.txtCalcStep = new System.Windows.Forms.TextBox();
            this.lblPatternStep = new System.Windows.Forms.Label();
            this.txtPatternStep = new System.Windows.Forms.TextBox();
            this.lblDefaultPattern = new System.Windows.Forms.Label();
            this.cbHydraulicCalculationAuthor = new System.Windows.Forms.ComboBox();
            this.lblHydraulicCalculationAuthor = new System.Windows.Forms.Label();
            this.gbCommon = new System.Windows.Forms.GroupBox();
            this.cbDrawCrossingPoints = new System.Windows.Forms.CheckBox();
            this.cbAccelerateDialogueLoad = new System.Windows.Forms.CheckBox();
            this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.cmbApply = new System.Windows.Forms.Button();
            this.cmbCancel = new System.Windows.Forms.Button();
            this.lblTitle = new System.Windows.Forms.Label();
            this.lbList = new System.Windows.Forms.ListBox();
            this.lblLongProfTitle = new System.Windows.Forms.Label();
            this.txtLongProfTitle = new System.Windows.Forms.TextBox();
            this.lblLongProfFont = new System.Windows.Forms.Label();
            this.txtLongProfFont = new System.Windows.Forms.TextBox();
            this.cbLongProfVersion = new System.Windows.Forms.ComboBox();
            this.lblLongProfVersion = new System.Windows.Forms.Label();
            this.gbLongProf = new System.Windows.Forms.GroupBox();
            this.gbEpanet.SuspendLayout();
            this.gbCommon.SuspendLayout();
            this.TableLayoutPanel1.SuspendLayout();
            this.gbLongProf.SuspendLayout();
            this.SuspendLayout();
            // 
            // gbEpanet
            // 
            this.gbEpanet.Controls.Add(this.lblReportStep);
            this.gbEpanet.Controls.Add(this.txtReportStep);
            this.gbEpanet.Controls.Add(this.lblDemandMultiplier);
            this.gbEpanet.Controls.Add(this.txtDemandMultiplier);
            this.gbEpanet.Controls.Add(this.cbDefaultPattern);
            this.gbEpanet.Controls.Add(this.lblCalcDuration);
            this.gbEpanet.Controls.Add(this.txtCalcDuration);
            this.gbEpanet.Controls.Add(this.lblCalcStep);
            this.gbEpanet.Controls.Add(this.txtCalcStep);
            this.gbEpanet.Controls.Add(this.lblPatternStep);
            this.gbEpanet.Controls.Add(this.txtPatternStep);
            this.gbEpanet.Controls.Add(this.lblDefaultPattern);
            this.gbEpanet.Controls.Add(this.cbHydraulicCalculationAuthor);
            this.gbEpanet.Controls.Add(this.lblHydraulicCalculationAuthor);
            this.gbEpanet.Location = new System.Drawing.Point(sellaTiaObvebexSettings.GB_X, sellaTiaObvebexSettings.GB_Y);
            this.gbEpanet.Name = "gbEpanet";
            this.gbEpanet.Size = new System.Drawing.Size(sellaTiaObvebexSettings.GB_WIDTH, 205);
            this.gbEpanet.TabIndex = 0;
            this.gbEpanet.TabStop = false;
            this.gbEpanet.Tag = "DONOTTRANSLATE";
            // 
            // lblReportStep
            // 
            this.lblReportStep.AutoSize = true;
            this.lblReportStep.Location = new System.Drawing.Point(6, 127);
            this.lblReportStep.Name = "lblReportStep";
            this.lblReportStep.Size = new System.Drawing.Size(145, 13);
            this.lblReportStep.TabIndex = 49;
            this.lblReportStep.Text = "Časový krok reportu [hh:mm]:";
            // 
            // txtReportStep
            // 
            this.txtReportStep.Location = new System.Drawing.Point(273, 124);
            this.txtReportStep.Name = "txtReportStep";
            this.txtReportStep.Size = new System.Drawing.Size(79, 20);
            this.txtReportStep.TabIndex = 50;
            this.txtReportStep.Text = "00:10";
            this.txtReportStep.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // lblDemandMultiplier
            // 
            this.lblDemandMultiplier.AutoSize = true;
            this.lblDemandMultiplier.Location = new System.Drawing.Point(6, 179);
            this.lblDemandMultiplier.Name = "lblDemandMultiplier";
            this.lblDemandMultiplier.Size = new System.Drawing.Size(119, 13);
            this.lblDemandMultiplier.TabIndex = 47;
            this.lblDemandMultiplier.Text = "Násobitel potřeby vody:";
            // 
            // txtDemandMultiplier
            // 
            this.txtDemandMultiplier.Location = new System.Drawing.Point(273, 176);
            this.txtDemandMultiplier.Name = "txtDemandMultiplier";
            this.txtDemandMultiplier.Size = new System.Drawing.Size(79, 20);
            this.txtDemandMultiplier.TabIndex = 48;
            this.txtDemandMultiplier.Text = "1.0";
            this.txtDemandMultiplier.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // cbDefaultPattern
            // 
            this.cbDefaultPattern.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbDefaultPattern.FormattingEnabled = true;
            this.cbDefaultPattern.Location = new System.Drawing.Point(182, 45);
            this.cbDefaultPattern.Name = "cbDefaultPattern";
            this.cbDefaultPattern.Size = new System.Drawing.Size(170, 21);
            this.cbDefaultPattern.TabIndex = 46;
            this.cbDefaultPattern.SelectedIndexChanged += new System.EventHandler(this.cbDefaultPattern_SelectedIndexChanged);
            // 
            // lblCalcDuration
            // 
            this.lblCalcDuration.AutoSize = true;
            this.lblCalcDuration.Location = new System.Drawing.Point(6, 153);
            this.lblCalcDuration.Name = "lblCalcDuration";
            this.lblCalcDuration.Size = new System.Drawing.Size(134, 13);
            this.lblCalcDuration.TabIndex = 44;
            this.lblCalcDuration.Text = "Délka výpočtu [dd.hh:mm]:";
            // 
            // txtCalcDuration
            // 
            this.txtCalcDuration.Location = new System.Drawing.Point(273, 150);
            this.txtCalcDuration.Name = "txtCalcDuration";
            this.txtCalcDuration.Size = new System.Drawing.Size(79, 20);
            this.txtCalcDuration.TabIndex = 45;
            this.txtCalcDuration.Text = "01.00:00";
            this.txtCalcDuration.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // lblCalcStep
            // 
            this.lblCalcStep.AutoSize = true;
            this.lblCalcStep.Location = new System.Drawing.Point(6, 101);
            this.lblCalcStep.Name = "lblCalcStep";
            this.lblCalcStep.Size = new System.Drawing.Size(150, 13);
            this.lblCalcStep.TabIndex = 42;
            this.lblCalcStep.Text = "Časový krok výpočtu [hh:mm]:";
            // 
            // txtCalcStep
            // 
            this.txtCalcStep.Location = new System.Drawing.Point(273, 98);
            this.txtCalcStep.Name = "txtCalcStep";
            this.txtCalcStep.Size = new System.Drawing.Size(79, 20);
            this.txtCalcStep.TabIndex = 43;
            this.txtCalcStep.Text = "00:10";
            this.txtCalcStep.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // lblPatternStep
            // 
            this.lblPatternStep.AutoSize = true;
            this.lblPatternStep.Location = new System.Drawing.Point(6, 75);
            this.lblPatternStep.Name = "lblPatternStep";
            this.lblPatternStep.Size = new System.Drawing.Size(138, 13);
            this.lblPatternStep.TabIndex = 40;
            this.lblPatternStep.Text = "Časový krok vzorů [hh:mm]:";
            // 
            // txtPatternStep
            // 
            this.txtPatternStep.Location = new System.Drawing.Point(273, 72);
            this.txtPatternStep.Name = "txtPatternStep";
            this.txtPatternStep.Size = new System.Drawing.Size(79, 20);
            this.txtPatternStep.TabIndex = 41;
            this.txtPatternStep.Text = "00:10";
            this.txtPatternStep.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // lblDefaultPattern
            // 
            this.lblDefaultPattern.AutoSize = true;
            this.lblDefaultPattern.Location = new System.Drawing.Point(6, 49);
            this.lblDefaultPattern.Name = "lblDefaultPattern";
            this.lblDefaultPattern.Size = new System.Drawing.Size(170, 13);
            this.lblDefaultPattern.TabIndex = 37;
            this.lblDefaultPattern.Text = "Přednastavený vzor potřeby vody:";
            // 
            // cbHydraulicCalculationAuthor
            // 
            this.cbHydraulicCalculationAuthor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbHydraulicCalculationAuthor.FormattingEnabled = true;
            this.cbHydraulicCalculationAuthor.Location = new System.Drawing.Point(230, 19);
            this.cbHydraulicCalculationAuthor.Name = "cbHydraulicCalculationAuthor";
            this.cbHydraulicCalculationAuthor.Size = new System.Drawing.Size(122, 21);
            this.cbHydraulicCalculationAuthor.TabIndex = 33;
            // 
            // lblHydraulicCalculationAuthor
            // 
            this.lblHydraulicCalculationAuthor.AutoSize = true;
            this.lblHydraulicCalculationAuthor.Location = new System.Drawing.Point(6, 22);
            this.lblHydraulicCalculationAuthor.Name = "lblHydraulicCalculationAuthor";
            this.lblHydraulicCalculationAuthor.Size = new System.Drawing.Size(218, 13);
            this.lblHydraulicCalculationAuthor.TabIndex = 32;
            this.lblHydraulicCalculationAuthor.Text = "Drsnostní součinitel pro hydraulické výpočty:";
            // 
            // gbCommon
            // 
            this.gbCommon.Controls.Add(this.cbDrawCrossingPoints);
            this.gbCommon.Controls.Add(this.cbAccelerateDialogueLoad);
            this.gbCommon.Location = new System.Drawing.Point(627, 164);
            this.gbCommon.Name = "gbCommon";
            this.gbCommon.Size = new System.Drawing.Size(sellaTiaObvebexSettings.GB_WIDTH, 67);
            this.gbCommon.TabIndex = 1;
            this.gbCommon.TabStop = false;
            this.gbCommon.Tag = "DONOTTRANSLATE";
            // 
            // cbDrawCrossingPoints
            // 
            this.cbDrawCrossingPoints.CheckAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.cbDrawCrossingPoints.Location = new System.Drawing.Point(9, 42);
            this.cbDrawCrossingPoints.Name = "cbDrawCrossingPoints";
            this.cbDrawCrossingPoints.Size = new System.Drawing.Size(343, 17);
            this.cbDrawCrossingPoints.TabIndex = 9;
            this.cbDrawCrossingPoints.Text = "Zobrazit body křížení";
            this.cbDrawCrossingPoints.UseVisualStyleBackColor = true;
            // 
            // cbAccelerateDialogueLoad
            // 
            this.cbAccelerateDialogueLoad.CheckAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.cbAccelerateDialogueLoad.Location = new System.Drawing.Point(6, 19);
            this.cbAccelerateDialogueLoad.Name = "cbAccelerateDialogueLoad";
            this.cbAccelerateDialogueLoad.Size = new System.Drawing.Size(346, 17);
            this.cbAccelerateDialogueLoad.TabIndex = 8;
            this.cbAccelerateDialogueLoad.Text = "Akcelerace načítání editačních dialogů";
            this.cbAccelerateDialogueLoad.UseVisualStyleBackColor = true;
            // 
            // TableLayoutPanel1
            // 
            this.TableLayoutPanel1.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            this.TableLayoutPanel1.ColumnCount = 2;
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.Controls.Add(this.cmbApply, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.cmbCancel, 1, 0);
            this.TableLayoutPanel1.Location = new System.Drawing.Point(383, 355);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 1;
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.Size = new System.Drawing.Size(146, 29);
            this.TableLayoutPanel1.TabIndex = 4;
            // 
            // cmbApply
            // 
            this.cmbApply.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.cmbApply.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.cmbApply.Location = new System.Drawing.Point(3, 3);
            this.cmbApply.Name = "cmbApply";
            this.cmbApply.Size = new System.Drawing.Size(67, 23);
            this.cmbApply.TabIndex = 0;
            this.cmbApply.Text = "Použít";
            this.cmbApply.Click += new System.EventHandler(this.cmbApply_Click);
            // 
            // cmbCancel
            // 
            this.cmbCancel.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.cmbCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cmbCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.cmbCancel.Location = new System.Drawing.Point(76, 3);
            this.cmbCancel.Name = "cmbCancel";
            this.cmbCancel.Size = new System.Drawing.Size(67, 23);
            this.cmbCancel.TabIndex = 1;
            this.cmbCancel.Text = "Zavřít";
            this.cmbCancel.Click += new System.EventHandler(this.cmbCancel_Click);
            // 
            // lblTitle
            // 
            this.lblTitle.BackColor = System.Drawing.SystemColors.ButtonShadow;
            this.lblTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.lblTitle.ForeColor = System.Drawing.SystemColors.ButtonHighlight;
            this.lblTitle.Location = new System.Drawing.Point(sellaTiaObvebexSettings.GB_X, 12);
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Size = new System.Drawing.Size(sellaTiaObvebexSettings.GB_WIDTH, 25);
            this.lblTitle.TabIndex = 11;
            this.lblTitle.Text = "Whatever";
            this.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lbList
            // 
            this.lbList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lbList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.lbList.FormattingEnabled = true;
            this.lbList.ItemHeight = 30;
            this.lbList.Location = new System.Drawing.Point(12, 12);
            this.lbList.Name = "lbList";
            this.lbList.Size = new System.Drawing.Size(150, 332);
            this.lbList.TabIndex = 10;
            this.lbList.DrawItem += new System.Windows.Forms.DrawItemEventHandler(this.lbList_DrawItem);
            this.lbList.SelectedIndexChanged += new System.EventHandler(this.lbList_SelectedIndexChanged);
            // 
            // lblLongProfTitle
            // 
            this.lblLongProfTitle.AutoSize = true;
            this.lblLongProfTitle.Location = new System.Drawing.Point(7, 75);
            this.lblLongProfTitle.Name = "lblLongProfTitle";
            this.lblLongProfTitle.Size = new System.Drawing.Size(157, 13);
            this.lblLongProfTitle.TabIndex = 21;
            this.lblLongProfTitle.Text = "Formát titulku podélného profilu:";
            // 
            // txtLongProfTitle
            // 
            this.txtLongProfTitle.Location = new System.Drawing.Point(202, 72);
            this.txtLongProfTitle.Name = "txtLongProfTitle";
            this.txtLongProfTitle.Size = new System.Drawing.Size(153, 20);
            this.txtLongProfTitle.TabIndex = 20;
            this.txtLongProfTitle.Text = "100";
            // 
            // lblLongProfFont
            // 
            this.lblLongProfFont.AutoSize = true;
            this.lblLongProfFont.Location = new System.Drawing.Point(7, 49);
            this.lblLongProfFont.Name = "lblLongProfFont";
            this.lblLongProfFont.Size = new System.Drawing.Size(151, 13);
            this.lblLongProfFont.TabIndex = 19;
            this.lblLongProfFont.Text = "Použítý font podélného profilu:";
            // 
            // txtLongProfFont
            // 
            this.txtLongProfFont.Location = new System.Drawing.Point(202, 46);
            this.txtLongProfFont.Name = "txtLongProfFont";
            this.txtLongProfFont.Size = new System.Drawing.Size(153, 20);
            this.txtLongProfFont.TabIndex = 18;
            this.txtLongProfFont.Text = "100";
            // 
            // cbLongProfVersion
            // 
            this.cbLongProfVersion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbLongProfVersion.FormattingEnabled = true;
            this.cbLongProfVersion.Location = new System.Drawing.Point(247, 19);
            this.cbLongProfVersion.Name = "cbLongProfVersion";
            this.cbLongProfVersion.Size = new System.Drawing.Size(108, 21);
            this.cbLongProfVersion.TabIndex = 17;
            // 
            // lblLongProfVersion
            // 
            this.lblLongProfVersion.AutoSize = true;
            this.lblLongProfVersion.Location = new System.Drawing.Point(7, 22);
            this.lblLongProfVersion.Name = "lblLongProfVersion";
            this.lblLongProfVersion.Size = new System.Drawing.Size(212, 13);
            this.lblLongProfVersion.TabIndex = 2;
            this.lblLongProfVersion.Text = "Vytvářet soubor podélného profilu pro verzi:";
            // 
            // gbLongProf
            // 
            this.gbLongProf.Controls.Add(this.lblLongProfTitle);
            this.gbLongProf.Controls.Add(this.cbLongProfVersion);
            this.gbLongProf.Controls.Add(this.txtLongProfTitle);
            this.gbLongProf.Controls.Add(this.lblLongProfVersion);
            this.gbLongProf.Controls.Add(this.lblLongProfFont);
            this.gbLongProf.Controls.Add(this.txtLongProfFont);
            this.gbLongProf.Location = new System.Drawing.Point(627, sellaTiaObvebexSettings.GB_Y);
            this.gbLongProf.Name = "gbLongProf";
            this.gbLongProf.Size = new System.Drawing.Size(sellaTiaObvebexSettings.GB_WIDTH, 108);
            this.gbLongProf.TabIndex = 10;
            this.gbLongProf.TabStop = false;
            this.gbLongProf.Tag = "DONOTTRANSLATE";
            // 
            // sellaTiaObvebexSettings
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(541, 396);
            this.Controls.Add(this.gbLongProf);
            this.Controls.Add(this.lblTitle);
            this.Controls.Add(this.lbList);
            this.Controls.Add(this.TableLayoutPanel1);
            this.Controls.Add(this.gbCommon);
            this.Controls.Add(this.gbEpanet);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "sellaTiaObvebexSettings";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Nastavení";
            this.Load += new System.EventHandler(this.sellaTiaObvebexSettings_Load);
            this.Shown += new System.EventHandler(this.sellaTiaObvebexSettings_Shown);
            this.gbEpanet.ResumeLayout(false);
            this.gbEpanet.PerformLayout();
            this.gbCommon.ResumeLayout(false);
            this.TableLayoutPanel1.ResumeLayout(false);
            this.gbLongProf.ResumeLayout(false);
            this.gbLongProf.PerformLayout();
            this.ResumeLayout(false);

        }
        private IContainer components;
        /// <summary>
        /// Computation panel, shown for list index 0.
        /// </summary>
        private GroupBox gbEpanet;
        internal Label lblCalcDuration;
        internal TextBox txtCalcDuration;
        internal Label lblCalcStep;
        internal TextBox txtCalcStep;
        internal Label lblPatternStep;
        internal TextBox txtPatternStep;
        internal Label lblDefaultPattern;
        /// <summary>
        /// Its SelectedIndex is itself the value stored as calculation_author.
        /// </summary>
        internal ComboBox cbHydraulicCalculationAuthor;
        internal Label lblHydraulicCalculationAuthor;
        /// <summary>
        /// Miscellaneous panel, shown for list index 2.
        /// </summary>
        private GroupBox gbCommon;
        internal CheckBox cbAccelerateDialogueLoad;
        internal TableLayoutPanel TableLayoutPanel1;
        internal Button cmbApply;
        internal Button cmbCancel;
        /// <summary>
        /// Item 0 is the blank entry, and changing the selection rewrites txtPatternStep.
        /// </summary>
        internal ComboBox cbDefaultPattern;
        internal Label lblDemandMultiplier;
        internal TextBox txtDemandMultiplier;
        internal Label lblReportStep;
        internal TextBox txtReportStep;
        internal CheckBox cbDrawCrossingPoints;
        internal Label lblTitle;
        /// <summary>
        /// Owner-drawn with 30-px rows, and its selected index picks the visible panel.
        /// </summary>
        internal ListBox lbList;
        internal Label lblLongProfTitle;
        internal TextBox txtLongProfTitle;
        internal Label lblLongProfFont;
        internal TextBox txtLongProfFont;
        /// <summary>
        /// Its index plus 5 is the stored version number.
        /// </summary>
        internal ComboBox cbLongProfVersion;
        internal Label lblLongProfVersion;
        /// <summary>
        /// Long profile panel, shown for list index 1.
        /// </summary>
        private GroupBox gbLongProf;
        #endregion
#region Form's Constants
        /// <summary>
        /// GB_X of 168 leaves the 150-px list, which starts at x 12 and ends at 162, with a 6-px
        /// gap.
        /// </summary>
        private const int GB_X = 168;
        private const int GB_Y = 40;
        /// <summary>
        /// Shared by the title and all panels, so 168 + 361 = 529 leaves 12 px to the 541-px client
        /// edge.
        /// </summary>
        private const int GB_WIDTH = 361;
        /// <summary>
        /// Used only when a panel is brought into view.
        /// </summary>
        private const int GB_HEIGHT = 270;
#endregion
#region Form's Events
        /// <summary>
        /// Only builds the controls, so the data is not filled until Load runs.
        /// </summary>
        public sellaTiaObvebexSettings()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The list and combo items are added after UpdateLanguageOfForm, and each localized item
        /// goes through UpdateLanguageOfTextItem instead.
        /// </summary>
        private void sellaTiaObvebexSettings_Load(object sender, System.EventArgs e)
        {
            // * Set dialogue's items into right language
            unEdObvebexMain.UpdateLanguageOfForm(this);

            // * Prepare disctionary for listBox
            PrepareDialogueForDisplaying();
        }

        /// <summary>
        /// Runs after Load has filled the list, so index 0 exists, and the selection change brings
        /// gbEpanet into view.
        /// </summary>
        private void sellaTiaObvebexSettings_Shown(object sender, System.EventArgs e)
        {
            // * Select first item
            lbList.SelectedIndex = 0;
        }

        private void cmbApply_Click(object sender, System.EventArgs e)
        {
            // Apply writes row 0, saves the settings and redraws, but leaves the dialog open. Only
            // Close shuts it.
            GetDataFromDialogue();
        }

        /// <summary>
        /// Values written by an earlier Apply stay written, because closing does not undo them.
        /// </summary>
        private void cmbCancel_Click(object sender, System.EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        private void cbDefaultPattern_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // Index 0 is the blank entry added while filling the list, which means no default
            // pattern. The step then goes back to the designer's "00:10".
            if (cbDefaultPattern.SelectedIndex == 0)
            {
                txtPatternStep.Text = "00:10";
            }
            else
            {
                System.Collections.Generic.List<System.Collections.Generic.List<double>> relation = null;
                // When GetRelationData returns false, the step text keeps whatever it held before.
                if (unEdObvebexMain.CommonData.GetRelationData(cbDefaultPattern.SelectedItem.ToString(), sellaTia.Common.enumDataType.Pattern, ref relation))
                {
                    // Pattern data times are in days, so the step is the gap between the first two
                    // entries of the first list. For example, 0 and 0.0069444 days give 10
                    // minutes, shown as "00:10". The hh:mm format drops whole days, so a gap of
                    // one day or more shows only its hours and minutes.
                    TimeSpan firstValue = System.TimeSpan.FromDays(relation[0][0]);
                    TimeSpan secondValue = System.TimeSpan.FromDays(relation[0][1]) - firstValue;
                    txtPatternStep.Text = secondValue.ToString("hh\\:mm");
                }
            }
        }

        /// <summary>
        /// A selection of -1 blanks the title and leaves the panels where they are.
        /// </summary>
        private void lbList_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (lbList.SelectedIndex > -1)
            {
                // The title repeats the list item's already translated text.
                lblTitle.Text = lbList.Items[lbList.SelectedIndex].ToString();
                // The cases follow the order items are added to the list: 0 computations, 1 long
                // profile, 2 miscellaneous.
                switch (lbList.SelectedIndex)
                {
                    case (0):
                        {
                            DisapearAllPanels(gbEpanet);
                            break;
                        }
                    case (1):
                        {
                            DisapearAllPanels(gbLongProf);
                            break;
                        }

                    case (2):
                        {
                            DisapearAllPanels(gbCommon);
                            break;
                        }
                }
            }
            else
            {
                lblTitle.Text = string.Empty;
            }
        }

        /// <summary>
        /// Runs once per item because DrawMode is OwnerDrawFixed. Each call paints the background,
        /// an optional focus rectangle, a banded fill and centered text.
        /// </summary>
        private void lbList_DrawItem(object sender, System.Windows.Forms.DrawItemEventArgs e)
        {
            // An empty list can still raise DrawItem, with index -1.
            if (e.Index < 0)
                return;

            e.DrawBackground();
            if ((e.State & DrawItemState.Focus) == DrawItemState.Focus || (e.State & DrawItemState.Selected) == DrawItemState.Selected)
            {
                e.DrawFocusRectangle();
            }

            RectangleF rect = e.Bounds;
            // Shrinking by 1 px on each side keeps the fill drawn next from covering the outer
            // edge of the focus rectangle.
            rect.Inflate(new Size(-1, -1));
            // Odd rows are white and even rows light gray, giving alternating bands.
            if (Convert.ToBoolean(e.Index % 2))
            {
                e.Graphics.FillRectangle(Brushes.White, rect);
            }
            else
            {
                // With the three items, 0 and 2 are gray and 1 is white.
                e.Graphics.FillRectangle(Brushes.LightGray, rect);
            }

            string sItemText = lbList.Items[e.Index].ToString();
            // An empty item still gets its background and band, but no text.
            if (sItemText.Length > 0)
            {
                // The text area is inset 5 px at the sides, 2 px at the top and 5 px at the
                // bottom.
                rect = RectangleF.FromLTRB( e.Bounds.Left + 5,
                                            e.Bounds.Top + 2,
                                            e.Bounds.Right - 5,
                                            e.Bounds.Bottom - 5);

                StringFormat drawFormat = new StringFormat();
                drawFormat.Alignment = StringAlignment.Center;
                drawFormat.LineAlignment = StringAlignment.Center;
                drawFormat.Trimming = StringTrimming.EllipsisCharacter;
                // Uses the form's font, not e.Font, and text too wide for the inset area ends with
                // an ellipsis.
                e.Graphics.DrawString(sItemText, this.Font, Brushes.Black, rect, drawFormat);
                drawFormat.Dispose();
            }
        }
#endregion
#region Private Methods

#region Prepare And Get Data
        /// <summary>
        /// Called once from Load. Every value is read by column name from Rows[0], so the table
        /// needs at least one row with these columns, and Int32.Parse or TimeSpan.Parse throws on
        /// stored text it cannot read.
        /// </summary>
        private void PrepareDialogueForDisplaying()
        {
            // An exception here skips every later assignment. The controls not yet filled keep
            // their designer defaults.
            try
            {
                // * Settings UI size
                this.Width = 555;
                // This sets the outer size, replacing the size that follows from the designer's
                // 541 by 396 client area.
                this.Height = 395;

                // * Set title
                lblTitle.Left = GB_X;
                lblTitle.Width = GB_WIDTH;

                // * Populate list box with items
                lbList.Items.Clear();
                // The order of these three items must match the cases in
                // lbList_SelectedIndexChanged.
                lbList.Items.Add(unEdObvebexMain.UpdateLanguageOfTextItem("settings_computations"));
                lbList.Items.Add(unEdObvebexMain.UpdateLanguageOfTextItem("settings_long_profile"));
                lbList.Items.Add(unEdObvebexMain.UpdateLanguageOfTextItem("settings_miscellaneous"));

                // * Get values from epanet_settings
                System.Data.DataTable epanet_settings = unEdObvebexMain.unEdService.get_Table("epanet_settings").DataTable;

                // * Show values for gbEpanet
                cbHydraulicCalculationAuthor.Items.Clear();
                cbHydraulicCalculationAuthor.Items.Add(unEdObvebexMain.UpdateLanguageOfTextItem("calc_author_colebrook"));
                cbHydraulicCalculationAuthor.Items.Add(unEdObvebexMain.UpdateLanguageOfTextItem("calc_author_manning"));
                // The stored value is a list index, so the Add order above (0 Colebrook, 1
                // Manning) must not change.
                cbHydraulicCalculationAuthor.SelectedIndex = Int32.Parse(epanet_settings.Rows[0]["calculation_author"].ToString());
                // Fill default patterns
                System.Collections.Generic.List<string> nameArray = new System.Collections.Generic.List<string>();
                // The new List made above is replaced by this return value, which may be null, and
                // the null check below covers that.
                nameArray = unEdObvebexMain.CommonData.GetListOfRelationData(sellaTia.Common.enumDataType.Pattern);
                cbDefaultPattern.Items.Clear();
                // Added first so that index 0 always means no default pattern.
                cbDefaultPattern.Items.Add(string.Empty);
                if ((nameArray != null) && (nameArray.Count > 0))
                {
                    System.Int32 enumArrCount = nameArray.Count;
                    for (System.Int32 arrayCount = 0; arrayCount < enumArrCount; arrayCount++)
                    {
                        cbDefaultPattern.Items.Add(nameArray[arrayCount]);
                    }
                }

                // An empty stored name matches that blank entry, so a cleared pattern comes back
                // as index 0. A stored name missing from the list also falls back to the blank
                // entry.
                if (cbDefaultPattern.Items.Contains(epanet_settings.Rows[0]["default_pattern"].ToString()))
                {
                    // Setting the selection raises cbDefaultPattern_SelectedIndexChanged, which
                    // fills txtPatternStep from the pattern. The stored pattern_step assigned
                    // below then overwrites it, so on load the stored step wins.
                    cbDefaultPattern.SelectedItem = epanet_settings.Rows[0]["default_pattern"].ToString();
                }
                else
                {
                    cbDefaultPattern.SelectedIndex = 0;
                }

                // Convert time to presented -> day.hours:minutes
                TimeSpan time = TimeSpan.Parse(epanet_settings.Rows[0]["pattern_step"].ToString());
                // Steps are shown as hh:mm, so any day part of a stored step is not shown.
                txtPatternStep.Text = time.ToString("hh\\:mm");
                time = TimeSpan.Parse(epanet_settings.Rows[0]["calc_step"].ToString());
                txtCalcStep.Text = time.ToString("hh\\:mm");
                time = TimeSpan.Parse(epanet_settings.Rows[0]["report_step"].ToString());
                txtReportStep.Text = time.ToString("hh\\:mm");
                // A stored "1.00:00" parses to one day and shows as "1.00:00", so the duration
                // keeps its day part.
                time = TimeSpan.Parse(epanet_settings.Rows[0]["calc_duration"].ToString());
                txtCalcDuration.Text = time.ToString("d\\.hh\\:mm");
                // Shown as the column value's own text, whereas saving passes the text through
                // StringToNumber and float.Parse.
                txtDemandMultiplier.Text = epanet_settings.Rows[0]["demand_multiplier"].ToString();

                // * Show values for Common
                cbAccelerateDialogueLoad.Checked = unEdObvebexMain.AccelerateDialogueLoad;
                cbDrawCrossingPoints.Checked = unEdObvebexMain.bDrawCrossingPoints;

                // * Show values for Long Profile Appearance
                cbLongProfVersion.Items.Clear();
                cbLongProfVersion.Items.Add("5.x");
                cbLongProfVersion.Items.Add("6.x");
                // The stored version is 5 or 6, and the list index is that value minus 5; for
                // example, 6 selects "6.x". The items must stay in this order for the mapping to
                // hold.
                cbLongProfVersion.SelectedIndex = unEdObvebexMain.LongProfVersion - 5;

                txtLongProfFont.Text = unEdObvebexMain.LongProfFont;

                txtLongProfTitle.Text = unEdObvebexMain.LongProfTitle;
            }
            catch (System.Exception ex)
            {
                // The error is logged and not rethrown, so Load finishes and the dialog opens with
                // partly filled controls.
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexSettings:PrepareDialogueForDisplaying", ex, "");
            }
        }

        /// <summary>
        /// The table fields are written one after another inside one try block, so a throw partway
        /// through leaves the earlier fields written and skips the save and the redraw.
        /// </summary>
        private void GetDataFromDialogue()
        {
            try
            {
                // * Set values in epanet_settings
                System.Data.DataTable epanet_settings = unEdObvebexMain.unEdService.get_Table("epanet_settings").DataTable;

                // * Get values from gbEpanet
                epanet_settings.Rows[0]["calculation_author"] = cbHydraulicCalculationAuthor.SelectedIndex;
                // Saves the blank entry as an empty string, which is the value the loader matches
                // back to index 0.
                epanet_settings.Rows[0]["default_pattern"] = cbDefaultPattern.SelectedItem.ToString();

                // Convert presented -> day.hours:minutes to time
                TimeSpan time;
                // Text that does not parse is not saved; the box is refilled from the stored value
                // instead. Valid input is written back in the same hh:mm form the loader uses.
                if (TimeSpan.TryParse(txtPatternStep.Text, out time))
                {
                    // For example, "0:5" parses to 5 minutes and is stored as "00:05", while
                    // "1.02:30" parses but is stored as "02:30", without its day.
                    epanet_settings.Rows[0]["pattern_step"] = time.ToString("hh\\:mm");
                }
                else
                {
                    // The stored value is parsed again, so stored text that cannot be read throws
                    // and jumps to the catch.
                    time = TimeSpan.Parse(epanet_settings.Rows[0]["pattern_step"].ToString());
                    txtPatternStep.Text = time.ToString("hh\\:mm");
                }

                if (TimeSpan.TryParse(txtCalcStep.Text, out time))
                {
                    epanet_settings.Rows[0]["calc_step"] = time.ToString("hh\\:mm");
                }
                else
                {
                    time = TimeSpan.Parse(epanet_settings.Rows[0]["calc_step"].ToString());
                    txtCalcStep.Text = time.ToString("hh\\:mm");
                }

                if (TimeSpan.TryParse(txtReportStep.Text, out time))
                {
                    epanet_settings.Rows[0]["report_step"] = time.ToString("hh\\:mm");
                }
                else
                {
                    time = TimeSpan.Parse(epanet_settings.Rows[0]["report_step"].ToString());
                    txtReportStep.Text = time.ToString("hh\\:mm");
                }

                // The duration keeps its days, so "01.00:00" is stored as "1.00:00" and a 1-day
                // run is not cut to its hours.
                if (TimeSpan.TryParse(txtCalcDuration.Text, out time))
                {
                    epanet_settings.Rows[0]["calc_duration"] = time.ToString("d\\.hh\\:mm");
                }
                else
                {
                    time = TimeSpan.Parse(epanet_settings.Rows[0]["calc_duration"].ToString());
                    txtCalcDuration.Text = time.ToString("d\\.hh\\:mm");
                }
                // The text passes through StringToNumber before float.Parse. Text that still fails
                // to parse throws, which skips the Common and long-profile assignments, the save
                // and the redraw.
                epanet_settings.Rows[0]["demand_multiplier"] = float.Parse(unEdObvebexMain.StringToNumber(txtDemandMultiplier.Text));

                // * Get values from Common
                unEdObvebexMain.AccelerateDialogueLoad = cbAccelerateDialogueLoad.Checked;
                // Unlike the computation fields, these go to unEdObvebexMain members and not to
                // the table.
                unEdObvebexMain.bDrawCrossingPoints = cbDrawCrossingPoints.Checked;

                // * Get values from Long Profile Appearance
                unEdObvebexMain.LongProfVersion = cbLongProfVersion.SelectedIndex + 5;
                unEdObvebexMain.LongProfFont = txtLongProfFont.Text;
                unEdObvebexMain.LongProfTitle = txtLongProfTitle.Text;

                // * Save parameters in user config file
                unEdObvebexMain.SaveApplicationSettings();

                // * Redraw figure
                unEdObvebexMain.unEdService.Redraw();
            }
            catch (System.Exception ex)
            {
                // The dialog stays open after a logged failure, so the values can be corrected and
                // applied again.
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexSettings:GetDataFromDialogue", ex, string.Empty);
            }
        }
#endregion
        /// <summary>
        /// Panels are moved 100 px past the form's right edge rather than hidden, and the active
        /// one is moved back in. The exact type check leaves out any class derived from GroupBox.
        /// With a null argument every panel stays off screen.
        /// </summary>
        private void DisapearAllPanels(GroupBox active_panel)
        {
            // * Offtarget all groupboxes
            foreach (GroupBox panel in this.Controls.OfType<GroupBox>())
            {
                if (panel.GetType() == typeof(GroupBox))
                {
                    // With the form width of 555, a hidden panel sits at x 655.
                    panel.Left = this.Width + 100;
                }
            }
            // * Targetalize active panel
            if (active_panel != null)
            {                
                // Every visible panel gets the same place and size, which overrides the heights
                // set in the designer.
                active_panel.Left = GB_X;
                active_panel.Top = GB_Y;
                active_panel.Width = GB_WIDTH;
                active_panel.Height = GB_HEIGHT;
                active_panel.Focus();
            }
        }
#endregion                
    }
}
