/*
 * Dialogue with two tabs for network computations. On the basic tab, Apply adds the constant flow
 * of each connected inflow onto every enabled node's demand. A static map keeps each node's own
 * demand so that repeated runs do not add the inflows twice. On the EPANET tab, Apply saves the
 * program folder to the settings and works out an input file: either one named after the current
 * project and exported there by the export plug-in when it is loaded, or one picked from disk. It
 * then runs the EPANET executable on that file as a child process, shows its console output, and
 * opens the report when warnings appear. Both paths report status and progress through the host
 * service, and they log exceptions instead of letting them escape.
 */
using System;
using System.Data;
using System.Drawing;
using System.Diagnostics;
using System.Windows.Forms;
using System.IO;
using System.Text;
using System.Collections.Generic;
using System.Threading;

using sellaTia.TypeLib;

namespace sellaTia.Brararex.Voda
{
    /// <summary>
    /// Shown as a fixed-size dialogue; Apply never closes it, so several computations can be run in
    /// turn, and only Cancel dismisses it.
    /// </summary>
    public class sellaTiaObvebexComputation : Form
    {
        /// <summary>
        /// Holds designer components for disposal; InitializeComponent never assigns it, so Dispose
        /// skips it while it stays null.
        /// </summary>
        private System.ComponentModel.IContainer components;
        internal TableLayoutPanel TableLayoutPanel1;
        internal Button cmbApply;
        internal Button cmbCancel;
        /// <summary>
        /// Apply chooses its action by the Name of the selected page, "tpBasic" or "tpEpanet", not
        /// by the page index.
        /// </summary>
        internal TabControl tcTab;
        internal TabPage tpBasic;
        internal TabPage tpEpanet;
        internal Label lblSum;
        internal RadioButton rbSumDemand;
        internal Label lblEpanetPath;
        internal TextBox txtEpanetPath;
        internal Button btnEpanetPath;
        internal TextBox txtInpFile;
        internal Button btnInpFile;
        internal TextBox txtCurrentSet;
        internal RadioButton rbInpFile;
        internal RadioButton rbCurrentSet;
        /// <summary>
        /// Each summed node's own demand and the sum written over it, for the next run to start from.
        /// </summary>
        private static readonly Dictionary<IFeature, object[]> OwnDemands = new Dictionary<IFeature, object[]>();

        /// <summary>
        /// Only builds the controls and wires the handlers; the field values are filled in later by
        /// the Load handler.
        /// </summary>
        public sellaTiaObvebexComputation()
        {

            InitializeComponent();

        }

        #region " Form Events"
        /// <inheritdoc select="summary" cref="Form.Load"/>
        private void sellaTiaObvebexComputation_Load(object sender, EventArgs e)
        {

            // Translates the form's texts first; PrepareDialogueForDisplaying then fills the text
            // boxes and selects the input source.
            unEdObvebexMain.UpdateLanguageOfForm(this);
            PrepareDialogueForDisplaying();

        }

        #endregion

        #region " Events Definition"

        /// <summary>
        /// Handles the Click event of the cmbApply control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void cmbApply_Click(object sender, EventArgs e)
        {

            // Any exception from either action is logged through GlobalWriteError and the dialogue
            // stays open, so the input can be corrected and Apply pressed again.
            try
            {
                //riadek v TabControl-u má oznaèení zálošky a potom už jenom test oznaèení aktivní zálošky
                if (string.Equals(tcTab.SelectedTab.Name, "tpBasic"))
                {
                    // The property grid is refreshed even when the option is unchecked, so changed
                    // node demands show whenever the basic tab is applied.
                    if (rbSumDemand.Checked == true) ComputeSumOfDemandsConnectedToNodes();
                    unEdObvebexMain.unEdService.UpdatePropertyGrid();
                }
                else if (string.Equals(tcTab.SelectedTab.Name, "tpEpanet")) //EPANET
                {
                    // The path must be stored before the run because RunEpanetSimulation reads
                    // unEdObvebexMain.EpanetPath, not the text box. It is saved even if the run
                    // then fails.
                    unEdObvebexMain.EpanetPath = txtEpanetPath.Text;
                    //uloží do konfigurace
                    unEdObvebexMain.SaveApplicationSettings();

                    // The name is resolved only after the settings are saved; in current-set mode
                    // this call also triggers the export that writes the file.
                    string strInpName =  GetNameOfInpFile();
                    RunEpanetSimulation(strInpName);

                    unEdObvebexMain.unEdService.UpdatePropertyGrid();
                }

            }
            catch (Exception exc)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexComputation:cmbApply_Click", exc, "");
            }
        }

