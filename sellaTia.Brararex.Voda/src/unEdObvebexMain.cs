/*
 * Helpers for a water-network plug-in that all reach the host through unEdService and objFactory,
 * two static fields filled by reflection in CreateInstanceOfUnEdService, so that call must come
 * before any other. Settings move between static fields and an XML file in the host's
 * application-data folder. A set of planar geometry routines (distances, segment intersection,
 * points along polylines, point in polygon) supports two pipe-splitting operations and a crossing
 * search. The crossing search stores its results in the shared ListOfCrossingPoints list, which
 * GetIndexesOfCrossingPointsOnLine reads afterwards. The remaining members look up translated text
 * through the host and apply it to forms, controls and tool strips, and each method passes caught
 * errors to GlobalWriteError.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using sellaTia.Common;
using sellaTia.TypeLib;

namespace sellaTia.Brararex.Voda
{
    static class unEdObvebexMain
    {
        /// <summary>
        /// Starts as the user's Personal folder. The open and save dialogs overwrite it with the
        /// host's active directory and then with the folder of the chosen file, and
        /// CheckDirectoryExists uses it as one of its fallbacks.
        /// </summary>
        internal static string strApplicationPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal);

        /// <summary>
        /// Null until CreateInstanceOfUnEdService succeeds. Nearly every member dereferences it,
        /// and GlobalWriteError reports nothing while it is null.
        /// </summary>
        internal static unEdServis unEdService = null;
        /// <summary>
        /// Set in the same step as unEdService; the pipe-splitting methods build new graphic
        /// objects, features and connections through it.
        /// </summary>
        internal static IObjectFactory objFactory = null;
        internal static CommonData CommonData = new CommonData();
        
        /// <summary>
        /// Stays empty unless the settings file names a folder that exists when the settings are
        /// loaded.
        /// </summary>
        internal static string EpanetPath = string.Empty;
        // zda se maji nacitat pri zobrazeni dialogu atributy z databaze; zrychleni za cenu moznych chyb (napr. nezobrazenych dat)
        internal static bool AccelerateDialogueLoad = false;
        // podoba profilu a pasportu (verze a obsah)
        internal static int LongProfVersion = 5;
        internal static string LongProfFont = "Arial";
        /// <summary>
        /// The default holds a {0} placeholder for a format argument; a value loaded from the
        /// settings file replaces it only when non-empty.
        /// </summary>
        internal static string LongProfTitle = "water main {0}";


        // crossing
        internal static List<structCrossingPoint> ListOfCrossingPoints = null;
        internal static bool bDrawCrossingPoints = false;


        /// <summary>
        /// One crossing found by the crossing search. table and uned_id name the crossed line,
        /// point is the crossing with a derived height where one could be computed, and the
        /// system_feature_* fields name the line from the "voda" tables and the distance along it
        /// from its first vertex. sirka and vyska take the crossed line's diameter or its own sirka
        /// and vyska columns, and 0 otherwise.
        /// </summary>
        internal struct structCrossingPoint
        {
            public string table;
            public string uned_id;
            public unEdPoint point;
            public string system_feature_table;
            public string system_feature_uned_id;
            public float system_feature_distance;
            public float sirka;
            public float vyska;
            public string description;
        }
        /// <summary>
        /// One row of the krizeni_soubeh table as read by GetCrossingSideRunDefinition: vrstva
        /// names the table whose lines are intersected, druh_siti starts the description, hloubka
        /// is subtracted from a derived height and prumer feeds the size fields and the DN text.
        /// Numeric fields stay 0 when the column is DBNull.
        /// </summary>
        private struct structCrossingSideRun
        {
            public string druh_siti;
            public float krizeni;
            public float soubeh;
            public float hloubka;
            public float prumer;
            public string vrstva;
        }

        #region methods

        /// <summary>
        /// Loads the host assembly "sellaTia" by name and creates the first type whose simple name is
        /// "unEdServis". Only the name is compared, so a type with the same name in another
        /// namespace would also match. The instance is created once; later calls do nothing.
        /// </summary>
        internal static void CreateInstanceOfUnEdService()
        {
            try
            {
                if (unEdService == null)
                {
                    // Assembly.Load throws rather than returning null when the assembly cannot be
                    // found, so the failure is usually reported through the catch, not the
                    // message box below.
                    System.Reflection.Assembly asm = System.Reflection.Assembly.Load("sellaTia");
                    if (asm != null)
                    {
                        Type[] types = asm.GetTypes();
                        foreach (Type t in types)
                        {
                            if (string.Equals(t.Name, "unEdServis"))
                            {
                                // If GetObjectFactory throws after this assignment, unEdService is
                                // already non-null, so the catch skips the message box and reports
                                // through the host instead.
                                unEdService = (unEdServis)Activator.CreateInstance(t);
                                objFactory = unEdService.GetObjectFactory();
                                break;
                            }
                        }
                        asm = null;
                    }
                    else
                        MessageBox.Show("unEd.unEdServis not available", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
            catch (Exception ex)
            {
                // When this fails, unEdService is still null and GlobalWriteError reports nothing,
                // so the error is shown in a message box.
                if (unEdService == null)
                    MessageBox.Show(ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error);
                GlobalWriteError("unEdObvebexMain:CreateInstanceOfUnEdService", ex);
            }
        }
        /// <summary>
        /// Reads unEdObvebexVoda.xml from the host's application-data folder. Each child element of
        /// the root carries a "value" attribute. Unknown elements are skipped, and an empty value
        /// keeps the default already in the field.
        /// </summary>
        internal static void LoadApplicationSettings()
        {
            try
            {
                // The folder comes from the service, so this must run after
                // CreateInstanceOfUnEdService; with the service still null the call throws and the
                // catch reports nothing.
                string appData = unEdService.GetDirectoryName_SpecialFolderApplicationData();
                string settingsPath = Path.Combine(appData, "unEdObvebexVoda.xml");

                // A missing file leaves every setting at its field default.
                if (File.Exists(settingsPath))
                {
                    XmlDocument xmlDoc = new XmlDocument();
                    xmlDoc.Load(settingsPath);
                    XmlNode root = xmlDoc.DocumentElement;

                    string strValue = string.Empty;
                    int nc = root.ChildNodes.Count;
                    for (int i = 0; i < nc; i++)
                    {
                        // Each child must carry a value attribute. A child without one, or a
                        // non-element child such as a comment whose Attributes is null, throws
                        // here and the catch ends the loop, so settings later in the file keep
                        // their current values.
                        if (root.ChildNodes.Item(i).Attributes["value"].Value.Length > 0)
                        {
                            switch (root.ChildNodes.Item(i).Name)
                            {
                                case "EpanetPath":
                                    {
                                        if (Directory.Exists(root.ChildNodes.Item(i).Attributes["value"].Value))
                                            EpanetPath = root.ChildNodes.Item(i).Attributes["value"].Value;
                                        break;
                                    }
                                case "AccelerateDialogueLoad":
                                    {
                                        // Convert.ToBoolean accepts "True" or "False" in any
                                        // letter case, the form SaveApplicationSettings writes;
                                        // any other text throws into the catch and skips the
                                        // remaining entries.
                                        AccelerateDialogueLoad = Convert.ToBoolean(root.ChildNodes.Item(i).Attributes["value"].Value);
                                        break;
                                    }
                                case "LongProfVersion":
                                    {
                                        strValue = root.ChildNodes.Item(i).Attributes["value"].Value;
                                        if (strValue.Length > 0)
                                            LongProfVersion = Convert.ToInt32(strValue);
                                        break;
                                    }
                                case "LongProfFont":
                                    {
                                        strValue = root.ChildNodes.Item(i).Attributes["value"].Value;
                                        if (strValue.Length > 0)
                                            LongProfFont = strValue;
                                        break;
                                    }
                                case "LongProfTitle":
                                    {
                                        strValue = root.ChildNodes.Item(i).Attributes["value"].Value;
                                        if (strValue.Length > 0)
                                            LongProfTitle = strValue;
                                        break;
                                    }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:LoadApplicationSettings", ex);
            }
        }
        /// <summary>
        /// Writes every setting as &lt;Name value="..."/&gt; under the root "unEdObvebexVoda",
        /// replacing the file. The element names must match the cases in LoadApplicationSettings.
        /// </summary>
        internal static void SaveApplicationSettings()
        {
            try
            {
                string appData = unEdService.GetDirectoryName_SpecialFolderApplicationData();
                string settingsPath = Path.Combine(appData, "unEdObvebexVoda.xml");

                XmlDocument xmlDoc = new XmlDocument();

                // with encoding in declaration the XmlDocument saves new XML otherwise it saves the XML without XML declaration
                XmlDeclaration xmldecl = xmlDoc.CreateXmlDeclaration("1.0", string.Empty, string.Empty);
                xmldecl.Encoding = System.Text.Encoding.Default.HeaderName;
                xmlDoc.AppendChild(xmldecl);

                // create root node
                XmlElement root = xmlDoc.CreateElement("unEdObvebexVoda");

                // add root element
                xmlDoc.AppendChild(root);

                XmlElement el = null;

                // epanet path
                el = xmlDoc.CreateElement("EpanetPath");
                el.SetAttribute("value", EpanetPath);
                root.AppendChild(el);

                // AccelerateDialogueLoad
                el = xmlDoc.CreateElement("AccelerateDialogueLoad");
                // Boolean.ToString writes "True" or "False", which Convert.ToBoolean reads back
                // when loading.
                el.SetAttribute("value", AccelerateDialogueLoad.ToString());
                root.AppendChild(el);

                // LongProfVersion
                el = xmlDoc.CreateElement("LongProfVersion");
                el.SetAttribute("value", LongProfVersion.ToString());
                root.AppendChild(el);

                // LongProfFont
                el = xmlDoc.CreateElement("LongProfFont");
                el.SetAttribute("value", LongProfFont);
                root.AppendChild(el);

                // LongProfTitle
                el = xmlDoc.CreateElement("LongProfTitle");
                el.SetAttribute("value", LongProfTitle);
                root.AppendChild(el);

                // save the XML document
                xmlDoc.Save(settingsPath);                
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:SaveApplicationSettings", ex);
            }
        }

        /// <summary>
        /// Returns the first candidate that is non-empty and exists: the given folder, the folder
        /// of the host's project file, strApplicationPath, the host's active directory, and finally
        /// the Personal folder, which is returned without a check. A null argument throws at the
        /// first Length test, and nothing here catches it.
        /// </summary>
        internal static String CheckDirectoryExists(String strSelectedDirectory)
        {
            if ((strSelectedDirectory.Length < 1) || (!Directory.Exists(strSelectedDirectory)))
            {
                // If the project name is not a valid path, the FileInfo constructor throws to the
                // caller.
                strSelectedDirectory = new FileInfo(unEdService.GetProjectName()).DirectoryName;
                if ((strSelectedDirectory.Length < 1) || (!Directory.Exists(strSelectedDirectory)))
                {
                    strSelectedDirectory = strApplicationPath;
                    if ((strSelectedDirectory.Length < 1) || (!Directory.Exists(strSelectedDirectory)))
                    {
                        strSelectedDirectory = unEdService.ActiveDirectory;
                        if ((strSelectedDirectory.Length < 1) || (!Directory.Exists(strSelectedDirectory)))
                            strSelectedDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                    }
                }
            }
            return strSelectedDirectory;
        }

        /// <summary>
        /// Builds a DataColumn of type T that is not attached to any table. max_length is applied
        /// only when T is string; for every other type it is ignored.
        /// </summary>
        internal static DataColumn GetNewColumn<T>(string strName, string strCaption, int max_length = 0)
        {
            DataColumn dc = new DataColumn();
            dc.DataType = typeof(T);
            dc.ColumnName = strName;
            dc.Caption = strCaption;
            if (typeof(T) == typeof(string))
                dc.MaxLength = max_length;
            return dc;
        }

        /// <summary>
        /// Widens to double first, so the float's binary value is printed, e.g. 0.1f comes out as
        /// 0.10000000149... rather than 0.1.
        /// </summary>
        internal static String GetSQLFormOfNumber(float fVal)
        {
            return GetSQLFormOfNumber((double)fVal);
        }
        /// <summary>
        /// Produces a decimal point whatever the culture: the number is formatted in the current
        /// culture and, if that text has no ".", the culture's decimal separator is replaced by
        /// ".". Example under a comma culture: 3.5 gives "3,5" and then "3.5". Whole numbers such
        /// as 3.0 print as "3" with no separator, and ToString() without a format inserts no group
        /// separators.
        /// </summary>
        internal static String GetSQLFormOfNumber(double dVal)
        {
            string strVal = string.Empty;
            try
            {
                strVal = dVal.ToString();
                if (!strVal.Contains("."))
                {
                    string strSep = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator;
                    if (strVal.Contains(strSep))
                        strVal = strVal.Replace(strSep,".");
                }
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:GetSQLFormOfNumber", ex);
            }
            return strVal;
        }

        /// <summary>
        /// Returns the text, not a number. When it does not parse in the current culture without
        /// thousands separators (so "0,5" under en-US is not 5), each of ".", "," and "#" is replaced
        /// in turn by the current culture's decimal separator until it parses. Example under a comma
        /// culture: "3.5" becomes "3,5". Text that never parses comes back with all three characters
        /// replaced.
        /// </summary>
        internal static string StringToNumber(string strText)
        {
            try
            {
                double dVal = 0;
                if (!double.TryParse(strText, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.CurrentCulture, out dVal))
                {
                    // 1) number can contains : "." "," or '#', replace all by decimal separator
                    string strDecimal = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
                    string[] aSeparators = new string[] { ".", ",", "#" };
                    int ns = aSeparators.Length;
                    for (int i = 0; i < ns; i++)
                    {
                        if (strText.Contains(aSeparators[i]))
                            strText = strText.Replace(aSeparators[i], strDecimal);
                        if (double.TryParse(strText, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.CurrentCulture, out dVal))
                            break;
                    }
                }
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:StringToNumber", ex);
            }
            return strText;
        }
        
        /// <summary>
        /// Next free id = largest value in the column + 1; 1 in an empty table. Two calls made
        /// before a row is added return the same id.
        /// </summary>
        internal static int GetAutoincrementUniqueInt32(DataTable dt, string column_name = "OBJECTID")
        {           
            // Compute returns DBNull when the table has no rows or the column holds only nulls, so
            // both cases start numbering at 1.
            object o = dt.Compute(String.Format("MAX({0})", column_name), "");
            if (o == null || o == DBNull.Value)
                o = 0;

            return (1 + Convert.ToInt32(o));
        }
        /// <summary>
        /// Same rule as the Int32 variant, for ids beyond the Int32 range.
        /// </summary>
        internal static long GetAutoincrementUniqueInt64(DataTable dt, string column_name = "OBJECTID")
        {
            object o = dt.Compute(String.Format("MAX({0})", column_name), "");
            if (o == null || o == DBNull.Value)
                o = 0;

            return (1 + Convert.ToInt64(o));
        }

        /// <summary>
        /// Each element goes through new unEdPoint(point), so the returned list and its point
        /// objects are separate from the source; the pipe splitter relies on this to keep a
        /// snapshot while it replaces a feature's vertexes.
        /// </summary>
        internal static List<unEdPoint> GetHardCopyOfListOfVertexes(List<unEdPoint> source_list)
        {
            List<unEdPoint> list = new List<unEdPoint>();
            int nc = source_list.Count;
            for (int i = 0; i < nc; i++)
                list.Add(new unEdPoint(source_list[i]));
            return list;
        }
        
        /// <summary>
        /// Every report carries the module tag "unEd.Brararex.Voda". Nothing is recorded while
        /// unEdService is null, which is why CreateInstanceOfUnEdService shows a message box itself
        /// when it fails.
        /// </summary>
        internal static void GlobalWriteError(string ProcedureName, Exception ex, string AddInfo = "")
        {
            if (unEdService != null)
                unEdService.ReportError("unEd.Brararex.Voda", ProcedureName, ex, AddInfo);
        }

        /// <summary>
        /// Builds a modal box with a 200x70 client area, a text field and OK/Cancel, with Enter and
        /// Escape mapped through AcceptButton and CancelButton. The buttons sit at x 40 and 120
        /// (width minus 160 and minus 80). input is always overwritten with the field text, so
        /// after Cancel it holds what was typed; callers go by the returned DialogResult.
        /// </summary>
        internal static DialogResult ShowInputDialog(string prompt, string title, ref string input)
        {
            Size size = new Size(200, 70);
            Form inputBox = new Form()
            {
                FormBorderStyle = FormBorderStyle.FixedToolWindow,
                ClientSize = size,
                Text = title,
                StartPosition = FormStartPosition.CenterParent
            };

            TextBox tb = new TextBox();
            tb.Size = new Size(size.Width - 10, 23);
            tb.Location = new Point(5, 5);
            tb.Text = input;
            inputBox.Controls.Add(tb);

            Button okButton = new Button();
            okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
            okButton.Name = "okButton";
            okButton.Size = new System.Drawing.Size(75, 23);
            okButton.Text = "&OK";
            okButton.Location = new System.Drawing.Point(size.Width - 80 - 80, 39);
            inputBox.Controls.Add(okButton);

            Button cancelButton = new Button();
            cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            cancelButton.Name = "cancelButton";
            cancelButton.Size = new System.Drawing.Size(75, 23);
            cancelButton.Text = "&Cancel";
            cancelButton.Location = new System.Drawing.Point(size.Width - 80, 39);
            inputBox.Controls.Add(cancelButton);

            inputBox.AcceptButton = okButton;
            inputBox.CancelButton = cancelButton;

            DialogResult result = inputBox.ShowDialog();
            input = tb.Text;
            return result;
        }

        /// <summary>
        /// WhatType picks title, filter and multi-select: 0 allows several files with its own title
        /// and filter, 1 a single file with its own title and filter, 2 only its own filter under
        /// the generic title, and any other value the generic title with no filter. Returns the
        /// chosen paths, or an empty list after Cancel or an error.
        /// </summary>
        internal static List<string> ShowOpenFileDialogue(short WhatType, bool ChangeActiveDirecory = true)
        {
            List<string> lstFileNames = new List<string>();
            try
            {
                OpenFileDialog dlg = new OpenFileDialog();

                dlg.Title = UpdateLanguageOfTextItem("open_title");
                dlg.Multiselect = false;
                if (WhatType == 0)
                {
                    dlg.Title = UpdateLanguageOfTextItem("open_title_0");
                    dlg.Multiselect = true;
                    dlg.Filter = UpdateLanguageOfTextItem("open_filter_0");
                }
                else if (WhatType == 1)
                {
                    dlg.Title = UpdateLanguageOfTextItem("open_title_1");
                    dlg.Filter = UpdateLanguageOfTextItem("open_filter_1");
                }
                else if (WhatType == 2)
                {
                    dlg.Filter = UpdateLanguageOfTextItem("open_filter_2");
                }
                dlg.FilterIndex = 1;
                dlg.CheckFileExists = true;

                // The start folder is read from the host on each call and written to the shared
                // strApplicationPath, falling back to Personal when the host has none.
                strApplicationPath = unEdService.ActiveDirectory;
                if (strApplicationPath.Length < 1)
                    strApplicationPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                dlg.InitialDirectory = strApplicationPath;

                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    // Multiselect is true only for WhatType 0; the FileName branch covers an empty
                    // FileNames array after OK.
                    if (dlg.Multiselect == true)
                    {
                        if (dlg.FileNames.Length > 0)
                        {
                            int nc = dlg.FileNames.Length;
                            for (int i = 0; i < nc; i++)
                                lstFileNames.Add(dlg.FileNames[i]);
                        }
                        else
                            lstFileNames.Add(dlg.FileName);
                    }
                    else
                        lstFileNames.Add(dlg.FileName);

                    // With several files chosen, FileName is the first of them, so the host's
                    // active directory becomes that file's folder.
                    if (ChangeActiveDirecory)
                    {
                        FileInfo fInfo = new FileInfo(dlg.FileName);
                        strApplicationPath = fInfo.DirectoryName;
                        unEdService.ActiveDirectory = strApplicationPath;
                    }
                }
                dlg.Dispose();
                dlg = null;
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:ShowOpenFileDialogue", ex);
            }
            return lstFileNames;
        }

        /// <summary>
        /// Uses the same WhatType scheme for filters (0, 1, 2; other values leave no filter), and
        /// strFileName pre-fills the name box. Returns the chosen path, an empty string after
        /// Cancel, and whatever strFileName held when an exception is caught. CheckFileExists is
        /// false so a name that does not exist yet can be entered; the finally block disposes the
        /// dialog on every path.
        /// </summary>
        internal static string ShowSaveFileDialogue(short WhatType, string strFileName = "", bool ChangeActiveDirecory = true)
        {
            SaveFileDialog dlg = null;
            try
            {
                dlg = new SaveFileDialog();
                dlg.Title = UpdateLanguageOfTextItem("save_title");
                if (WhatType == 0)
                    dlg.Filter = UpdateLanguageOfTextItem("save_filter_0");
                else if (WhatType == 1)
                    dlg.Filter = UpdateLanguageOfTextItem("save_filter_1");
                else if (WhatType == 2)
                    dlg.Filter = UpdateLanguageOfTextItem("save_filter_2");
                dlg.FilterIndex = 1;
                dlg.CheckFileExists = false;

                strApplicationPath = unEdService.ActiveDirectory;
                if (strApplicationPath.Length < 1)
                    strApplicationPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                dlg.InitialDirectory = strApplicationPath;
                dlg.FileName = strFileName;

                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    strFileName = dlg.FileName;

                    if (ChangeActiveDirecory)
                    {
                        FileInfo fInfo = new FileInfo(strFileName);
                        strApplicationPath = fInfo.DirectoryName;
                        unEdService.ActiveDirectory = strApplicationPath;
                    }
                }
                else
                    strFileName = string.Empty;
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:ShowOpenFileDialogue", ex);
            }
            finally
            {
                if (dlg != null) dlg.Dispose();
            }
            return strFileName;
        }
        /// <summary>
        /// Starts in preselected_path, or in the Program Files (x86) folder when none is given,
        /// with browsing rooted at My Computer and no new-folder button. The return value is
        /// SelectedPath as it stands when the dialog closes, or null when that is blank.
        /// </summary>
        internal static string ShowFolderBrowserDialog(string preselected_path = "", string title = "")
        {
            FolderBrowserDialog folderBrowserDialog = new FolderBrowserDialog();

            folderBrowserDialog.ShowNewFolderButton = false;
            if (title.Length > 0)
                folderBrowserDialog.Description = title;

            if (preselected_path.Length == 0)
                preselected_path = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ProgramFilesX86);
            folderBrowserDialog.RootFolder = System.Environment.SpecialFolder.MyComputer;
            folderBrowserDialog.SelectedPath = preselected_path;

            folderBrowserDialog.ShowDialog();

            if (!string.IsNullOrWhiteSpace(folderBrowserDialog.SelectedPath))
                return folderBrowserDialog.SelectedPath;
            return null;
        }

        /// <summary>
        /// Opens or reuses the node dialog (sellaTiaObvebexUzel) for either of the two node names. Other
        /// table names are accepted and do nothing. feature_index is a position in the v_uzel
        /// Features list; -1 only shows the form.
        /// </summary>
        internal static void ShowDialogueOfObject(string what_to_show, int feature_index = -1)
        {
            try
            {
                bool bAlreadyIsOpened = false;
                switch (what_to_show)
                {
                    case "PlugIn_OBVEBEX_VODA_Nodes":
                    case "v_uzel":
                        {
                            // Only the first open node form is used: the loop sets the flag and
                            // breaks on its first pass. An out-of-range feature_index throws into
                            // the catch.
                            var openForms = Application.OpenForms.OfType<sellaTiaObvebexUzel>();
                            foreach (sellaTiaObvebexUzel oForm in openForms)
                            {
                                if (feature_index > -1)
                                {
                                    // When the setting is on, AccelerateDialogueLoad gets the same
                                    // id before ShowFeature runs.
                                    if(AccelerateDialogueLoad)
                                        oForm.AccelerateDialogueLoad(unEdService.get_Table("v_uzel").Features[feature_index].sellaTiaID);
                                    oForm.ShowFeature(unEdService.get_Table("v_uzel").Features[feature_index].sellaTiaID);
                                }

                                bAlreadyIsOpened = true;
                                break;
                            }

                            if (!bAlreadyIsOpened)
                            {
                                sellaTiaObvebexUzel unEd = new sellaTiaObvebexUzel();
                                if (feature_index > -1)
                                {
                                    if (AccelerateDialogueLoad)
                                        unEd.AccelerateDialogueLoad(unEdService.get_Table("v_uzel").Features[feature_index].sellaTiaID);
                                    // The new form is shown, owned by the host's main window,
                                    // before the feature is selected in it.
                                    unEd.Show(unEdService.GetMainForm());
                                    unEd.ShowFeature(unEdService.get_Table("v_uzel").Features[feature_index].sellaTiaID);
                                }
                                else
                                    unEd.Show(unEdService.GetMainForm());
                            }

                            break;
                        }
                    case "v_nadrz":
                        {

                            break;
                        }
                    case "v_potrubi":
                        {

                            break;
                        }
                    case "v_cerpadlo":
                        {

                            break;
                        }
                }
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:ShowDialogueOfObject", ex);
            }

        }

        /// <summary>
        /// Application.OpenForms covers every open form of the process, so every long-profile
        /// window gets RefreshData, whichever code opened it.
        /// </summary>
        internal static void RefreshAllLongProfForms()
        {
            var openForms = Application.OpenForms.OfType<unEdObvebexLongProf>();
            foreach (unEdObvebexLongProf oForm in openForms)
            {
                oForm.RefreshData();
            }
        }

        /// <summary>
        /// Only v_uzel has an action: every open node form gets RefreshFeatureData with the feature
        /// name. The other table names and unknown names do nothing.
        /// </summary>
        internal static void RefreshDialogueOfObject(string table_name, string feature_name)
        {
            switch (table_name)
            {
                case "v_uzel":
                    {
                        var openForms = Application.OpenForms.OfType<sellaTiaObvebexUzel>();
                        foreach (sellaTiaObvebexUzel oForm in openForms)
                        {
                            oForm.RefreshFeatureData(feature_name);
                        }
                        break;
                    }
                case "v_nadrz":
                    {
                        break;
                    }
                case "v_potrubi":
                    {
                        break;
                    }
                case "v_cerpadlo":
                    {
                        break;
                    }
            }
        }
        
        #region geometry

        /// <summary>
        /// Planar distance; Z is ignored, so every length derived from it, including the pipe
        /// lengths set by the splitters, is a plan length. Example: (0,0) to (3,4) gives 5.
        /// </summary>
        internal static double PointToPointDistance(unEdPoint p1, unEdPoint p2)
        {
            try
            {
                return Math.Sqrt(Math.Pow(p1.X - p2.X, 2) + Math.Pow(p1.Y - p2.Y, 2));
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:PointToPointDistance", ex);
            }
            return 0;
        }
        /// <summary>
        /// A null list gives 0 here, and a list with fewer than two points gives 0 through the
        /// range overload's checks.
        /// </summary>
        internal static double LengthOfPolyline(List<unEdPoint> ListOfPoints)
        {
            try
            {
                if (ListOfPoints != null)
                    return LengthOfPolyline(ListOfPoints, 0, ListOfPoints.Count -1);
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:LengthOfPolyline", ex);
            }
            return 0;
        }
        /// <summary>
        /// Sums the planar lengths of segments start_index to end_index - 1, i.e. from vertex
        /// start_index to vertex end_index, and returns 0 when the range is empty, reversed or out
        /// of bounds. Example: (0,0),(3,4),(3,10) with 0 and 2 give 5 + 6 = 11.
        /// </summary>
        internal static double LengthOfPolyline(List<unEdPoint> ListOfPoints, int start_index, int end_index)
        {
            try
            {
                if ((ListOfPoints != null) && (ListOfPoints.Count > 1) && (start_index < end_index) && (start_index > -1) && (end_index < ListOfPoints.Count))
                {
                    double line_dist = 0.0;
                    double my_sum = 0.0;
                    for (int i = start_index; i < end_index; i++)
                    {
                        line_dist = PointToPointDistance(ListOfPoints[i], ListOfPoints[i + 1]);
                        my_sum += line_dist;
                    }
                    return my_sum;
                }
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:LengthOfPolyline", ex);
            }
            return 0;
        }
        
        /// <summary>
        /// Tests every segment of first_list against every segment of second_list and appends each
        /// hit to lst_intersect, with lst_dist holding at the same index the distance along
        /// first_list from its first vertex. Both lists are created or cleared first, so callers
        /// reuse them across calls. Hits are ordered by segment of first_list, then by segment of
        /// second_list.
        /// </summary>
        internal static void IntersectionOfTwoPolylines(
                    List<unEdPoint> first_list,
                    List<unEdPoint> second_list,
                    ref List<unEdPoint> lst_intersect,
                    ref List<double> lst_dist,
                    bool including_vertexes = true,
                    bool is_line_segment = true)
        {
            try
            {
                if (lst_intersect == null)
                    lst_intersect = new List<unEdPoint>();
                else
                    lst_intersect.Clear();

                if (lst_dist == null)
                    lst_dist = new List<double>();
                else
                    lst_dist.Clear();

                unEdPoint intersect_pt = new unEdPoint();
                // my_sum_dist is the length of the first_list segments already passed. Example:
                // first_list (0,0),(10,0),(10,10) crossed at (10,4) on its second segment gives 10
                // + 4 = 14.
                double my_sum_dist = 0.0;
                double line_dist = 0.0;

                int n1 = first_list.Count-1;
                int n2 = second_list.Count-1;

                for (int i = 0; i < n1; i++)
                {
                    for (int j = 0; j < n2; j++)
                    {
                        // With including_vertexes, a crossing exactly at a vertex of first_list is
                        // found on both adjacent segments (ua 1 on one, 0 on the next), so the
                        // same point can appear twice; GetCrossingPoints drops such repeats with
                        // IsCrossingPointInSuperposition.
                        if (IntersectionOfTwoLines(first_list[i], first_list[i + 1], second_list[j], second_list[j + 1], ref intersect_pt, including_vertexes, is_line_segment))
                        {
                            // intersect_pt is reused for every pair, so a new point is stored; its
                            // Z is whatever intersect_pt held, since the line test sets only X and
                            // Y.
                            lst_intersect.Add(new unEdPoint(intersect_pt.X, intersect_pt.Y, intersect_pt.Z));
                            line_dist = PointToPointDistance(first_list[i], intersect_pt);
                            lst_dist.Add(my_sum_dist + line_dist);
                        }
                    }

                    line_dist = PointToPointDistance(first_list[i], first_list[i + 1]);
                    my_sum_dist += line_dist;
                }
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:IntersectionOfTwoPolylines:List<unEdPoint>", ex);
            }
        }
        /// <summary>
        /// Same pairwise search with the default flags (end points count, segments rather than
        /// infinite lines), returning only the points.
        /// </summary>
        internal static List<unEdPoint> IntersectionOfTwoPolylines(List<unEdPoint> first_list, List<unEdPoint> second_list)
        {
            List<unEdPoint> lst_intersect = new List<unEdPoint>();
            try
            {
                unEdPoint intersect_pt = new unEdPoint();
                int n1 = first_list.Count-1;
                int n2 = second_list.Count-1;

                for (int i = 0; i < n1; i++)
                {
                    for (int j = 0; j < n2; j++)
                    {
                        if (IntersectionOfTwoLines(first_list[i], first_list[i + 1], second_list[j], second_list[j + 1], ref intersect_pt))
                            lst_intersect.Add(new unEdPoint(intersect_pt.X, intersect_pt.Y, intersect_pt.Z));
                    }
                }
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:IntersectionOfTwoPolylines:List<unEdPoint>", ex);
            }
            return lst_intersect;
        }
        
        /// <summary>
        /// Adapts the coordinate routine to unEdPoint input; intersect_point is changed only on a
        /// hit, and only in X and Y.
        /// </summary>
        internal static bool IntersectionOfTwoLines(unEdPoint LineA0, unEdPoint LineA1, unEdPoint LineB0, unEdPoint LineB1, ref unEdPoint intersect_point, bool including_vertexes = true, bool is_line_segment = true)
        {
            bool bRes = false;
            try
            {
                double i_x = 0;
                double i_y = 0;

                bRes = Inner_IntersectionOfTwoLines(LineA0.X, LineA0.Y, LineA1.X, LineA1.Y, LineB0.X, LineB0.Y, LineB1.X, LineB1.Y, ref i_x, ref i_y, including_vertexes, is_line_segment);
                if (bRes)
                {
                    intersect_point.X = i_x;
                    intersect_point.Y = i_y;
                }
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:IntersectionOfTwoLines:unEdPoint", ex);
            }
            return bRes;
        }
        
        /// <summary>
        /// Parametric intersection: denom is the planar cross product of the two direction vectors,
        /// and ua and ub are the positions of the crossing along the first and second segment, 0 at
        /// the start and 1 at the end. Example: (0,0)-(2,2) with (0,2)-(2,0) gives denom -8, ua =
        /// ub = 0.5 and the crossing (1,1).
        /// </summary>
        internal static bool Inner_IntersectionOfTwoLines(
                double start1x,
                double start1y,
                double end1x,
                double end1y,
                double start2x,
                double start2y,
                double end2x,
                double end2y,
                ref double intersectx,
                ref double intersecty,
                bool including_vertexes = true,
                bool is_line_segment = true)
        {
            bool bRes = false;
            try
            {
                double denom = ((end1x - start1x) * (end2y - start2y)) - ((end1y - start1y) * (end2x - start2x));
                // Parallel or collinear segments give denom 0 and return false with the outputs
                // untouched, also when collinear segments overlap.
                if (denom != 0)
                {
                    double ua = (((start1y - start2y) * (end2x - start2x)) - ((start1x - start2x) * (end2y - start2y))) / denom;
                    double ub = (((start1y - start2y) * (end1x - start1x)) - ((start1x - start2x) * (end1y - start1y))) / denom;
                    // The outputs are written before the range test, so on a miss between
                    // non-parallel lines they still hold the crossing of the infinite lines; they
                    // mean something only when true comes back.
                    intersectx = start1x + (ua * (end1x - start1x));
                    intersecty = start1y + (ua * (end1y - start1y));
                    // is_line_segment false accepts any crossing of the infinite lines; otherwise
                    // including_vertexes decides whether a ua or ub of exactly 0 or 1, a touch at
                    // an end point, counts.
                    if (!is_line_segment)
                        bRes = true;
                    else if (including_vertexes)
                    {
                        if ((ua >= 0 && ua <= 1) && (ub >= 0 && ub <= 1))
                            bRes = true;
                    }
                    else
                    {
                        if ((ua > 0 && ua < 1) && (ub > 0 && ub < 1))
                            bRes = true;
                    }
                        
                }
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:Inner_IntersectionOfTwoLines", ex);
            }
            return bRes;
        }

        /// <summary>
        /// Reads the graphic object, replaces its vertexes, optionally recomputes its extent and
        /// assigns it back to the feature. The pipe-splitting methods pass true after each new
        /// shape.
        /// </summary>
        internal static void SetValueOfGraphicObjectVertexes(List<unEdPoint> v, ref IFeature f, bool refresh_extend = false)
        {
            try
            {
                IGraphicObject go = f.GraphicObject;
                go.Vertexes = v;
                if (refresh_extend)
                    go.ExtendsRefresh();
                f.GraphicObject = go;
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:SetValueOfGraphicObjectVertexes", ex);
            }
        }
        
        /// <summary>
        /// Returns the smallest absolute segment distance from PointFrom and fills PointOn with the
        /// nearest point and AddressLength with its distance along the polyline from the first
        /// vertex. An empty list gives -1, and a single vertex also gives -1 with the ref arguments
        /// unchanged; ties keep the earlier segment. Example: (0,0),(10,0),(10,10) and point
        /// (12,4): segment 1 is nearest at 2 with foot (10,4), so AddressLength is 10 + 4 = 14.
        /// </summary>
        internal static double PointToPolylineDistance(
                        List<unEdPoint> sVertexes, 
                        unEdPoint PointFrom, 
                        ref unEdPoint PointOn, 
                        ref double AddressLength)
        {
            double dDist = -1;
            int vn = sVertexes.Count;
            if (vn > 0)
            {
                unEdPoint pC = new unEdPoint();
                unEdPoint pointOn = new unEdPoint();

                double DistCP;
                int NearestIndex = -1;

                vn--; // attention vertex vn
                for (int i = 0; i < vn; i++)
                {
                    DistCP = Math.Abs(PointToLineDistance(sVertexes[i], sVertexes[i + 1], PointFrom, ref pC));

                    // Absolute values are compared because PointToLineDistance returns a negative
                    // value when the nearest point is a segment end.
                    if ((i == 0) || dDist > DistCP)
                    {
                        dDist = DistCP;
                        pointOn.X = pC.X;
                        pointOn.Y = pC.Y;
                        // PointToLineDistance never sets Z, so this copies the Z that pC had when
                        // it was constructed.
                        pointOn.Z = pC.Z;
                        NearestIndex = i;
                    }
                }

                if (NearestIndex > -1)
                {
                    if (PointOn == null)
                        PointOn = new unEdPoint();

                    PointOn.X = pointOn.X;
                    PointOn.Y = pointOn.Y;
                    PointOn.Z = pointOn.Z;

                    DistCP = 0;

                    if (NearestIndex > 0)
                    {
                        for (int i = 0; i < NearestIndex; i++)
                        {
                            DistCP += PointToPointDistance(sVertexes[i], sVertexes[i + 1]);
                        }
                    }

                    AddressLength = DistCP + PointToPointDistance(sVertexes[NearestIndex], PointOn);
                }
            }
            return dDist;
        }

        /// <summary>
        /// Projects PP onto the segment: t = dot(PP - start, end - start) / length² places the
        /// foot, 0 at start and 1 at end. Inside 0..1 the foot goes to cp and the positive
        /// perpendicular distance is returned; outside, cp is the nearer end point and the distance
        /// to it comes back negated, so the sign tells callers which case applied. Only cp.X and
        /// cp.Y are set.
        /// </summary>
        internal static double PointToLineDistance(unEdPoint start_point, unEdPoint end_point, unEdPoint PP, ref unEdPoint cp)
        {
            double PointToLineDistance = -1000;
            double Epsilon = 0;
            double dDist = PointToPointDistance(start_point, PP);
            if (dDist > Epsilon)
            {
                dDist = PointToPointDistance(end_point, PP);
            }

            if (dDist < Epsilon)
            {
                cp.X = PP.X;
                cp.Y = PP.Y;
                return dDist;
            }

            double LineDist = PointToPointDistance(start_point, end_point);
            if (LineDist < Epsilon)
            {
                PointToLineDistance = -1 * PointToPointDistance(start_point, PP);
                cp.X = start_point.X;
                cp.Y = start_point.Y;
            }
            else
            {
                // Example on (0,0)-(10,0): PP (4,3) gives t 0.4, cp (4,0) and 3; PP (12,0) gives t
                // 1.2, cp (10,0) and -2. A zero-length segment divides 0 by 0 here, and the NaN
                // fails the range test, so the end-point branch handles it.
                dDist = ((PP.X - start_point.X) * (end_point.X - start_point.X) + (PP.Y - start_point.Y) * (end_point.Y - start_point.Y)) / (Math.Pow(LineDist, 2));
                if ((0 <= dDist) && (dDist <= 1))
                {
                    cp.X = start_point.X + dDist * (end_point.X - start_point.X);
                    cp.Y = start_point.Y + dDist * (end_point.Y - start_point.Y);
                    PointToLineDistance = PointToPointDistance(cp, PP);
                }
                else
                {
                    dDist = PointToPointDistance(end_point, PP);
                    LineDist = PointToPointDistance(start_point, PP);
                    // On equal distances the end point is chosen.
                    if (dDist > LineDist)
                    {
                        PointToLineDistance = -1 * LineDist;
                        cp.X = start_point.X;
                        cp.Y = start_point.Y;
                    }
                    else
                    {
                        PointToLineDistance = -1 * dDist;
                        cp.X = end_point.X;
                        cp.Y = end_point.Y;
                    }
                }
            }
            return PointToLineDistance;
        }
            
        internal static unEdPoint PointOnPolylineFromDistance(List<unEdPoint> list_of_points, double distance, ref int segment_index, bool IsDistanceRelativeAddressInPercents = true)
        {
            try
            {
                if (list_of_points.Count > 0 && distance >= 0)
                {
                    // Zero returns a copy of the first vertex with segment 0, even for a
                    // single-point list.
                    if (distance == 0)
                    {
                        segment_index = 0;
                        return new unEdPoint(list_of_points[0].X, list_of_points[0].Y, list_of_points[0].Z);
                    }

                    double dLength = LengthOfPolyline(list_of_points);
                    if (IsDistanceRelativeAddressInPercents)
                      distance = distance * dLength / 100.0;

                    if (dLength > 0 && dLength >= distance)
                    {
                        int segment_count = list_of_points.Count - 1;
                        if (dLength - distance < 0)
                        {
                            segment_index = segment_count - 1;
                            return new unEdPoint(list_of_points[segment_count].X, list_of_points[segment_count].Y, list_of_points[segment_count].Z);
                        }

                        // Walks the segments, subtracting each one's length from the remaining
                        // distance until PointOnLineSegmentByDistance finds the point inside the
                        // current one. Example: segment lengths 4 and 6 with distance 7: segment 0
                        // gives null, 3 remains, and the point lies 3 along segment 1, so
                        // segment_index is 1.
                        double distance_on_seg = distance;
                        unEdPoint pp = null;
                        for (int i = 0; i < segment_count; i++)
                        {
                            pp = PointOnLineSegmentByDistance(list_of_points[i], list_of_points[i + 1], distance_on_seg);
                            if (pp == null)
                                distance_on_seg -= PointToPointDistance(list_of_points[i], list_of_points[i + 1]);
                            else
                            {
                                segment_index = i;
                                return pp;
                            }
                        }
                    } 
                }
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:PointOnPolylineFromDistance", ex);
            }

            segment_index = -1;
            return null;
        }
        /// <summary>
        /// Interpolates X, Y and Z in proportion to the planar distance along the segment;
        /// distances of exactly 0 and the full length return copies of the end points. Returns null
        /// for a zero-length segment or a distance outside 0..length, which the caller reads as "go
        /// on to the next segment". Example: (0,0,0) to (3,4,10) at 2.5: ratios 0.6, 0.8 and 2 give
        /// (1.5, 2, 5).
        /// </summary>
        private static unEdPoint PointOnLineSegmentByDistance(unEdPoint start_point, unEdPoint end_point, double distance)
        {
            try
            {
                // incoming segment 
                double dLength = PointToPointDistance(start_point, end_point);
                if (dLength > 0 && distance >= 0 && dLength >= distance)
                {
                    if (distance == 0)
                        return new unEdPoint(start_point.X, start_point.Y, start_point.Z);
                    if (distance == dLength)
                        return new unEdPoint(end_point.X, end_point.Y, end_point.Z);

                    // delta X, Y, Z a jejich pomery
                    double delta_x = end_point.X - start_point.X;
                    double delta_y = end_point.Y - start_point.Y;
                    double delta_z = end_point.Z - start_point.Z;

                    double pomer_x = delta_x / dLength;
                    double pomer_y = delta_y / dLength;
                    double pomer_z = delta_z / dLength;

                    return new unEdPoint(start_point.X + (pomer_x * distance), start_point.Y + (pomer_y * distance), start_point.Z + (pomer_z * distance));
                }            
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:PointOnLineSegmentByDistance", ex);
            }
            return null;
        }
               
        /// <summary>
        /// Even-odd ray test toward +X: each edge that straddles pt.Y and lies right of pt flips
        /// the result. A closing vertex equal to the first is dropped so that edge is not counted
        /// twice; null input or fewer than three points give false. Example: square
        /// (0,0),(10,0),(10,10),(0,10) with (5,5): only the edge at x 10 flips, so the point is
        /// inside.
        /// </summary>
        internal static bool PointInPolygon(List<unEdPoint> pol, unEdPoint pt, bool including_borders = false)
        {
            bool result = false;
            if (pt != null && pol != null && pol.Count > 2)
            {
                int n = pol.Count;
                if (pol[0].X == pol[pol.Count - 1].X && pol[0].Y == pol[pol.Count - 1].Y)
                    n = pol.Count - 1;
                int j = n - 1;
                for (int i = 0; i < n; i++)
                {
                    // Horizontal edges are skipped; they never straddle pt.Y and would divide by
                    // zero below.
                    if (pol[j].Y - (pol[i].Y) != 0)
                    {
                        // The half-open test, lower end included and upper end excluded, counts a
                        // vertex lying on the ray once and not twice.
                        if ((pol[i].Y <= pt.Y && pt.Y < pol[j].Y) || (pol[j].Y <= pt.Y && pt.Y < pol[i].Y))
                        {
                            if (pt.X < ((pol[j].X - (pol[i].X)) * (pt.Y - (pol[i].Y)) / (pol[j].Y - pol[i].Y) + pol[i].X))
                                result = !result;
                        }
                    }
                    j = i;
                }
                
                // Points on the border can fall either way in the ray test, so with
                // including_borders an outside result is rechecked against the edges with a 0.01
                // tolerance.
                if (!result & including_borders)
                    result = IsPointOnPolyline(pol, pt); 
            }
            return result;
        }
        /// <summary>
        /// True when pt lies within 0.01 of any segment, or of the closing edge from the last
        /// vertex back to the first unless those two are already within 0.01 of each other. The
        /// window -0.01..0.01 accepts both the positive perpendicular distance and the negated
        /// end-point distance from PointToLineDistance. An empty list throws at pol[0].
        /// </summary>
        internal static bool IsPointOnPolyline(List<unEdPoint> pol, unEdPoint pt)
        {
            bool result = false;
            int n = pol.Count;
            double dist = 0, epsilond = -0.01, epsilonu = 0.01;
            double dist1 = PointToPointDistance(pol[0], pol[n - 1]);
            bool is_point = false;
            if (epsilond <= dist1 && dist1 <= epsilonu) 
                is_point = true;
            unEdPoint pF = new unEdPoint();
            n = pol.Count-1;
            for (int i = 0; i < n; i++)
            {
                dist = PointToLineDistance(pol[i], pol[i + 1], pt, ref pF);
                if (epsilond <= dist && dist <= epsilonu)
                {
                    result = true;
                    break;
                }
            }

            if (!result && !is_point)
            {
                n = pol.Count - 1;
                dist = PointToLineDistance(pol[0], pol[n], pt, ref pF);
                if (epsilond <= dist && dist <= epsilonu)
                    result = true;
            }
      
            return result;
        }

        /// <summary>
        /// True when some vertex has a non-zero Z and, when start_z or end_z is given, the first
        /// and last Z lie within 0.01 of them; NaN skips that check. All-zero Z counts as flat, and
        /// fewer than two points give false. Example: Z values 0, 251.2, 250 with start_z 251.2
        /// give false because the first Z is 0.
        /// </summary>
        internal static bool IsPolyline3D(List<unEdPoint> pol, double start_z = double.NaN, double end_z = double.NaN)
        {
            bool bRes = false;
            if (pol != null && pol.Count > 1)
            {
                int nc = pol.Count;
                for (int i = 0; i < nc; i++)
                {
                    if (pol[i].Z != 0)
                    {
                        bRes = true;
                        break;
                    }
                }
                if (bRes)
                {
                    if (!double.IsNaN(start_z) && Math.Abs(pol[0].Z - start_z) > 0.01)
                        return false;

                    if (!double.IsNaN(end_z) && Math.Abs(pol[nc-1].Z - end_z) > 0.01)
                        return false;
                }
            }
            
            return bRes;
        }
        /// <summary>
        /// Finds the first segment within 0.01 of pt and sets pt.Z by linear interpolation over it,
        /// using the planar distance from the segment start. Example: (0,0,100) to (10,0,90) with
        /// pt at (4,0) gives 100 + 4 × (-10 / 10) = 96. When no segment is that close, pt.Z stays
        /// as it was.
        /// </summary>
        internal static void UpdateIntersectionPointElevationOn3DPolyline(List<unEdPoint> pol, ref unEdPoint pt)
        {
            unEdPoint pF = new unEdPoint();
            double dist = 0;
            double epsilond = -0.01, epsilonu = 0.01;
            int nc = pol.Count - 1;
            for (int i = 0; i < nc; i++)
            {
                dist = PointToLineDistance(pol[i], pol[i + 1], pt, ref pF);
                if (epsilond <= dist && dist <= epsilonu)
                {
                    dist = PointToPointDistance(pol[i], pol[i + 1]);
                    // The tolerance variables are reused for the Z difference and the distance
                    // from the start; the loop breaks straight after, so the tolerances are not
                    // needed again.
                    epsilond = pol[i+1].Z - pol[i].Z;
                    epsilonu = PointToPointDistance(pol[i], pt);
                    pt.Z = pol[i].Z + (epsilonu * (epsilond / dist));
                    break;
                }
            }
        }

        /// <summary>
        /// Value at dx on the line through (x1,y1) and (x2,y2), extrapolating outside the interval.
        /// Example: (0,10) and (10,20) at 5 give 15. Equal x values give the average of y1 and y2.
        /// </summary>
        internal static double LinearInterpolation(double x1, double y1, double x2, double y2, double dx)
        {
            if ((x2 - x1) != 0)
            {
                double a = (y2 - y1) / (x2 - x1);
                return (a * (dx - x1) + y1);
            }
            else
                return (y1 + y2) / 2;
        }
        #endregion

        internal static void DataGridViewCopyData(DataGridView DataGrid)
        {
            // Copies the grid's selected cells as text. GetClipboardContent returns null when
            // nothing is selected, and then nothing is copied.
            DataObject content = DataGrid.GetClipboardContent();
            if (content == null) { return; }
            Clipboard.SetText(content.GetText());
        }
        /// <summary>
        /// Empties a drop-down list bound to a table. Under Mono one SelectedIndex = -1, as a
        /// SelectedValue that is not listed, moves the list to its first row; a second one empties it.
        /// An empty list stays empty when it is given a value that is not listed.
        /// </summary>
        internal static void ClearComboBox(ComboBox box)
        {
            box.SelectedIndex = -1;
            box.SelectedIndex = -1;
        }
        /// <summary>
        /// Returns the attribute's text, or an empty string when the node is null, has no
        /// attributes or lacks the attribute. On a non-element node Attributes is null, the Count
        /// access throws into the catch and the empty string comes back as well.
        /// </summary>
        internal static string GetElementAttributeValue(XmlNode root, string strAttributeName)
        {
            try
            {
                if (root != null)
                {
                    if (root.Attributes.Count > 0)
                    {
                        XmlNode attr = root.Attributes.GetNamedItem(strAttributeName);
                        if (attr != null)
                            return attr.InnerText;
                        else
                        {
                            XmlAttribute attr1 = root.Attributes[strAttributeName];
                            if (attr1 != null)
                                return attr1.Value;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:GetElementAttributeValue", ex);
            }
            return string.Empty;
        }

        /// <summary>
        /// Splits usek at interior vertexes that carry a node, one cut per pass, until two vertexes
        /// remain or no cut point is found. Each pass cuts off the part up to the cut vertex as a
        /// new pipe running from the upstream node to the cut node, while usek keeps the rest and
        /// now starts at that node, so the next pass works on the shorter usek. With
        /// boolCreateNewInVertex a vertex without a node gets a new one there. ListOfNodes is only
        /// searched, never extended.
        /// </summary>
        internal static void CutSelectedPipeByExistingNodesInVertexes(ref IFeature usek, ref List<IFeature> ListOfNodes, ref IFeatureTable sTableUsek, bool boolCreateNewInVertex)
        {
            try
            {
                while (usek.GraphicObject.Vertexes.Count > 2)
                {                    
                    // Read again on each pass, because after a cut usek's upstream node is the cut
                    // node.
                    IFeature sNodeUpstream = sellaTiaObvebexAttributes.GetPipeUpstreamNode(usek);
                    IFeature sNewNodeInVertex = null;

                    // A snapshot, so building the two pieces below is not affected when usek's
                    // vertexes are replaced.
                    List<unEdPoint> ListOfPoints = GetHardCopyOfListOfVertexes(usek.GraphicObject.Vertexes);
                    unEdPoint point_in_list = null;

                    int n1 = ListOfPoints.Count - 1;  // attention vertexes last count
                    int n2 = ListOfNodes.Count;
                    int index_in_list = -1;

                    double dDist = 0;
                    double dDist1 = 0;

                    // A node counts as sitting on a vertex when its first vertex lies closer than
                    // this in plan.
                    double RV = 0.01;
                    double zVstup = 0;
                    double zVystup = 0;
                    double dDist2 = 0;
                    double iT = 0;


                    bool bCreatesNewInVertex = false;

                    // Only interior vertexes are tested; the two ends already belong to the pipe's
                    // end nodes.
                    for (int i = 1; i < n1; i++)
                    {
                        //find node in tolerance
                        bCreatesNewInVertex = false;
                        for (int j = 0; j < n2; j++)
                        {
                            point_in_list = ListOfNodes[j].GraphicObject.Vertexes[0];
                            dDist = PointToPointDistance(ListOfPoints[i], point_in_list);
                            if (dDist < RV)
                            {
                                index_in_list = i;
                                sNewNodeInVertex = ListOfNodes[j];
                                break;
                            }
                        }

                        // In creation mode the first interior vertex always decides the pass: an
                        // existing node there is used, otherwise a node is created there, so cuts
                        // move vertex by vertex from the upstream end. Without creation, the first
                        // interior vertex that has a node is used and vertexes without one stay
                        // inside the pipe.
                        if (boolCreateNewInVertex)
                        {
                            if (sNewNodeInVertex != null)
                                break;
                            else
                            {
                                // create node
                                point_in_list = ListOfPoints[i];
                                List<unEdPoint> lstPts = new List<unEdPoint>();
                                lstPts.Add(point_in_list);
                                
                                IGraphicObject go = objFactory.GetNewGraphicObject(enumGraphicObjectType.POINT, lstPts);
                                IFeature oF = objFactory.GetNewFeature(go);
                                
                                unEdService.get_Table("v_uzel").FeatureAdd(ref oF);
                                if (oF != null)
                                {
                                    // copy attributes of the upstream node
                                    oF.Copy(sNodeUpstream);

                                    // The new node starts as a copy of the upstream node. A vertex
                                    // with a Z gives it that height and a terrain 2 above it;
                                    // without Z both get int.MaxValue, the value this code treats
                                    // as "not set".
                                    if (point_in_list.Z != 0)
                                    {
                                        sellaTiaObvebexAttributes.SetNodeElevation(ref oF, point_in_list.Z);
                                        sellaTiaObvebexAttributes.SetNodeTerrain(ref oF, point_in_list.Z + 2);
                                    }
                                    else
                                    {
                                        sellaTiaObvebexAttributes.SetNodeElevation(ref oF, int.MaxValue);
                                        sellaTiaObvebexAttributes.SetNodeTerrain(ref oF, int.MaxValue);
                                    }
                                    
                                    // Geometry is assigned after Copy, so the node ends at the
                                    // vertex whatever Copy carried over.
                                    SetValueOfGraphicObjectVertexes(lstPts, ref oF, true);

                                    sNewNodeInVertex = oF;
                                    index_in_list = i;
                                    bCreatesNewInVertex = true;
                                    break;
                                }
                                else
                                    break;
                            }
                        }
                        else if (sNewNodeInVertex != null)
                            break;
                    }


                    // No node was found or created, so usek keeps its remaining vertexes and the
                    // method ends.
                    if (sNewNodeInVertex == null)
                        break;

                    if (sNewNodeInVertex != null && index_in_list > -1)
                    {
                        // The cut vertex goes into both lists so the two pieces meet there.
                        // Example: vertexes 0..4 cut at 2 give 0,1,2 and 2,3,4.
                        List<unEdPoint> lst1 = new List<unEdPoint>();
                        List<unEdPoint> lst2 = new List<unEdPoint>();
                        n1 = ListOfPoints.Count;
                        for (int i = 0; i < n1; i++)
                        {
                            if (i< index_in_list)
                                lst1.Add(ListOfPoints[i]);
                            else if (i == index_in_list)
                            {
                                lst1.Add(ListOfPoints[i]);
                                lst2.Add(ListOfPoints[i]);
                            }
                            else
                                lst2.Add(ListOfPoints[i]);
                        }

                        IGraphicObject goA = objFactory.GetNewGraphicObject(enumGraphicObjectType.UsekObjekt, lst1);
                        IFeature oF1 = objFactory.GetNewFeature(goA);

                        sTableUsek.FeatureAdd(ref oF1);  // add new feature

                        if (oF1 != null)
                        {
                            // Copy comes first, so the connections and geometry set after it are
                            // the ones kept on the new piece.
                            oF1.Copy(usek);

                            oF1.FromConnection = objFactory.GetNewFeatureConnection("v_uzel", sNodeUpstream.sellaTiaID);
                            oF1.ToConnection = objFactory.GetNewFeatureConnection("v_uzel", sNewNodeInVertex.sellaTiaID);
                            SetValueOfGraphicObjectVertexes(lst1, ref oF1, true);

                            // usek keeps its downstream end and now starts at the cut node.
                            usek.FromConnection = objFactory.GetNewFeatureConnection("v_uzel", sNewNodeInVertex.sellaTiaID);
                            SetValueOfGraphicObjectVertexes(lst2, ref usek, true);

                            // Both pieces get their plan length from the new vertex lists.
                            dDist2 = LengthOfPolyline(lst1);
                            sellaTiaObvebexAttributes.SetPipeLength(ref oF1, dDist2);

                            dDist = LengthOfPolyline(lst2);
                            sellaTiaObvebexAttributes.SetPipeLength(ref usek, dDist);
                            
                            // Only for a node created in this pass: its height and terrain are
                            // interpolated between the upstream node and usek's downstream node,
                            // along the total length of the two pieces. Example: ends
                            // at 100 and 90, total 20, first piece 5 gives a slope of 0.5 and
                            // 97.5. An unset end height counts as 0. A zero total length gives
                            // Infinity or NaN.
                            if (bCreatesNewInVertex)
                            {
                                zVstup = sellaTiaObvebexAttributes.GetNodeElevation(sellaTiaObvebexAttributes.GetPipeUpstreamNode(oF1));
                                if (zVstup == int.MaxValue) { zVstup = 0; }
                                zVystup = sellaTiaObvebexAttributes.GetNodeElevation(sellaTiaObvebexAttributes.GetPipeDownstreamNode(usek));
                                if (zVystup == int.MaxValue) { zVystup = 0; }

                                dDist2 = sellaTiaObvebexAttributes.GetPipeLength(oF1);
                                dDist2 += sellaTiaObvebexAttributes.GetPipeLength(usek);

                                iT = (zVstup - zVystup) / dDist2;
                                
                                dDist2 = sellaTiaObvebexAttributes.GetPipeLength(oF1);
                                dDist = zVstup - (dDist2 * iT);

                                dDist1 = sellaTiaObvebexAttributes.GetNodeElevation(sNewNodeInVertex);
                                // Elevation is written only when the node has none (int.MaxValue
                                // or 0), so a height taken from the vertex Z is kept; terrain
                                // below is always overwritten by the interpolation, replacing the
                                // Z + 2 value.
                                if (dDist1 == int.MaxValue || dDist1 == 0)
                                    sellaTiaObvebexAttributes.SetNodeElevation(ref sNewNodeInVertex, dDist);

                                zVstup = sellaTiaObvebexAttributes.GetNodeTerrain(sellaTiaObvebexAttributes.GetPipeUpstreamNode(oF1));
                                if (zVstup == int.MaxValue) { zVstup = 0; }
                                zVystup = sellaTiaObvebexAttributes.GetNodeTerrain(sellaTiaObvebexAttributes.GetPipeDownstreamNode(usek));
                                if (zVystup == int.MaxValue) { zVystup = 0; }

                                dDist2 = sellaTiaObvebexAttributes.GetPipeLength(oF1);
                                dDist2 += sellaTiaObvebexAttributes.GetPipeLength(usek);

                                iT = (zVstup - zVystup) / dDist2;

                                dDist2 = sellaTiaObvebexAttributes.GetPipeLength(oF1);
                                dDist = zVstup - (dDist2 * iT);

                                sellaTiaObvebexAttributes.SetNodeTerrain(ref sNewNodeInVertex, dDist);
                            }                                
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:CutSelectedPipeByExistingNodesInVertexes", ex);
            }
        }
        /// <summary>
        /// Adds a node of node_sub_type at distance along usek, counted from the start or, with
        /// is_from_start false, from the end, and splits usek there. usek becomes the upstream
        /// piece with "A" appended to its id, and a new pipe whose id is the old id plus "B" takes
        /// the downstream piece. Nothing happens when distance is not shorter than the plan length.
        /// </summary>
        internal static void InsertNodeIntoSelectedPipeInDistance(ref IFeature usek, ref IFeatureTable sTableUsek, int node_sub_type, double distance, bool is_from_start)
        {
            try
            {
                double dLenthUsek = LengthOfPolyline(usek.GraphicObject.Vertexes);
                if (dLenthUsek > distance)
                {
                    if (!is_from_start)
                        distance = dLenthUsek - distance;

                    int index_before = -1;
                    // Absolute distance, not a percentage; index_before receives the segment that
                    // holds the new point.
                    unEdPoint pNew = PointOnPolylineFromDistance(usek.GraphicObject.Vertexes, distance, ref index_before, false);
                    if(pNew != null)
                    {
                        List<unEdPoint> lPts = new List<unEdPoint>();
                        lPts.Add(pNew);                    

                        IGraphicObject go = objFactory.GetNewGraphicObject(enumGraphicObjectType.POINT, lPts);
                        IFeature sNodeNew = objFactory.GetNewFeature(go);

                        unEdService.get_Table("v_uzel").FeatureAdd(ref sNodeNew);
                        if (sNodeNew != null)
                        {
                            sNodeNew.SubType = node_sub_type;
                                                        
                            // proportional slope of existing pipe
                            double dT = sellaTiaObvebexAttributes.GetNodeTerrain(sellaTiaObvebexAttributes.GetPipeUpstreamNode(usek));
                            if (dT == int.MaxValue) { dT = 0; };

                            double dH = sellaTiaObvebexAttributes.GetNodeTerrain(sellaTiaObvebexAttributes.GetPipeDownstreamNode(usek));
                            if (dH == int.MaxValue) { dH = 0; };

                            // Terrain
                            double dSlope = (dT - dH) / dLenthUsek;
                            sellaTiaObvebexAttributes.SetNodeTerrain(ref sNodeNew, dT - (distance * dSlope));

                            // Elevation
                            dT = sellaTiaObvebexAttributes.GetNodeElevation(sellaTiaObvebexAttributes.GetPipeUpstreamNode(usek));
                            if (dT == int.MaxValue) { dT = 0; };

                            dH = sellaTiaObvebexAttributes.GetNodeElevation(sellaTiaObvebexAttributes.GetPipeDownstreamNode(usek));
                            if (dH == int.MaxValue) { dH = 0; };

                            dSlope = (dT - dH) / dLenthUsek;
                            sellaTiaObvebexAttributes.SetNodeElevation(ref sNodeNew, dT - (distance * dSlope));
                                                        

                            List<unEdPoint> lstA = new List<unEdPoint>();
                            List<unEdPoint> lstB = new List<unEdPoint>();

                            int nc = usek.GraphicObject.Vertexes.Count;
                            // Vertexes up to the segment start go to A, the new point closes A and
                            // opens B, and the remaining vertexes go to B. Example: vertexes 0..3
                            // with the point P in segment 1 give A = 0,1,P and B = P,2,3.
                            for (int i = 0; i < nc; i++)
                            {
                                if (i < index_before)
                                    lstA.Add(usek.GraphicObject.Vertexes[i]);
                                else if (i == index_before)      // it is this vertex
                                {
                                    lstA.Add(usek.GraphicObject.Vertexes[i]);
                                    lstA.Add(pNew);
                                    lstB.Add(pNew);
                                }
                                else
                                    lstB.Add(usek.GraphicObject.Vertexes[i]);
                            }

                            IGraphicObject goA = objFactory.GetNewGraphicObject(enumGraphicObjectType.UsekObjekt, lstB);
                            IFeature oF1 = objFactory.GetNewFeature(goA,0, string.Format("{0}B", usek.sellaTiaID));
                            
                            sTableUsek.FeatureAdd(ref oF1);  // add new feature
                            if (oF1 != null)
                            {
                                oF1.Copy(usek);

                                oF1.FromConnection = objFactory.GetNewFeatureConnection("v_uzel", sNodeNew.sellaTiaID);
                                // The old downstream node is read from usek before its
                                // ToConnection is moved to the new node; in the other order the B
                                // piece would connect to the new node at both ends.
                                oF1.ToConnection = objFactory.GetNewFeatureConnection("v_uzel", sellaTiaObvebexAttributes.GetPipeDownstreamNode(usek).sellaTiaID);

                                SetValueOfGraphicObjectVertexes(lstB, ref oF1, true);

                                // The B id was built from the old id above, so renaming now gives
                                // the pair <id>A and <id>B.
                                usek.sellaTiaID = string.Format("{0}A", usek.sellaTiaID);
                                usek.ToConnection = objFactory.GetNewFeatureConnection("v_uzel", sNodeNew.sellaTiaID);

                                SetValueOfGraphicObjectVertexes(lstA, ref usek, true);

                                dLenthUsek = LengthOfPolyline(lstA);
                                sellaTiaObvebexAttributes.SetPipeLength(ref usek, dLenthUsek);

                                dLenthUsek = LengthOfPolyline(lstB);
                                sellaTiaObvebexAttributes.SetPipeLength(ref oF1, dLenthUsek);

                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:InsertNodeIntoSelectedPipeInDistance", ex);
            }
        }

        /// <summary>
        /// Stops host redrawing while the rename dialog is open and redraws once afterwards.
        /// list_of_old_names is replaced only when the dialog ends with OK; otherwise the caller's
        /// list is left as it was.
        /// </summary>
        internal static void RenameListOfFeatures(Form parent_form, ref List<IFeature> lstFeatures, ref List<string> list_of_old_names)
        {
            // set to ignore redrawing
            unEdService.GlobalStopRedrawing = true;

            unedRename dlg = new unedRename();
            dlg.Name = "unedRename";
            dlg.ListofFeaturesToRename = lstFeatures;
            if (dlg.ShowDialog(parent_form) == System.Windows.Forms.DialogResult.OK)
                list_of_old_names = dlg.ListofOldNames;

            dlg.Close();
            dlg.Dispose();

            unEdService.GlobalStopRedrawing = false;
            unEdService.Redraw();
        }

        /// <summary>
        /// Rebuilds the shared ListOfCrossingPoints in three stages: water lines against water
        /// lines, water against sewer, then each water table against every table listed in
        /// krizeni_soubeh. The list is cleared rather than replaced and stays null until some stage
        /// finds a crossing. The finally block ends the progress bar and clears the status even
        /// after an error.
        /// </summary>
        internal static void RunCrossingComputation()
        {
            try
            {
                unEdService.StatusValue(UpdateLanguageOfTextItem("status_calculating_crossings"));
                unEdService.StartProgress();

                if(ListOfCrossingPoints != null)
                    ListOfCrossingPoints.Clear();

                // crossing of two Water networks
                CrossingComputation_Water_Water();

                // crossing of Water and Sewer networks
                CrossingComputation_Water_Sewer();

                // crossing definition
                List<structCrossingSideRun> aSD = GetCrossingSideRunDefinition();
                // The water-water and water-sewer results are already stored when this check
                // fails, so the warning leaves them in place.
                if (aSD != null && aSD.Count > 0)
                {
                    List<IFeature> ListOfSystemLineFeatures = null;
                    List<structCrossingPoint> ListOfCrossingPointsOfTable = null;

                    // Water network
                    List<string> ListOfTableNames = sellaTiaObvebexFindSelect.GetListOfLineSystemFeatureTableNames("voda");
                    int nt = ListOfTableNames.Count;
                    int nc = 0;
                    int pp = 0;
                    int ic = 0;
                    for (int i = 0; i < nt; i++)
                    {
                        ListOfSystemLineFeatures = unEdService.get_Table(ListOfTableNames[i]).SelectFeatures("ENABLED=True");
                        if (ListOfSystemLineFeatures != null && ListOfSystemLineFeatures.Count > 0)
                        {
                            // ic counts water tables that have enabled lines, not crossings; it
                            // decides between a redraw and the warning that no water pipes are
                            // defined.
                            ic++;
                            nc = aSD.Count;
                            pp = 0;
                            unEdService.ProgressValue(pp);
                            for (int j = 0; j < nc; j++)
                            {
                                // Progress restarts at 0 for every table; with 3 definitions the
                                // values are 0, 25 and 50.
                                pp = (100 * j) / (nc + 1);
                                unEdService.ProgressValue(pp);

                                ListOfCrossingPointsOfTable = GetCrossingPoints(ref ListOfSystemLineFeatures, aSD[j]);
                                if (ListOfCrossingPointsOfTable != null && ListOfCrossingPointsOfTable.Count > 0)
                                {
                                    if (ListOfCrossingPoints == null)
                                        ListOfCrossingPoints = new List<structCrossingPoint>();
                                    ListOfCrossingPoints.AddRange(ListOfCrossingPointsOfTable);
                                }
                            }
                        }
                    }

                    if (ic > 0)
                        unEdService.Redraw();
                    else
                        MessageBox.Show(UpdateLanguageOfTextItem("prompt_water_supply_pipes_not_defined"), UpdateLanguageOfTextItem("prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                }
                else
                    MessageBox.Show(UpdateLanguageOfTextItem("prompt_utilities_not_defined"), UpdateLanguageOfTextItem("prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:RunCrossingComputation", ex);
            }
            finally
            {
                unEdService.EndProgress();
                unEdService.ClearStatus();
            }
        }

        /// <summary>
        /// Runs every ordered pair of water tables, a table with itself included, so a crossing
        /// between lines A and B is stored twice: once with A as the network line and B as the
        /// crossed line, and once the other way round. GetIndexesOfCrossingPointsOnLine can
        /// therefore find it from either line.
        /// </summary>
        internal static void CrossingComputation_Water_Water()
        {
            try
            {
                List<IFeature> ListOfWaterLines_FirstSet = null;
                List<IFeature> ListOfWaterLines_SecondSet = null;

                // Water network
                List<string> ListOfTableNames = sellaTiaObvebexFindSelect.GetListOfLineSystemFeatureTableNames("voda");
                int nt1 = ListOfTableNames.Count;
                int nt2 = ListOfTableNames.Count;  // initializes both
                for (int i = 0; i < nt1; i++)
                {
                    ListOfWaterLines_FirstSet = unEdService.get_Table(ListOfTableNames[i]).SelectFeatures("ENABLED=True");
                    if (ListOfWaterLines_FirstSet != null && ListOfWaterLines_FirstSet.Count > 0)
                    {
                        for (int j = 0; j < nt2; j++)
                        {
                            ListOfWaterLines_SecondSet = unEdService.get_Table(ListOfTableNames[j]).SelectFeatures("ENABLED=True");
                            if (ListOfWaterLines_SecondSet != null && ListOfWaterLines_SecondSet.Count > 0)
                            {
                                List<structCrossingPoint> ListOfCrossingPointsOfTable = GetCrossingPointsOfWaters(ref ListOfWaterLines_FirstSet, ref ListOfWaterLines_SecondSet);
                                if (ListOfCrossingPointsOfTable != null && ListOfCrossingPointsOfTable.Count > 0)
                                {
                                    if (ListOfCrossingPoints == null)
                                        ListOfCrossingPoints = new List<structCrossingPoint>();
                                    ListOfCrossingPoints.AddRange(ListOfCrossingPointsOfTable);
                                }
                            }
                        }
                    }
                }
                
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:CrossingComputation_Water_Water", ex);
            }
        }
        /// <summary>
        /// Pairs every water table with every sewer table; water lines are the network lines and
        /// sewer lines the crossed ones, so each crossing is stored once.
        /// </summary>
        internal static void CrossingComputation_Water_Sewer()
        {
            try
            {
                List<IFeature> ListOfSewerLines = null;
                List<IFeature> ListOfWaterLines = null;

                // Water network
                List<string> aTableNamesOfWater = sellaTiaObvebexFindSelect.GetListOfLineSystemFeatureTableNames("voda");
                // Sewer network
                List<string> aTableNamesOfSewer = sellaTiaObvebexFindSelect.GetListOfLineSystemFeatureTableNames("kanal");

                int nt1 = aTableNamesOfWater.Count;
                int nt2 = aTableNamesOfSewer.Count;
                for (int i = 0; i < nt1; i++)
                {
                    ListOfWaterLines = unEdService.get_Table(aTableNamesOfWater[i]).SelectFeatures("ENABLED=True");
                    if (ListOfWaterLines != null && ListOfWaterLines.Count > 0)
                    {
                        for (int j = 0; j < nt2; j++)
                        {
                            ListOfSewerLines = unEdService.get_Table(aTableNamesOfSewer[j]).SelectFeatures("ENABLED=True");
                            if (ListOfSewerLines != null && ListOfSewerLines.Count > 0)
                            {
                                List<structCrossingPoint> ListOfCrossingPointsOfTable = GetCrossingPointsOfSewer(ref ListOfWaterLines, ref ListOfSewerLines);
                                if (ListOfCrossingPointsOfTable != null && ListOfCrossingPointsOfTable.Count > 0)
                                {
                                    if (ListOfCrossingPoints == null)
                                        ListOfCrossingPoints = new List<structCrossingPoint>();
                                    ListOfCrossingPoints.AddRange(ListOfCrossingPointsOfTable);
                                }
                            }
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:CrossingComputation_Water_Sewer", ex);
            }
        }
        /// <summary>
        /// Reads the rows of krizeni_soubeh that have a vrstva. Non-null numeric columns are
        /// unboxed as double, so they must hold double values; any other type throws and the catch
        /// returns null for the whole definition list. Null also comes back when no row has a
        /// vrstva.
        /// </summary>
        private static List<structCrossingSideRun> GetCrossingSideRunDefinition()
        {
            try
            {
                DataRow[] oDRs = unEdService.get_Table("krizeni_soubeh").DataTable.Select("not vrstva is null");
                if (oDRs != null && oDRs.Length > 0)
                {                    
                    List<structCrossingSideRun> oL = new List<structCrossingSideRun>();
                    int nc = oDRs.Length;
                    structCrossingSideRun oSD;
                    for (int i = 0; i < nc; i++)
                    {
                        oSD = new structCrossingSideRun();                        
                        oSD.vrstva = oDRs[i]["vrstva"].ToString();
                        oSD.druh_siti = oDRs[i]["druh_siti"].ToString();
                        if (oDRs[i]["krizeni"].GetType() != typeof(System.DBNull))
                            oSD.krizeni = (float)((double)oDRs[i]["krizeni"]);
                        if (oDRs[i]["soubeh"].GetType() != typeof(System.DBNull))
                            oSD.soubeh = (float)((double)oDRs[i]["soubeh"]);
                        if (oDRs[i]["hloubka"].GetType() != typeof(System.DBNull))
                            oSD.hloubka = (float)((double)oDRs[i]["hloubka"]);
                        if (oDRs[i]["prumer"].GetType() != typeof(System.DBNull))
                            oSD.prumer = (float)((double)oDRs[i]["prumer"]);
                        oL.Add(oSD);
                    }

                    return oL;
                }
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:GetCrossingSideRunDefinition", ex);
            }
            return null;
        }
        /// <summary>
        /// Intersects each network line with each line of the table named in crossing_table.vrstva
        /// and returns the crossings, or null when that table is not loaded, has no lines or
        /// nothing crosses. A table with no data source contributes all its features, otherwise
        /// only enabled ones. End points count as crossings here, and a point within 0.001 of one
        /// already found in this call is dropped.
        /// </summary>
        private static List<structCrossingPoint> GetCrossingPoints(ref List<IFeature> ListOfSystemLineFeatures, unEdObvebexMain.structCrossingSideRun crossing_table)
        {
            try
            {
                if (unEdService.Tables.ContainsKey(crossing_table.vrstva))
                {
                    List<IFeature> ListOfModelLines = null;
                    if (unEdService.get_Table(crossing_table.vrstva).DataSourceType == enumDataSourceType.dstNone)
                        ListOfModelLines = unEdService.get_Table(crossing_table.vrstva).Features;
                    else
                        ListOfModelLines = unEdService.get_Table(crossing_table.vrstva).SelectFeatures("ENABLED=True");
                    if (ListOfModelLines != null && ListOfModelLines.Count > 0)
                    {
                        List<structCrossingPoint> ListOfCrossingPoints = null;

                        int nc1 = ListOfSystemLineFeatures.Count;
                        int nc2 = ListOfModelLines.Count;
                        int na = 0;
                        List<unEdPoint> aVs1 = null;
                        List<unEdPoint> aVs2 = null;
                        List<unEdPoint> aCPs = null;
                        List<double> aD = null;
                        double db1, db2, db3;

                        unEdPoint oPoUp = null;

                        for (int i = 0; i < nc1; i++)
                        {
                            aVs1 = ListOfSystemLineFeatures[i].GraphicObject.Vertexes;
                            for (int j = 0; j < nc2; j++)
                            {
                                aVs2 = ListOfModelLines[j].GraphicObject.Vertexes;

                                IntersectionOfTwoPolylines(aVs1, aVs2, ref aCPs, ref aD);

                                //test if there exists crossing points
                                if (aCPs != null && aCPs.Count > 0)
                                {
                                    if (ListOfCrossingPoints == null)
                                        ListOfCrossingPoints = new List<structCrossingPoint>();

                                    na = aCPs.Count;
                                    for (int k = 0; k < na; k++)
                                    {
                                        structCrossingPoint oCP = new structCrossingPoint();

                                        // crossean point on intersecting model line
                                        oCP.table = crossing_table.vrstva;
                                        oCP.uned_id = ListOfModelLines[j].sellaTiaID;
                                        oCP.point = new unEdPoint(aCPs[k].X, aCPs[k].Y, aCPs[k].Z);
                                        // The height is based on the terrain at the network line's
                                        // end nodes; without both values Z stays as the
                                        // intersection left it.
                                        db1 = sellaTiaObvebexAttributes.GetNodeTerrain(sellaTiaObvebexAttributes.GetPipeUpstreamNode(ListOfSystemLineFeatures[i]));
                                        if (db1 != int.MaxValue)
                                        {
                                            db2 = sellaTiaObvebexAttributes.GetNodeTerrain(sellaTiaObvebexAttributes.GetPipeDownstreamNode(ListOfSystemLineFeatures[i]));
                                            if (db2 != int.MaxValue)
                                            {
                                                // If the line's own Z values match the terrain at
                                                // both ends within 0.01, Z is interpolated on its
                                                // vertexes and hloubka is not subtracted.
                                                if (IsPolyline3D(aVs1, db1, db2))
                                                { 
                                                    oPoUp = aCPs[k];
                                                    UpdateIntersectionPointElevationOn3DPolyline(aVs1, ref oPoUp);
                                                    oCP.point.Z = oPoUp.Z;
                                                }
                                                else 
                                                { 
                                                    db3 = LengthOfPolyline(aVs1);
                                                    if (db3 != int.MaxValue && db3 != 0)
                                                    {
                                                        // Otherwise terrain falls linearly along the line
                                                        // and hloubka is subtracted. Example: terrain 250
                                                        // and 248, length 100, aD 25 and hloubka 1.2 give
                                                        // 250 - 25 × 0.02 - 1.2 = 248.3.
                                                        oCP.point.Z = db1 - (aD[k] * ((db1 - db2) / db3));
                                                        oCP.point.Z -= crossing_table.hloubka;
                                                    }
                                                }
                                            }
                                        }

                                        // pipe in the network
                                        oCP.system_feature_table = ListOfSystemLineFeatures[i].Parent.Name;
                                        oCP.system_feature_uned_id = ListOfSystemLineFeatures[i].sellaTiaID;
                                        // aD[k] is the distance along the network line from its
                                        // first vertex, as computed by IntersectionOfTwoPolylines.
                                        oCP.system_feature_distance = (float)aD[k];

                                        oCP.sirka = crossing_table.prumer;
                                        oCP.vyska = crossing_table.prumer;
                                        oCP.description = crossing_table.druh_siti;
                                        // A positive prumer appends ", DN" and 1000 × prumer to
                                        // the description.
                                        if (crossing_table.prumer > 0)
                                            oCP.description = string.Format("{0}, DN{1}", oCP.description, 1000 * crossing_table.prumer);

                                        // Only this call's list is compared; points already stored
                                        // in ListOfCrossingPoints are not checked.
                                        if (!IsCrossingPointInSuperposition(ref ListOfCrossingPoints, oCP))
                                            ListOfCrossingPoints.Add(oCP);
                                    }                                    
                                }
                            }
                        }
  
                        return ListOfCrossingPoints;
                    }
                }
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:GetCrossingPoints", ex);
            }
            return null;
        }

        /// <summary>
        /// Crossings between two sets of water lines, skipping a line paired with itself (compared
        /// by reference). End points are excluded, so pipes that only meet at a shared node are not
        /// reported. Heights come from the elevations of the crossed line's end nodes, and no
        /// duplicate filter is applied.
        /// </summary>
        private static List<structCrossingPoint> GetCrossingPointsOfWaters(ref List<IFeature> ListOfWaterLines_FirstSet, ref List<IFeature> ListOfWaterLines_SecondSet)
        {
            try
            {
                List<structCrossingPoint> ListOfCrossingPoints = null;

                int nc1 = ListOfWaterLines_FirstSet.Count;
                int nc2 = ListOfWaterLines_SecondSet.Count;
                int na = 0;
                List<unEdPoint> aVs1 = null;
                List<unEdPoint> aVs2 = null;
                List<unEdPoint> aCPs = null;
                List<double> aD = null;
                double db1, db2, db3, db4;

                System.Data.DataRow[] dataRows = null;
                unEdPoint oPoUp = null;

                for (int i = 0; i < nc1; i++)
                {
                    aVs1 = ListOfWaterLines_FirstSet[i].GraphicObject.Vertexes;
                    for (int j = 0; j < nc2; j++)
                    {
                        if(ListOfWaterLines_FirstSet[i] != ListOfWaterLines_SecondSet[j])  // it is not the same model line
                        {
                            aVs2 = ListOfWaterLines_SecondSet[j].GraphicObject.Vertexes;

                            IntersectionOfTwoPolylines(aVs1, aVs2, ref aCPs, ref aD, false, true);

                            //test if there exists crossing points
                            if (aCPs != null && aCPs.Count > 0)
                            {
                                if (ListOfCrossingPoints == null)
                                    ListOfCrossingPoints = new List<structCrossingPoint>();

                                na = aCPs.Count;
                                for (int k = 0; k < na; k++)
                                {
                                    structCrossingPoint oCP = new structCrossingPoint();
                                    
                                    // crossean point on intersecting model line
                                    oCP.table = ListOfWaterLines_SecondSet[j].Parent.Name;
                                    oCP.uned_id = ListOfWaterLines_SecondSet[j].sellaTiaID;
                                    oCP.point = new unEdPoint(aCPs[k].X, aCPs[k].Y, aCPs[k].Z);
                                    db1 = sellaTiaObvebexAttributes.GetNodeElevation(sellaTiaObvebexAttributes.GetPipeUpstreamNode(ListOfWaterLines_SecondSet[j]));
                                    if (db1 != int.MaxValue)
                                    {
                                        db2 = sellaTiaObvebexAttributes.GetNodeElevation(sellaTiaObvebexAttributes.GetPipeDownstreamNode(ListOfWaterLines_SecondSet[j]));
                                        if (db2 != int.MaxValue)
                                        {
                                            if (IsPolyline3D(aVs2, db1, db2))
                                            {
                                                oPoUp = aCPs[k];
                                                UpdateIntersectionPointElevationOn3DPolyline(aVs2, ref oPoUp);
                                                oCP.point.Z = oPoUp.Z;
                                            }
                                            else 
                                            {
                                                // For a flat crossed line, db4 is the straight
                                                // distance from its first vertex to the crossing,
                                                // used as the distance along it. Example: elevations
                                                // 200 and 196, length 40 and a crossing 10 from the
                                                // first vertex give 200 - 10 × 0.1 = 199.
                                                db3 = LengthOfPolyline(aVs2);
                                                if (db3 != int.MaxValue && db3 != 0)
                                                {
                                                    db4 = PointToPointDistance(aVs2[0], aCPs[k]);
                                                    oCP.point.Z = db1 - (db4 * ((db1 - db2) / db3));
                                                }
                                            }
                                        }
                                    }

                                    // pipe in the network
                                    oCP.system_feature_table = ListOfWaterLines_FirstSet[i].Parent.Name;
                                    oCP.system_feature_uned_id = ListOfWaterLines_FirstSet[i].sellaTiaID;
                                    oCP.system_feature_distance = (float)aD[k];
                                    
                                    // The description starts as the translated water name; for
                                    // v_potrubi it is replaced by the subtype name when exactly
                                    // one subtype row matches, and a profile name is then appended
                                    // after a comma.
                                    oCP.description = unEdService.GetLanguageCorrectTextOfItem("names.voda");
                                    
                                    if (string.Equals(oCP.table, "v_potrubi"))
                                    { 
                                        // The diameter fills both size fields; a diameter of
                                        // int.MaxValue gives 0.
                                        db1 = sellaTiaObvebexAttributes.GetPipeDiameter(ListOfWaterLines_SecondSet[j]);
                                        if (db1 == int.MaxValue) { db1 = 0; }
                                        
                                        oCP.sirka = (float)db1;
                                        oCP.vyska = (float)db1;
                                        if (ListOfWaterLines_SecondSet[j].SubType > -1)
                                        {
                                            dataRows = unEdService.get_Table("c_v_potrubi_subtype").DataTable.Select(string.Format("hodnota={0}", ListOfWaterLines_SecondSet[j].SubType));
                                            if (dataRows != null && dataRows.Length == 1)
                                                oCP.description = dataRows[0]["nazev"].ToString();
                                        }

                                        if (ListOfWaterLines_SecondSet[j].Parent.DataTable.Columns.Contains("c_profil_nazev"))
                                        {
                                            string profile_name = sellaTiaObvebexAttributes.GetPipeProfileName(ListOfWaterLines_SecondSet[j]);
                                            if (profile_name.Length > 0)
                                                oCP.description = string.Format("{0}, {1}", oCP.description, profile_name);
                                        }
                                    }
                                    else
                                    {
                                        oCP.sirka = 0;
                                        oCP.vyska = 0;

                                        if (ListOfWaterLines_SecondSet[j].Parent.DataTable.Columns.Contains("c_profil_nazev"))
                                        {
                                            string profile_name = sellaTiaObvebexAttributes.GetPipeProfileName(ListOfWaterLines_SecondSet[j]);
                                            if (profile_name.Length > 0)
                                                oCP.description = string.Format("{0}, {1}", oCP.description, profile_name);
                                        }
                                       
                                        // GetNodeNote is called on a line feature here; what it
                                        // returns for a line is decided by sellaTiaObvebexAttributes.
                                        string str = sellaTiaObvebexAttributes.GetNodeNote(ListOfWaterLines_SecondSet[j]);
                                        // For tables other than v_potrubi the text ends with " - "
                                        // followed by the note, or by the translated table name
                                        // when the note is empty.
                                        if (str.Length < 1)
                                            str = unEdService.GetLanguageCorrectTextOfItem(string.Concat("names.", ListOfWaterLines_SecondSet[j].Parent.Name));

                                        oCP.description += string.Concat(" - " , str);
                                        
                                        
                                    }
                                    
                                    ListOfCrossingPoints.Add(oCP);
                                }
                            }
                        }
                    }
                }

                return ListOfCrossingPoints;
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:GetCrossingPointsOfWaters", ex);
            }
            return null;
        }
        /// <summary>
        /// Water lines against sewer lines with end points excluded. The crossed sewer's end
        /// heights come from GetSewerPipeUpstreamInvert and GetSewerPipeDownstreamInvert, each
        /// falling back to the elevation of the matching end node when it returns int.MaxValue.
        /// </summary>
        private static List<structCrossingPoint> GetCrossingPointsOfSewer(ref List<IFeature> ListOfWaterLines, ref List<IFeature> ListOfSewerLines)
        {
            try
            {
                List<structCrossingPoint> ListOfCrossingPoints = null;

                int nc1 = ListOfWaterLines.Count;
                int nc2 = ListOfSewerLines.Count;
                int na = 0;
                List<unEdPoint> aVs1 = null;
                List<unEdPoint> aVs2 = null;
                List<unEdPoint> aCPs = null;
                List<double> aD = null;
                double db1, db2, db3, db4;

                System.Data.DataRow[] dataRows = null;
                unEdPoint oPoUp = null;

                for (int i = 0; i < nc1; i++)
                {
                    aVs1 = ListOfWaterLines[i].GraphicObject.Vertexes;
                    for (int j = 0; j < nc2; j++)
                    {
                        aVs2 = ListOfSewerLines[j].GraphicObject.Vertexes;

                        IntersectionOfTwoPolylines(aVs1, aVs2, ref aCPs, ref aD, false, true);

                        //test if there exists crossing points
                        if (aCPs != null && aCPs.Count > 0)
                        {
                            if (ListOfCrossingPoints == null)
                                ListOfCrossingPoints = new List<structCrossingPoint>();

                            na = aCPs.Count;
                            for (int k = 0; k < na; k++)
                            {
                                structCrossingPoint oCP = new structCrossingPoint();

                                // crossean point on intersecting model line
                                oCP.table = ListOfSewerLines[j].Parent.Name;
                                oCP.uned_id = ListOfSewerLines[j].sellaTiaID;
                                oCP.point = new unEdPoint(aCPs[k].X, aCPs[k].Y, aCPs[k].Z);

                                db1 = sellaTiaObvebexAttributes.GetSewerPipeUpstreamInvert(ListOfSewerLines[j]);
                                if (db1 == int.MaxValue)
                                    db1 = sellaTiaObvebexAttributes.GetNodeElevation(sellaTiaObvebexAttributes.GetPipeUpstreamNode(ListOfSewerLines[j]));

                                if (db1 != int.MaxValue)
                                {
                                    db2 = sellaTiaObvebexAttributes.GetSewerPipeDownstreamInvert(ListOfSewerLines[j]);
                                    if (db2 == int.MaxValue)
                                        db2 = sellaTiaObvebexAttributes.GetNodeElevation(sellaTiaObvebexAttributes.GetPipeDownstreamNode(ListOfSewerLines[j]));

                                    if (db2 != int.MaxValue)
                                    {
                                        if (IsPolyline3D(aVs2, db1, db2))
                                        {
                                            oPoUp = aCPs[k];
                                            UpdateIntersectionPointElevationOn3DPolyline(aVs2, ref oPoUp);
                                            oCP.point.Z = oPoUp.Z;
                                          
                                        }
                                        else
                                        {
                                            db3 = LengthOfPolyline(aVs2);
                                            if (db3 != int.MaxValue && db3 != 0)
                                            {
                                                // As for water crossings, the straight distance from
                                                // the first vertex scales the drop between the two
                                                // end heights.
                                                db4 = PointToPointDistance(aVs2[0], aCPs[k]);
                                                oCP.point.Z = db1 - (db4 * ((db1 - db2) / db3));
                                            }
                                        }

                                    }
                                }

                                // pipe in the network
                                oCP.system_feature_table = ListOfWaterLines[i].Parent.Name;
                                oCP.system_feature_uned_id = ListOfWaterLines[i].sellaTiaID;
                                oCP.system_feature_distance = (float)aD[k];
                                
                                oCP.description = unEdService.GetLanguageCorrectTextOfItem("names.kanal");
                                
                                

                                // k_usek lines supply sirka and vyska from their row (0 when
                                // null), a subtype name, a profile name and, in brackets, the
                                // nazev found in c_system_odvodneni for the row's code.
                                if (string.Equals(oCP.table, "k_usek"))
                                {
                                    if (ListOfSewerLines[j].DataRow["sirka"].GetType() != typeof(System.DBNull))
                                        db1 = (double)ListOfSewerLines[j].DataRow["sirka"];
                                    else
                                        db1 = 0;

                                    if (ListOfSewerLines[j].DataRow["vyska"].GetType() != typeof(System.DBNull))
                                        db2 = (double)ListOfSewerLines[j].DataRow["vyska"];
                                    else
                                        db2 = 0;

                                    oCP.sirka = (float)db1;
                                    oCP.vyska = (float)db2;
                                    if (ListOfSewerLines[j].SubType > -1)
                                    {
                                        dataRows = unEdService.get_Table("c_k_usek_subtype").DataTable.Select(string.Format("hodnota={0}", ListOfSewerLines[j].SubType));
                                        if (dataRows != null && dataRows.Length == 1)
                                            oCP.description = dataRows[0]["nazev"].ToString();
                                    }

                                    if (ListOfSewerLines[j].Parent.DataTable.Columns.Contains("c_profil_nazev"))
                                    {
                                        string profile_name = sellaTiaObvebexAttributes.GetPipeProfileName(ListOfSewerLines[j]);
                                        if (profile_name.Length > 0)
                                            oCP.description = string.Format("{0}, {1}", oCP.description, profile_name);
                                    }

                                    if (ListOfSewerLines[j].DataRow["c_system_odvodneni"].GetType() != typeof(System.DBNull))
                                    {
                                        int n1 = Convert.ToInt32(ListOfSewerLines[j].DataRow["c_system_odvodneni"]);
                                        if (n1 > -1)
                                        {
                                            dataRows = unEdService.get_Table("c_system_odvodneni").DataTable.Select(string.Format("hodnota={0}", n1));
                                            oCP.description = string.Format("{0} ({1})", oCP.description, dataRows[0]["nazev"].ToString());
                                        }
                                    }                                    
                                }
                                else
                                {
                                    // Other sewer tables get size 0 and the note or translated
                                    // table name after " - ".
                                    oCP.sirka = 0;
                                    oCP.vyska = 0;

                                    if (ListOfSewerLines[j].Parent.DataTable.Columns.Contains("c_profil_nazev"))
                                    {
                                        string profile_name = sellaTiaObvebexAttributes.GetPipeProfileName(ListOfSewerLines[j]);
                                        if (profile_name.Length > 0)
                                            oCP.description = string.Format("{0}, {1}", oCP.description, profile_name);
                                    }

                                    string str = sellaTiaObvebexAttributes.GetNodeNote(ListOfSewerLines[j]);
                                    if (str.Length < 1)
                                        str = unEdService.GetLanguageCorrectTextOfItem(string.Concat("names.", ListOfSewerLines[j].Parent.Name));

                                    oCP.description += string.Concat(" - ", str);
                                }

                                


                                ListOfCrossingPoints.Add(oCP);
                            }
                        }
                    }
                }

                return ListOfCrossingPoints;
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:GetCrossingPointsOfSewer", ex);
            }
            return null;
        }

        /// <summary>
        /// Returns the positions in ListOfCrossingPoints whose network line has the same table name
        /// and id as system_line_feature, or null when the list is empty or nothing matches. The
        /// positions hold only until the next RunCrossingComputation clears and refills the list.
        /// </summary>
        internal static List<int> GetIndexesOfCrossingPointsOnLine(IFeature system_line_feature)
        {
            try
            {
                if (ListOfCrossingPoints != null && ListOfCrossingPoints.Count > 0)
                {
                    List<int> indexes = null;

                    int nc = ListOfCrossingPoints.Count;
                    for (int i = 0; i < nc; i++)
                    {
                        if (string.Equals(ListOfCrossingPoints[i].system_feature_table, system_line_feature.Parent.Name)
                            && string.Equals(ListOfCrossingPoints[i].system_feature_uned_id, system_line_feature.sellaTiaID))
                        {
                            if (indexes == null)
                                indexes = new List<int>();
                            indexes.Add(i);
                        }
                    }

                    return indexes;
                }
            }
            catch (Exception ex)
            {
                GlobalWriteError("unEdObvebexMain:GetIndexesOfCrossingPointsOnLine", ex);
            }
            return null;
        }
        /// <summary>
        /// A point counts as already present when it lies closer than 0.001 in plan to one in the
        /// list; Z is ignored.
        /// </summary>
        private static bool IsCrossingPointInSuperposition(ref List<structCrossingPoint> list_of_crossing_points, structCrossingPoint cs_pt)
        {
            if (list_of_crossing_points != null && list_of_crossing_points.Count > 0)
            {
                double epsilon = 0.001;
                int nc = list_of_crossing_points.Count;
                for (int i = 0; i < nc; i++)
                {
                    if (PointToPointDistance(list_of_crossing_points[i].point, cs_pt.point) < epsilon)
                        return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Looks up the key "unEd.Brararex.Voda.&lt;item&gt;" through the host. The ToolStrip
        /// helpers below assume the host gives back the key itself when no translation exists, and
        /// they keep the design-time text in that case.
        /// </summary>
        internal static string UpdateLanguageOfTextItem(string text_item)
        {
            return unEdService.GetLanguageCorrectTextOfItem(string.Format("unEd.Brararex.Voda.{0}", text_item));
        }
        /// <summary>
        /// The caption comes from the key "&lt;form name&gt;.Text", and every control is then
        /// visited with the form's name as key prefix.
        /// </summary>
        internal static void UpdateLanguageOfForm(Form frmForm)
        {
            frmForm.Text = unEdObvebexMain.UpdateLanguageOfTextItem(string.Format("{0}.Text", frmForm.Name));
            foreach (Control c in frmForm.Controls)
                UpdateControl(frmForm.Name, c);
        }
        /// <summary>
        /// Types are matched exactly with GetType(), so subclasses of these controls are not
        /// handled. Buttons, labels, check boxes and radio buttons take
        /// "&lt;form&gt;.&lt;control&gt;.Text" unless Tag is "DONOTTRANSLATE"; group boxes and tab
        /// pages do the same and recurse; panels and split containers only recurse; grids translate
        /// text-box column headers; tab controls visit their pages; tool strips pass four item
        /// kinds to the helpers below.
        /// </summary>
        internal static void UpdateControl(string form_name, Control c)
        {
            if (c.GetType() == typeof(Button) || c.GetType() == typeof(Label) || c.GetType() == typeof(CheckBox) || c.GetType() == typeof(RadioButton))
            {
                // Unlike the tool-strip helpers, the returned text is applied as it comes back,
                // even when no translation exists.
                if (c.Tag == null || !(c.Tag.ToString().Equals("DONOTTRANSLATE")))
                    c.Text = unEdObvebexMain.UpdateLanguageOfTextItem(string.Format("{0}.{1}.Text", form_name, c.Name));
            }
            else if (c.GetType() == typeof(GroupBox) || c.GetType() == typeof(TabPage))
            {
                if (c.Tag == null || !(c.Tag.ToString().Equals("DONOTTRANSLATE")))
                    c.Text = unEdObvebexMain.UpdateLanguageOfTextItem(string.Format("{0}.{1}.Text", form_name, c.Name));
                foreach (Control cc in c.Controls)
                    UpdateControl(form_name, cc);
            }
            else if (c.GetType() == typeof(Panel) || c.GetType() == typeof(SplitContainer) || c.GetType() == typeof(SplitterPanel) || c.GetType() == typeof(TableLayoutPanel))
            {
                foreach (Control cc in c.Controls)
                    UpdateControl(form_name, cc);
            }
            else if(c.GetType() == typeof(DataGridView))
            {
                // A DONOTTRANSLATE tag on the grid skips all of its headers.
                if (((DataGridView)c).Tag == null || !(((DataGridView)c).Tag.ToString().Equals("DONOTTRANSLATE")))
                {
                    foreach (DataGridViewColumn cc in ((DataGridView)c).Columns)
                    {
                        if(cc.GetType() == typeof(DataGridViewTextBoxColumn))
                            ((DataGridViewTextBoxColumn)cc).HeaderText = unEdObvebexMain.UpdateLanguageOfTextItem(string.Format("{0}.{1}.HeaderText", form_name, cc.Name));
                    }
                }
            }
            else if (c.GetType() == typeof(TabControl))
            {
                foreach (TabPage tp in ((TabControl)c).TabPages)
                    UpdateControl(form_name, tp);
            }
            else if (c.GetType() == typeof(ToolStrip))
            {
                // Only buttons, labels, drop-down buttons and split buttons are handled; other
                // item types on the strip keep their text.
                int nc = ((ToolStrip)c).Items.Count;
                for (int j = 0; j < nc; j++)
                {
                    if (((ToolStrip)c).Items[j].GetType() == typeof(ToolStripButton))
                        UpdateButtonItem(form_name, (ToolStripButton)(((ToolStrip)c).Items[j]));
                    else if (((ToolStrip)c).Items[j].GetType() == typeof(ToolStripLabel))
                        UpdateLabelItem(form_name, (ToolStripLabel)(((ToolStrip)c).Items[j]));
                    else if (((ToolStrip)c).Items[j].GetType() == typeof(ToolStripDropDownButton))
                        UpdateDropDownButtonItem(form_name, (ToolStripDropDownButton)(((ToolStrip)c).Items[j]));
                    else if (((ToolStrip)c).Items[j].GetType() == typeof(ToolStripSplitButton))
                        UpdateSplitButtonItem(form_name, (ToolStripSplitButton)(((ToolStrip)c).Items[j]));
                }
            }
        }
        /// <summary>
        /// Text and tooltip are replaced only when the lookup returns something other than the key,
        /// so a missing translation keeps the designer text. Example: "Form1.btnOpen.Text" coming
        /// back unchanged leaves the button as designed.
        /// </summary>
        internal static void UpdateButtonItem(string form_name, ToolStripButton tsb)
        {
            string strKey = string.Format("{0}.{1}.Text", form_name, tsb.Name);
            string strVal = unEdObvebexMain.UpdateLanguageOfTextItem(strKey);
            if (!string.Equals(strVal, strKey))
                tsb.Text = strVal;

            strKey = string.Format("{0}.{1}.ToolTipText", form_name, tsb.Name);
            strVal = unEdObvebexMain.UpdateLanguageOfTextItem(strKey);
            if (!string.Equals(strVal, strKey))
                tsb.ToolTipText = strVal;
        }
        internal static void UpdateLabelItem(string form_name, ToolStripLabel tsl)
        {
            string strKey = string.Format("{0}.{1}.Text", form_name, tsl.Name);
            string strVal = unEdObvebexMain.UpdateLanguageOfTextItem(strKey);
            if (!string.Equals(strVal, strKey))
                tsl.Text = strVal;

            strKey = string.Format("{0}.{1}.ToolTipText", form_name, tsl.Name);
            strVal = unEdObvebexMain.UpdateLanguageOfTextItem(strKey);
            if (!string.Equals(strVal, strKey))
                tsl.ToolTipText = strVal;
        }
        /// <summary>
        /// Besides its own text and tooltip, every menu item in its drop-down goes to
        /// UpdateMenuItem; other drop-down item types are skipped.
        /// </summary>
        internal static void UpdateDropDownButtonItem(string form_name, ToolStripDropDownButton tsddb)
        {
            string strKey = string.Format("{0}.{1}.Text", form_name, tsddb.Name);
            string strVal = unEdObvebexMain.UpdateLanguageOfTextItem(strKey);
            if (!string.Equals(strVal, strKey))
                tsddb.Text = strVal;

            strKey = string.Format("{0}.{1}.ToolTipText", form_name, tsddb.Name);
            strVal = unEdObvebexMain.UpdateLanguageOfTextItem(strKey);
            if (!string.Equals(strVal, strKey))
                tsddb.ToolTipText = strVal;

            if (tsddb.DropDownItems != null && tsddb.DropDownItems.Count > 0)
            {
                int nc = tsddb.DropDownItems.Count;
                for (int i = 0; i < nc; i++)
                {
                    if (tsddb.DropDownItems[i].GetType() == typeof(ToolStripMenuItem))
                        UpdateMenuItem(form_name, (ToolStripMenuItem)(tsddb.DropDownItems[i]));
                }
            }
        }
        /// <summary>
        /// Same as the drop-down button: its own text and tooltip, then the menu items of its
        /// drop-down.
        /// </summary>
        internal static void UpdateSplitButtonItem(string form_name, ToolStripSplitButton tssb)
        {
            string strKey = string.Format("{0}.{1}.Text", form_name, tssb.Name);
            string strVal = unEdObvebexMain.UpdateLanguageOfTextItem(strKey);
            if (!string.Equals(strVal, strKey))
                tssb.Text = strVal;

            strKey = string.Format("{0}.{1}.ToolTipText", form_name, tssb.Name);
            strVal = unEdObvebexMain.UpdateLanguageOfTextItem(strKey);
            if (!string.Equals(strVal, strKey))
                tssb.ToolTipText = strVal;

            if (tssb.DropDownItems != null && tssb.DropDownItems.Count > 0)
            {
                int nc = tssb.DropDownItems.Count;
                for (int i = 0; i < nc; i++)
                {
                    if (tssb.DropDownItems[i].GetType() == typeof(ToolStripMenuItem))
                        UpdateMenuItem(form_name, (ToolStripMenuItem)(tssb.DropDownItems[i]));
                }
            }
        }
        /// <summary>
        /// The DONOTTRANSLATE tag protects only this item's text; its sub-items are still visited
        /// and checked one by one. MDI window list entries are skipped, and a translated item has
        /// its tooltip cleared.
        /// </summary>
        internal static void UpdateMenuItem(string form_name, ToolStripMenuItem tsi)
        {
            if ((tsi.Tag == null) || (tsi.Tag.ToString() != "DONOTTRANSLATE"))
            {
                if (!tsi.IsMdiWindowListEntry)
                {
                    string strKey = string.Format("{0}.{1}.Text", form_name, tsi.Name);
                    string strVal = unEdObvebexMain.UpdateLanguageOfTextItem(strKey);
                    if (!string.Equals(strVal, strKey))
                    {
                        tsi.Text = strVal;
                        tsi.ToolTipText = string.Empty;
                    }
                }

            }
            if (tsi.HasDropDownItems)
            {
                int nc = tsi.DropDownItems.Count;
                for (int i = 0; i < nc; i++)
                {
                    if (tsi.DropDownItems[i].GetType() == typeof(ToolStripMenuItem))
                        UpdateMenuItem(form_name, (ToolStripMenuItem)(tsi.DropDownItems[i]));
                }
            }
        }

        #endregion
    }
}