        /// <summary>
        /// Handles the Click event of the cmbCancel control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void cmbCancel_Click(object sender, EventArgs e)
        {

            // Sets the result explicitly, as the button's own DialogResult property also does, and
            // then closes the form.
            DialogResult = DialogResult.Cancel;
            this.Close();
        }

        /// <summary>
        /// Only the inputs of the chosen source are editable; each handler toggles its own controls
        /// whenever the checked state of the pair changes.
        /// </summary>
        private void rbCurrentSet_CheckedChanged(object sender, EventArgs e)
        {
            txtCurrentSet.Enabled = rbCurrentSet.Checked;
        }

        private void rbInpFile_CheckedChanged(object sender, EventArgs e)
        {
            txtInpFile.Enabled = rbInpFile.Checked;
            btnInpFile.Enabled = rbInpFile.Checked;
        }

        private void btnInpFile_Click(object sender, EventArgs e)
        {
            // Although the dialogue lets several files be picked, a selection is taken only when
            // it holds exactly one file; none or several leave the text box unchanged.
            List<string> arrFiles = unEdObvebexMain.ShowOpenFileDialogue(2, true);
            // 2 ... EPANET sim (*.inp)
            // true = vice souboru je mozne vybrat

            if (arrFiles != null && arrFiles.Count == 1)
            {
                txtInpFile.Text = arrFiles[0];
            }
        }

        private void btnEpanetPath_Click(object sender, EventArgs e)
        {
            string strPath = unEdObvebexMain.ShowFolderBrowserDialog(txtEpanetPath.Text, "Cesta k programu EPANET");

            // A cancelled or empty choice leaves the current path in place.
            if (!string.IsNullOrEmpty(strPath))
            {
                txtEpanetPath.Text = strPath;
            }
        }

        #endregion

        #region " Methods Definition"

        /// <summary>
        /// inicializace formulare - informace o souboru *.INP ze zadaného projektu
        /// </summary>
        private void PrepareDialogueForDisplaying()
        {
            try
            {
                string projectFullName = unEdObvebexMain.unEdService.GetProjectName();

                if (projectFullName.Length > 0)
                {
                    // nazev souboru 
                    int index = projectFullName.LastIndexOf(".");
                    // Example: project C:\nets\town.xyz gives input file C:\nets\town.inp here,
                    // and set name town below, which is the part between the last separator and
                    // the last dot.
                    txtInpFile.Text = projectFullName.Substring(0, index) + ".inp";

                    // nazev projektu (v podadreari)
                    int index2 = projectFullName.LastIndexOf(Path.DirectorySeparatorChar);
                    txtCurrentSet.Text = projectFullName.Substring(index2 + 1, index - index2 - 1);
                }

                // textbox EpanetPath v konziguraci Unedu
                txtEpanetPath.Text = unEdObvebexMain.EpanetPath;

                // Current-set mode is selected on every opening, overriding the designer's default
                // of the file option; the CheckedChanged handlers then enable the matching inputs.
                rbCurrentSet.Checked = true;
                rbInpFile.Checked = false;
            }
            catch (Exception exc)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexComputation:PrepareDialogueForDisplaying", exc, "");
            }
        }

        /// <summary>
        /// Computes the sum of demands connected to nodes.
        /// </summary>
        private void ComputeSumOfDemandsConnectedToNodes()
        {
            try
            {
                // Update StatusStrip
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_summarizing_water_demand"));
                // Start ProgressBar
                unEdObvebexMain.unEdService.StartProgress();

                // Only nodes whose ENABLED column is true are processed; with none, the progress
                // bar is just started and stopped.
                List<IFeature> arrNodes = unEdObvebexMain.unEdService.get_Table("v_uzel").SelectFeatures("ENABLED=True");
                List<IFeature> arrPointInflows = null;

                if (arrNodes != null && arrNodes.Count > 0)
                {
                    int numNodes = arrNodes.Count;
                    int progress = 0;
                    int numPointInflows = 0;
                    double tempDemand = 0.0, sumDemand = 0.0;

                    for (int i = 0; i < numNodes; i++)
                    {
                        // progrees bar
                        progress = 100 * i / (numNodes + 1);
                        // Dividing by the count plus one keeps the integer value below 100: with 4
                        // nodes it steps 0, 20, 40, 60.
                        unEdObvebexMain.unEdService.ProgressValue(progress);
                        sumDemand = 0.0;

                        // A null or empty result leaves the sum at zero before the node's own
                        // demand is added.
                        arrPointInflows = sellaTiaObvebexFindSelect.GetPointFeatureConnectedNodeInflows(arrNodes[i]);

                        if (arrPointInflows != null && arrPointInflows.Count > 0)
                        {
                            numPointInflows = arrPointInflows.Count;

                            for (int j = 0; j < numPointInflows; j++)
                            {
                                // Inflows with a null q_konst contribute nothing; the others are
                                // converted to double and added.
                                if (arrPointInflows[j].DataRow["q_konst"].GetType() != typeof(DBNull))
                                {
                                    tempDemand = Convert.ToDouble(arrPointInflows[j].DataRow["q_konst"]);
                                    sumDemand = sumDemand + tempDemand;
                                }
                            }
                        }

                        // While the node still holds the sum of an earlier run, the run starts again from its own demand.
                        object[] own;
                        if (OwnDemands.TryGetValue(arrNodes[i], out own) && object.Equals(own[1], arrNodes[i].DataRow["potreba"]))
                            arrNodes[i].DataRow["potreba"] = own[0];
                        // The value now in the row becomes the own demand. When it no longer
                        // equals the stored sum, it was changed since the last run and becomes the
                        // new base; for example, an edit to 3.0 with inflows 1.0 and 0.5 gives
                        // 4.5.
                        own = new[] { arrNodes[i].DataRow["potreba"], null };

                        // A null own demand adds nothing, so such a node gets just the total of
                        // its inflows.
                        if (arrNodes[i].DataRow["potreba"] != System.DBNull.Value)
                        {
                            tempDemand = Convert.ToDouble(arrNodes[i].DataRow["potreba"]);
                            sumDemand = sumDemand + tempDemand;
                        }

                        // The node's demand becomes its own stored demand plus the flow of every
                        // connected inflow. Example: potreba 2.5 with inflows 1.0 and 0.5 gives
                        // 4.0, on every run. A node with a null demand and no valued inflows is
                        // written as 0.
                        arrNodes[i].DataRow["potreba"] = sumDemand;
                        // The sum is read back from the row rather than taken from sumDemand, so
                        // the next run compares against the value exactly as the row returns it.
                        own[1] = arrNodes[i].DataRow["potreba"];
                        // The map is static, so remembered demands outlive this dialogue and carry
                        // into later openings of it.
                        OwnDemands[arrNodes[i]] = own;
                    } // FOR
                } // IF

                // Stop ProgressBar
                unEdObvebexMain.unEdService.EndProgress();
                // Update StatusStrip
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_summarization_finished"));
            }
            catch (Exception exc)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexComputation:ComputeSumOfDemandsConnectedToNodes", exc, "");
            }
        }

        /// <summary>
        /// Runs the Epanet2 simulation.
        /// </summary>
        private void RunEpanetSimulation(string strInpName)
        {
            // Checks the input file, then the program folder, then the executable, in that order;
            // each failure shows its own error message and the run is skipped.
            try
            {
                // Update StatusStrip
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_running_computation"));
                // Start ProgressBar
                unEdObvebexMain.unEdService.StartProgress();
                unEdObvebexMain.unEdService.SetCursor(Cursors.WaitCursor);

                // Check if file exists
                if (File.Exists(strInpName))
                {
                    // A folder path of three characters or fewer is refused as well as a missing
                    // folder; both lead to the directory error below.
                    if (unEdObvebexMain.EpanetPath.Length > 3 && Directory.Exists(unEdObvebexMain.EpanetPath))
                    {
                        // epanet2d.exe is preferred, and epanet2w.exe is tried only when it is
                        // absent; if neither exists, the bad-location message is shown.
                        string epanetFullPath = Path.Combine(unEdObvebexMain.EpanetPath, "epanet2d.exe");

                        if (!File.Exists(epanetFullPath))
                        {
                            epanetFullPath = Path.Combine(unEdObvebexMain.EpanetPath, "epanet2w.exe");
                        }

                        if (File.Exists(epanetFullPath))
                        {
                            FileInfo inpExportInfo = new FileInfo(strInpName);
                            // Example: C:\work\net.inp gives report C:\work\net.rpt; only the last
                            // extension is cut, by its length, so a name with several dots keeps
                            // the others.
                            string rptOutputFilePath = Path.Combine(inpExportInfo.DirectoryName, inpExportInfo.Name.Substring(0, inpExportInfo.Name.Length - inpExportInfo.Extension.Length) + ".rpt");

                            string Arguments = string.Format("\"{0}\" \"{1}\"", strInpName, rptOutputFilePath);

                            // The duration comes from the first row of the epanet_settings table
                            // and must parse as a TimeSpan; an empty table or a value that does
                            // not parse ends in the catch below.
                            TimeSpan calcDuration = TimeSpan.Parse(unEdObvebexMain.unEdService.get_Table("epanet_settings").DataTable.Rows[0]["calc_duration"].ToString());
                            if (calcDuration.TotalMinutes > 0) // times II: batch simulation
                            {
                                // A positive duration adds a third argument, the binary output
                                // next to the report, for example C:\work\net.enb.
                                string enbOutputFilePath = Path.Combine(inpExportInfo.DirectoryName, inpExportInfo.Name.Substring(0, inpExportInfo.Name.Length - inpExportInfo.Extension.Length) + ".enb");

                                Arguments = string.Format("\"{0}\" \"{1}\" \"{2}\"",
                                    strInpName, rptOutputFilePath, enbOutputFilePath);
                            }

                            Process epanetSimProcess = new Process();
                            epanetSimProcess.StartInfo.FileName = epanetFullPath;
                            epanetSimProcess.StartInfo.Arguments = Arguments;
                            epanetSimProcess.StartInfo.WorkingDirectory = inpExportInfo.DirectoryName;
                            epanetSimProcess.StartInfo.CreateNoWindow = true;
                            epanetSimProcess.StartInfo.UseShellExecute = false;
                            // Output is redirected so it can be shown in a message box instead of
                            // a console window.
                            epanetSimProcess.StartInfo.RedirectStandardOutput = true;

                            bool bWarning = false;

                            var cmdOutput = new StringBuilder();

                            epanetSimProcess.Start();

                            // With a zero duration the whole output is read at once. Otherwise it
                            // is read line by line to look for warnings and to shorten lines over
                            // 100 characters; a negative duration also takes this branch but
                            // passes only two arguments.
                            if (calcDuration.TotalMinutes == 0)
                            {
                                cmdOutput.Append(epanetSimProcess.StandardOutput.ReadToEnd());
                            }
                            else
                            {
                                while (!epanetSimProcess.StandardOutput.EndOfStream)
                                {
                                    string line = epanetSimProcess.StandardOutput.ReadLine();

                                    if (line.Contains("warnings"))
                                    {
                                        bWarning = true;
                                    }

                                    if (line.Length > 100)
                                    {
                                        cmdOutput.AppendLine(line.Substring(0, 100) + " ... ");
                                    }
                                    else
                                    {
                                        cmdOutput.AppendLine(line);
                                    }
                                } //while (!epanetSimProcess.StandardOutput.EndOfStream)
                            }

                            // Output is read to its end before waiting, so the child cannot stall
                            // on a full pipe while this method waits for it to exit.
                            epanetSimProcess.WaitForExit();

                            // Backspace characters are removed so they do not appear in the
                            // message box text.
                            cmdOutput.Replace("\b", "");

                            System.Windows.Forms.MessageBox.Show(cmdOutput.ToString(), unEdObvebexMain.UpdateLanguageOfTextItem("prompt_computation"),
                                                                 MessageBoxButtons.OK, MessageBoxIcon.Information);

                            // Otevrit REPORT, pokud se pocitalo s varovanim
                            if (bWarning == true)
                            {
                                // bWarning is only set in the line-by-line branch, so a
                                // zero-duration run never opens the report, whatever its output
                                // says.
                                var ps = new System.Diagnostics.ProcessStartInfo()
                                {
                                    FileName = Environment.OSVersion.Platform == PlatformID.Unix ? "xdg-open" : "notepad.exe", //Program to start: the desktop's opener where there is no notepad
                                    Arguments = rptOutputFilePath, //Command line arguments to be passed 
                                };

                                System.Diagnostics.Process.Start(ps);
                            }
                        }
                        else
                        {
                            // Each error message is a translated template that receives a line
                            // break as {0} and the offending path as {1}.
                            System.Windows.Forms.MessageBox.Show(string.Format(unEdObvebexMain.UpdateLanguageOfTextItem("prompt_epanet_bad_location"),
                                                                               System.Environment.NewLine,
                                                                               unEdObvebexMain.EpanetPath),
                                                                 unEdObvebexMain.UpdateLanguageOfTextItem("prompt_error"),
                                                                 MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }
                    }
                    else
                    {
                        System.Windows.Forms.MessageBox.Show(string.Format(unEdObvebexMain.UpdateLanguageOfTextItem("prompt_directory_doesnot_exist"),
                                                                           System.Environment.NewLine,
                                                                           unEdObvebexMain.EpanetPath),
                                                             unEdObvebexMain.UpdateLanguageOfTextItem("prompt_error"),
                                                             MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }
                else
                {
                    System.Windows.Forms.MessageBox.Show(string.Format(unEdObvebexMain.UpdateLanguageOfTextItem("prompt_input_file_doesnot_exist"),
                                                                       System.Environment.NewLine,
                                                                       strInpName),
                                                         unEdObvebexMain.UpdateLanguageOfTextItem("prompt_error"),
                                                         MessageBoxButtons.OK, MessageBoxIcon.Error);
                }

                // Cursor, progress bar and status are reset on every path that does not throw, the
                // error-message paths included.
                unEdObvebexMain.unEdService.SetCursor(Cursors.Default);
                // Stop ProgressBar
                unEdObvebexMain.unEdService.EndProgress();
                // Update StatusStrip
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_computation_finished"));

            }
            catch (Exception exc)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexComputation:RunEpanetSimulation", exc, "");
            }
        }

        private string GetNameOfInpFile()
        {
            // Stays empty when neither radio button is checked; RunEpanetSimulation then reports
            // the input file as missing.
            string strInpName = string.Empty;

            //nazev zdrojoveho souboru
            if (rbCurrentSet.Checked == true)
            {
                string strApplicationPath = unEdObvebexMain.strApplicationPath;
                string projectFullName = unEdObvebexMain.unEdService.GetProjectName();
                if (projectFullName.Length > 0)
                {
                    int index = projectFullName.LastIndexOf(Path.DirectorySeparatorChar);
                    // With a project, the file goes in the project file's folder; for example,
                    // C:\nets\town.xyz with set name plan1 gives C:\nets\plan1.inp. Without a
                    // project, it goes under the application path.
                    strApplicationPath = projectFullName.Substring(0, index);
                }

                strInpName = Path.Combine(strApplicationPath, txtCurrentSet.Text + ".inp");

                // export --> pouze pokud je to soucast sestavy
                IPlugin sellaTiaPlugInExport = unEdObvebexMain.unEdService.GetPlugIn("sellaTia.Export.dll");
                // The export runs only when the export plug-in is loaded; otherwise the file must
                // already exist under that name.
                if (sellaTiaPlugInExport != null)
                {
                    sellaTiaPlugInExport.RunFunction("EXPORT_EPANET_INP", new object[] { strInpName });
                    // Waits one second after requesting the export before the name is returned and
                    // the file's existence is checked.
                    Thread.Sleep(1000);
                }
            }
            else if (rbInpFile.Checked == true)
            {
                strInpName = txtInpFile.Text;
            }

            return strInpName;
        }

        #endregion

        #region " Designer"

        protected override void Dispose(bool disposing)
        {
            // Only the components container is disposed here; base.Dispose releases the form and
            // its controls.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the two tab pages whose Name values Apply matches on. The designer checks
        /// rbInpFile, but PrepareDialogueForDisplaying switches to rbCurrentSet on every load, and
        /// rbSumDemand starts checked so the basic tab sums by default.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(sellaTiaObvebexComputation));
            this.TableLayoutPanel1 = new TableLayoutPanel();
            this.cmbApply = new Button();
            this.cmbCancel = new Button();
            this.tcTab = new TabControl();
            this.tpBasic = new TabPage();
            this.rbSumDemand = new RadioButton();
            this.lblSum = new Label();
            this.tpEpanet = new TabPage();
            this.txtInpFile = new TextBox();
            this.btnInpFile = new Button();
            this.lblEpanetPath = new Label();
            this.txtEpanetPath = new TextBox();
            this.btnEpanetPath = new Button();
            this.rbCurrentSet = new RadioButton();
            this.rbInpFile = new RadioButton();
            this.txtCurrentSet = new TextBox();
            this.TableLayoutPanel1.SuspendLayout();
            this.tcTab.SuspendLayout();
            this.tpBasic.SuspendLayout();
            this.tpEpanet.SuspendLayout();
            this.SuspendLayout();
            // 
            // TableLayoutPanel1
            // 
            this.TableLayoutPanel1.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.TableLayoutPanel1.ColumnCount = 2;
            this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.TableLayoutPanel1.Controls.Add(this.cmbApply, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.cmbCancel, 1, 0);
            this.TableLayoutPanel1.Location = new Point(247, 258);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 1;
            this.TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 50F));
            this.TableLayoutPanel1.Size = new Size(146, 29);
            this.TableLayoutPanel1.TabIndex = 3;
            // 
            // cmbApply
            // 
            this.cmbApply.Anchor = AnchorStyles.None;
            this.cmbApply.FlatStyle = FlatStyle.Flat;
            this.cmbApply.Location = new Point(3, 3);
            this.cmbApply.Name = "cmbApply";
            this.cmbApply.Size = new Size(67, 23);
            this.cmbApply.TabIndex = 0;
            this.cmbApply.Text = "Použít";
            this.cmbApply.Click += new EventHandler(this.cmbApply_Click);
            // 
            // cmbCancel
            // 
            this.cmbCancel.Anchor = AnchorStyles.None;
            this.cmbCancel.DialogResult = DialogResult.Cancel;
            this.cmbCancel.FlatStyle = FlatStyle.Flat;
            this.cmbCancel.Location = new Point(76, 3);
            this.cmbCancel.Name = "cmbCancel";
            this.cmbCancel.Size = new Size(67, 23);
            this.cmbCancel.TabIndex = 1;
            this.cmbCancel.Text = "Zavřít";
            this.cmbCancel.Click += new EventHandler(this.cmbCancel_Click);
            // 
            // tcTab
            // 
            this.tcTab.Appearance = TabAppearance.FlatButtons;
            this.tcTab.Controls.Add(this.tpBasic);
            this.tcTab.Controls.Add(this.tpEpanet);
            this.tcTab.ImeMode = ImeMode.NoControl;
            this.tcTab.ItemSize = new Size(86, 20);
            this.tcTab.Location = new Point(12, 12);
            this.tcTab.Name = "tcTab";
            this.tcTab.SelectedIndex = 0;
            this.tcTab.Size = new Size(385, 240);
            this.tcTab.TabIndex = 4;
            // 
            // tpBasic
            // 
            this.tpBasic.Controls.Add(this.rbSumDemand);
            this.tpBasic.Controls.Add(this.lblSum);
            this.tpBasic.Location = new Point(4, 24);
            this.tpBasic.Name = "tpBasic";
            this.tpBasic.Padding = new Padding(3);
            this.tpBasic.Size = new Size(377, 212);
            this.tpBasic.TabIndex = 0;
            this.tpBasic.Text = "Základní";
            this.tpBasic.UseVisualStyleBackColor = true;
            // 
            // rbSumDemand
            // 
            this.rbSumDemand.AutoSize = true;
            this.rbSumDemand.Checked = true;
            this.rbSumDemand.FlatStyle = FlatStyle.Flat;
            this.rbSumDemand.Location = new Point(6, 23);
            this.rbSumDemand.Name = "rbSumDemand";
            this.rbSumDemand.Size = new Size(263, 17);
            this.rbSumDemand.TabIndex = 2;
            this.rbSumDemand.TabStop = true;
            this.rbSumDemand.Text = "Sumarizovat potřebu z připojených uzlových vtoků";
            this.rbSumDemand.UseVisualStyleBackColor = true;
            // 
            // lblSum
            // 
            this.lblSum.BackColor = SystemColors.ButtonShadow;
            this.lblSum.ForeColor = SystemColors.ButtonHighlight;
            this.lblSum.Location = new Point(0, 0);
            this.lblSum.Name = "lblSum";
            this.lblSum.Size = new Size(378, 20);
            this.lblSum.TabIndex = 1;
            this.lblSum.Text = "Přednastavené sumarizace";
            this.lblSum.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // tpEpanet
            // 
            this.tpEpanet.BorderStyle = BorderStyle.FixedSingle;
            this.tpEpanet.Controls.Add(this.txtCurrentSet);
            this.tpEpanet.Controls.Add(this.rbInpFile);
            this.tpEpanet.Controls.Add(this.rbCurrentSet);
            this.tpEpanet.Controls.Add(this.txtInpFile);
            this.tpEpanet.Controls.Add(this.btnInpFile);
            this.tpEpanet.Controls.Add(this.lblEpanetPath);
            this.tpEpanet.Controls.Add(this.txtEpanetPath);
            this.tpEpanet.Controls.Add(this.btnEpanetPath);
            this.tpEpanet.Location = new Point(4, 24);
            this.tpEpanet.Name = "tpEpanet";
            this.tpEpanet.Padding = new Padding(3);
            this.tpEpanet.Size = new Size(377, 212);
            this.tpEpanet.TabIndex = 2;
            this.tpEpanet.Text = "EPANET";
            this.tpEpanet.UseVisualStyleBackColor = true;
            // 
            // txtInpFile
            // 
            this.txtInpFile.Location = new Point(25, 78);
            this.txtInpFile.Name = "txtInpFile";
            this.txtInpFile.Size = new Size(327, 20);
            this.txtInpFile.TabIndex = 24;
            this.txtInpFile.TextAlign = HorizontalAlignment.Right;
            // 
            // btnInpFile
            // 
            this.btnInpFile.FlatAppearance.BorderSize = 0;
            this.btnInpFile.FlatStyle = FlatStyle.Flat;
            this.btnInpFile.Image = (Image)resources.GetObject("btnInpFile.Image");
            this.btnInpFile.Location = new Point(352, 78);
            this.btnInpFile.Margin = new Padding(0);
            this.btnInpFile.Name = "btnInpFile";
            this.btnInpFile.Size = new Size(20, 20);
            this.btnInpFile.TabIndex = 25;
            this.btnInpFile.TextAlign = ContentAlignment.TopLeft;
            this.btnInpFile.UseVisualStyleBackColor = true;
            this.btnInpFile.Click += new EventHandler(this.btnInpFile_Click);
            // 
            // lblEpanetPath
            // 
            this.lblEpanetPath.AutoSize = true;
            this.lblEpanetPath.Location = new Point(6, 186);
            this.lblEpanetPath.Name = "lblEpanetPath";
            this.lblEpanetPath.Size = new Size(93, 13);
            this.lblEpanetPath.TabIndex = 20;
            this.lblEpanetPath.Text = "Cesta k programu:";
            // 
            // txtEpanetPath
            // 
            this.txtEpanetPath.Location = new Point(122, 183);
            this.txtEpanetPath.Name = "txtEpanetPath";
            this.txtEpanetPath.Size = new Size(230, 20);
            this.txtEpanetPath.TabIndex = 21;
            this.txtEpanetPath.TextAlign = HorizontalAlignment.Right;
            // 
            // btnEpanetPath
            // 
            this.btnEpanetPath.FlatAppearance.BorderSize = 0;
            this.btnEpanetPath.FlatStyle = FlatStyle.Flat;
            this.btnEpanetPath.Image = (Image)resources.GetObject("btnEpanetPath.Image");
            this.btnEpanetPath.Location = new Point(352, 183);
            this.btnEpanetPath.Margin = new Padding(0);
            this.btnEpanetPath.Name = "btnEpanetPath";
            this.btnEpanetPath.Size = new Size(20, 20);
            this.btnEpanetPath.TabIndex = 22;
            this.btnEpanetPath.TextAlign = ContentAlignment.TopLeft;
            this.btnEpanetPath.UseVisualStyleBackColor = true;
            this.btnEpanetPath.Click += new EventHandler(this.btnEpanetPath_Click);
            // 
            // rbCurrentSet
            // 
            this.rbCurrentSet.AutoSize = true;
            this.rbCurrentSet.FlatStyle = FlatStyle.Flat;
            this.rbCurrentSet.Location = new Point(6, 6);
            this.rbCurrentSet.Name = "rbCurrentSet";
            this.rbCurrentSet.Size = new Size(270, 17);
            this.rbCurrentSet.TabIndex = 26;
            this.rbCurrentSet.Text = "Dle aktuálního nastavení  projektu (zadejne název):";
            this.rbCurrentSet.UseVisualStyleBackColor = true;
            this.rbCurrentSet.CheckedChanged += new EventHandler(this.rbCurrentSet_CheckedChanged);
            // 
            // rbInpFile
            // 
            this.rbInpFile.AutoSize = true;
            this.rbInpFile.Checked = true;
            this.rbInpFile.FlatStyle = FlatStyle.Flat;
            this.rbInpFile.Location = new Point(6, 55);
            this.rbInpFile.Name = "rbInpFile";
            this.rbInpFile.Size = new Size(112, 17);
            this.rbInpFile.TabIndex = 27;
            this.rbInpFile.TabStop = true;
            this.rbInpFile.Text = "Dle souboru *.INP:";
            this.rbInpFile.UseVisualStyleBackColor = true;
            this.rbInpFile.CheckedChanged += new EventHandler(this.rbInpFile_CheckedChanged);
            // 
            // txtCurrentSet
            // 
            this.txtCurrentSet.Location = new Point(25, 29);
            this.txtCurrentSet.Name = "txtCurrentSet";
            this.txtCurrentSet.Size = new Size(327, 20);
            this.txtCurrentSet.TabIndex = 28;
            this.txtCurrentSet.TextAlign = HorizontalAlignment.Right;
            // 
            // sellaTiaObvebexComputation
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(405, 299);
            this.Controls.Add(this.tcTab);
            this.Controls.Add(this.TableLayoutPanel1);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "sellaTiaObvebexComputation";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Výpočty";
            this.Load += new EventHandler(this.sellaTiaObvebexComputation_Load);
            this.TableLayoutPanel1.ResumeLayout(false);
            this.tcTab.ResumeLayout(false);
            this.tpBasic.ResumeLayout(false);
            this.tpBasic.PerformLayout();
            this.tpEpanet.ResumeLayout(false);
            this.tpEpanet.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion

    }
}
