/*
 * Static helpers for a module that edits junction, reach, cross-section and river features. They
 * obtain the host service by reflection, keep two settings in an XML file, open file, folder,
 * input and feature dialogs, translate form texts through the service's lookup, copy and paste
 * grid cells, and supply plane geometry for points, segments, polylines and polygons. Nearly every
 * member reaches the host through sellaTiaService, so CreateInstanceOfSellaTiaService must succeed
 * first; until then errors are not reported and most members throw or do nothing. The geometry
 * routines build on PointToPointDistance and PointToLineDistance. The feature routines create,
 * rename and cross-reference rows in the r_reach, r_cross_section, r_junction and c_river tables.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using sellaTia;
using sellaTia.Common;
using sellaTia.TypeLib;

namespace sellaTia.Brararex.Welratia
{
    /// <summary>
    /// Every field below is global state for the process, read and written by all forms of the
    /// module through this static class.
    /// </summary>
    static class sellaTiaObvebexMain
    {
        #region ************ DEKLARACE PROMENNYCH ************
        /// <summary>
        /// Starts at the user's Documents folder. The file dialogs overwrite it with the host's
        /// ActiveDirectory, and after a confirmed choice with the folder of the chosen file.
        /// </summary>
        static internal string strApplicationPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
        /// <summary>
        /// Stays null until CreateInstanceOfSellaTiaService finds the type; GlobalWriteError and
        /// almost every other member depend on it.
        /// </summary>
        static internal unEdServis sellaTiaService = null;
        /// <summary>
        /// Taken from the same service instance; CreateNewLineFeature and CreateNewPointFeature
        /// build their geometry, style and feature through it.
        /// </summary>
        static internal IObjectFactory objFactory = null;
        static internal CommonData CommonData = new CommonData();

        /// <summary>
        /// Read from and written to the settings file as an integer; it keeps 0 when the file is
        /// missing or the stored value is empty.
        /// </summary>
        static internal int HydraulicCalculationAuthor = 0;
        /// <summary>
        /// Composite format string: its {0} placeholder is filled by string.Format by whoever
        /// builds the title.
        /// </summary>
        static internal string LongProfTitle = "river {0}";
        /// <summary>
        /// When true, ShowDialogueOfObject calls the form's AccelerateDialogueLoad with the feature
        /// ID before the feature is shown; the value is persisted with the settings.
        /// </summary>
        static internal bool AccelerateDialogueLoad = false;
        /// <summary>
        /// A list of structs: ListOfCrossingPoints[i].field = v does not compile, so an element
        /// must be read, changed and stored back. It is null until filled, and
        /// GetIndexesOfCrossingPointsOnLine searches it.
        /// </summary>
        static internal List<structCrossingPoint> ListOfCrossingPoints = null;
        static internal bool bDrawCrossingPoints = false;
        // v této deklaraci bodu se zaznamenávají informace pro jeden bod,
        // který je zadán jako vrstva Primarni/Pro vyhledávání v km nebo v prostoru
        // Tento bod je buď ručně zadán uživatelem nebo je generován programem
        internal struct structCrossingPoint
        {
            /// <summary>
            /// Vrstva (tabulka), ve které je umístěn bod "Krizeni" (nebo "Krizeni_pata").
            /// </summary>
            public string table;

            /// <summary>
            /// SELLATIA ID bodu "Krizeni" (nebo "Krizeni_pata") z tabulky (vrstvy) r_cross_section
            /// Hodí se nám to pro opětovné získáná datové řádky pro někd body
            /// </summary>
            public string sellatia_id;

            /// <summary>
            /// Souřadnice bodu "Krizeni" (nebo "Krizeni_pata") z tabulky (vrstvy) r_cross_section
            /// </summary>
            public unEdPoint point;

            /// <summary>
            /// Vrstva (tabulka), ve které je umístěn systémový bod, který je na blízko bodu "Krizeni" (nebo "Krizeni_pata").
            /// </summary>
            public string system_feature_table;

            /// <summary>
            /// SELLATIA ID systémového bodu, který je na blízko bodu "Krizeni" (nebo "Krizeni_pata").
            /// Hodí se nám to pro opětovné získáná datové řádky pro někd body
            /// </summary>
            public string system_feature_sellatia_id;

            /// <summary>
            /// Udáva vzdálenost systémového bodu od bodu "Krizeni" (nebo "Krizeni_pata")
            /// v metrech. 
            /// </summary>
            public float system_feature_distance;

            /// <summary>
            /// Název toku, pokud se bod krizeni (nebo "Krizeni_pata") nachází na toku (x_vtek_r_river).
            /// V opačném případě zůstává atribut prázdný.
            /// </summary>
            public string stoka;

            /// <summary>
            /// Atribut "sirka_total" z tabulky (vrstvy) krizeni (nebo "Krizeni_nohy")
            /// </summary>
            public float sirka;

            /// <summary>
            /// Atribut "vyska_total" z tabulky (vrstvy) krizeni (nebo "Krizeni_nohy")
            /// </summary>
            public float vyska;

            /// <summary>
            /// Atribut "popis" z tabulky (vrstvy) krizeni (nebo "Krizeni_nohy")
            /// </summary>
            public string description;

        }
        /// <summary>
        /// A value type: reading an element from a list or array yields a copy, so changes have to
        /// be written back to the element.
        /// </summary>
        internal struct structCrossingSideRun
        {
            /// <summary>
            /// Druh síti
            /// </summary>
            public string druh_siti;

            /// <summary>
            /// Krizeni
            /// </summary>
            public float krizeni;

            /// <summary>
            /// Soubeh
            /// </summary>
            public float soubeh;

            /// <summary>
            /// Hloubka - "H" [m]
            /// </summary>
            public float hloubka;

            /// <summary>
            /// Prumer
            /// </summary>
            public float prumer;

            /// <summary>
            /// Umístění (jméno vrstvy) nohy krizeni
            /// </summary>
            public string vrstva;

        }
        #endregion ********* : DEKLARACE PROMENNYCH ************

        #region ***** OBECNE *****
        #region ********* : DEKLARACE PROMENNYCH ************
        // D A T A   T Y P E S

        internal const int NULL_VALUE = int.MaxValue;

        #endregion ********* : DEKLARACE PROMENNYCH ************
        /// <summary>
        /// Loads the "sellaTia" assembly by name and creates the first type named unEdServis,
        /// then takes the object factory from it. It runs only while sellaTiaService is still null,
        /// so repeated calls are harmless. If the type is not found, both statics stay null, and
        /// most other members here then throw or silently do nothing.
        /// </summary>
        internal static void CreateInstanceOfSellaTiaService()
        {
            try
            {
                if (sellaTiaService == null)
                {
                    // NACTENI ASSEMBLY sellaTia.unEdServis
                    System.Reflection.Assembly Ass = System.Reflection.Assembly.Load("sellaTia");
                    // Assembly.Load throws rather than returning null when the assembly is
                    // missing, so that failure reaches the catch. There it is shown in a message box,
                    // because GlobalWriteError needs the service.
                    if (Ass != null)
                    {
                        // VYTVORENI OBJEKTU SE SLUZBAMI unEdServis
                        foreach (Type T in Ass.GetTypes())
                        {
                            // Only the simple type name is compared, so a type of that name in any
                            // namespace of the assembly matches, and the first one returned by
                            // GetTypes wins.
                            if (string.Equals(T.Name, "unEdServis"))
                            {
                                // Activator.CreateInstance needs a public parameterless
                                // constructor. If GetObjectFactory throws, sellaTiaService is
                                // already set while objFactory stays null, and the catch then logs
                                // through the service instead of showing a message box.
                                sellaTiaService = (unEdServis)Activator.CreateInstance(T);
                                objFactory = sellaTiaService.GetObjectFactory();
                                break;
                            }
                        }
                        Ass = null;
                    }
                    else
                    {
                        MessageBox.Show("sellaTia.unEdServis not available", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }
            }
            catch (Exception ex)
            {
                // The message box appears only while no service exists to log to, because
                // GlobalWriteError below does nothing in that case.
                if (sellaTiaService == null)
                    MessageBox.Show(ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error);
                GlobalWriteError("sellaTiaObvebexMain:CreateInstanceOfSellaTiaService", ex, "");
            }
        } // CreateInstanceOfSellaTiaService
        /// <summary>
        /// Reads sellaTiaObvebexWelratia.xml from the host's application-data folder. Each child of
        /// the root element is one setting, named by the element and valued by its value attribute;
        /// empty values and unknown names are skipped. A missing file leaves both statics as they
        /// are. A value that int.Parse or Convert.ToBoolean rejects throws; the catch logs it, the
        /// remaining children are not read, and settings read before it keep their new values.
        /// </summary>
        internal static void LoadApplicationSettings()
        {
            try
            {
                string strFilename = Path.Combine(sellaTiaService.GetDirectoryName_SpecialFolderApplicationData(), "sellaTiaObvebexWelratia.xml");

                if (File.Exists(strFilename))
                {
                    XmlDocument xDoc = new XmlDocument();
                    xDoc.Load(strFilename);
                    XmlNode xDocNode = xDoc.DocumentElement;

                    XmlNode xGlobalSettings = null;
                    for (int i = 0, loopTo = xDocNode.ChildNodes.Count; i < loopTo; i++)
                    {
                        xGlobalSettings = xDocNode.ChildNodes.Item(i);
                        // A child without a value attribute throws here and ends the loop through
                        // the catch, like a bad value does.
                        if ((xGlobalSettings.Attributes["value"].Value.Length) > 0L)
                        {
                            // These cases must match the element names written by
                            // SaveApplicationSettings, or saved values are silently ignored on the
                            // next load.
                            switch (xGlobalSettings.Name ?? "")
                            {
                                case "HydraulicCalculationAuthor":
                                    {
                                        // vyhodnocení autora HEC 1D výpočtu
                                        HydraulicCalculationAuthor = int.Parse(xGlobalSettings.Attributes["value"].Value);
                                        break;
                                    }
                                case "AccelerateDialogueLoad":
                                    {
                                        // hodnota AccelerateDialogueLoad
                                        AccelerateDialogueLoad = Convert.ToBoolean(xGlobalSettings.Attributes["value"].Value);
                                        break;
                                    }
                            }
                        }
                    }
                    xGlobalSettings = null;
                }
            }
            catch (Exception ex)
            {
                GlobalWriteError("sellaTiaObvebexMain:LoadApplicationSettings", ex, "");
            }
        } // LoadApplicationSettings

        /// <summary>
        /// Rebuilds the whole file from the two statics on each call, so elements added to the file
        /// by hand are dropped. Booleans are written as True or False, which Convert.ToBoolean in
        /// LoadApplicationSettings reads back.
        /// </summary>
        internal static void SaveApplicationSettings()
        {
            try
            {
                string strFilename = Path.Combine(sellaTiaService.GetDirectoryName_SpecialFolderApplicationData(), "sellaTiaObvebexWelratia.xml");

                XmlDocument xDoc = new XmlDocument();
                XmlDeclaration xDec = xDoc.CreateXmlDeclaration("1.0", string.Empty, string.Empty);
                // XmlDocument.Save writes the file in the encoding named by the declaration, so
                // the file uses Encoding.Default, which depends on the runtime and the system.
                xDec.Encoding = Encoding.Default.HeaderName;
                xDoc.AppendChild(xDec);
                XmlElement XEI = xDoc.CreateElement("sellaTiaObvebexWelratia");
                xDoc.AppendChild(XEI);

                XmlElement XX = null;

                XX = xDoc.CreateElement("HydraulicCalculationAuthor");
                XX.SetAttribute("value", HydraulicCalculationAuthor.ToString());
                XEI.AppendChild(XX);

                XX = xDoc.CreateElement("AccelerateDialogueLoad");
                XX.SetAttribute("value", AccelerateDialogueLoad.ToString());
                XEI.AppendChild(XX);

                xDoc.Save(strFilename);
            }
            catch (Exception ex)
            {
                GlobalWriteError("sellaTiaObvebexMain:SaveApplicationSettings", ex, "");
            }
        } // SaveApplicationSettings

        /// <summary>
        /// Widening the float to double keeps its binary rounding, so for example 0.1f prints with
        /// more digits than 0.1.
        /// </summary>
        internal static string GetSQLFormOfNumber(float fVal)
        {
            return GetSQLFormOfNumber((double)fVal);
        } // GetSQLFormOfNumber
        /// <summary>
        /// Formats dVal for an SQL literal, which needs '.' as the decimal point. The number is
        /// printed with the current culture, and if no '.' appears, the culture's decimal separator
        /// is replaced by '.'. Example: under a culture using ',', 3.5 prints as '3,5' and becomes
        /// '3.5'. Whole numbers such as 3 contain neither separator and pass unchanged.
        /// </summary>
        internal static string GetSQLFormOfNumber(double dVal)
        {
            string strRet = string.Empty;
            try
            {
                strRet = dVal.ToString();
                // OBKECNE SE ZA DESETINY CARKUJE '.'
                // v opačném případě je to chyba a nahrazuji to textem NumberDecimalSeparator
                if (!strRet.Contains("."))
                {
                    string strChar = NumberFormatInfo.CurrentInfo.NumberDecimalSeparator;
                    if (strRet.Contains(strChar))
                        strRet = strRet.Replace(strChar, ".");
                }
            }
            catch (Exception ex)
            {
                GlobalWriteError("sellaTiaObvebexMain:GetSQLFormOfNumber", ex, "");
            }
            return strRet;
        } // GetSQLFormOfNumber

        /// <summary>
        /// Korekce textu, ktery predstavuje cislo, muze byt v nem "." nebo ","
        /// </summary>
        /// <param name="strText"></param>
        /// <returns></returns>
        internal static string StringToNumber(string strText)
        {
            try
            {
                // K nahrazování desetinné tečky (" , ") v textu :
                double dval = 0;
                // Returns text, not a number. If the input already parses in the current culture
                // it comes back unchanged. Otherwise '.', ',' and then '#' are replaced in turn by
                // the culture's decimal separator, stopping at the first form that parses.
                // Example: under a ',' culture, '3.5' becomes '3,5'; under a '.' culture, '3,5'
                // first gets no change from the '.' step, then '3.5'. If nothing parses, all three
                // replacements stay applied. A null input is logged and returned as null.
                if (double.TryParse(strText, NumberStyles.Float, CultureInfo.CurrentCulture, out dval) == false)
                {
                    // budeme zkoušet čárku místo tečky
                    string strChar = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
                    string[] strChars = new string[] { ".", ",", "#" };
                    for (int i = 0, loopTo = strChars.Length; i < loopTo; i++)
                    {
                        if (strText.Contains(strChars[i]))
                            strText = strText.Replace(strChars[i], strChar);
                        if (double.TryParse(strText, NumberStyles.Float, CultureInfo.CurrentCulture, out dval))
                            break;
                    }
                }
            }
            catch (Exception ex)
            {
                GlobalWriteError("sellaTiaObvebexMain:StringToNumber", ex, "");
            }

            return strText;
        }
        /// <summary>
        /// Errors are silently dropped until CreateInstanceOfSellaTiaService has succeeded.
        /// </summary>
        internal static void GlobalWriteError(string ProcedureName, Exception ex, string AddInfo = "")
        {
            if (sellaTiaService != null)
                sellaTiaService.ReportError("sellaTia.Brararex.Welratia", ProcedureName, ex, AddInfo);
        }

        #region ********** : DIALOGOVE FUNKCE KOMPONENTY ************
        /// <summary>
        /// Shows an open-file dialog starting in the host's ActiveDirectory, or in Documents when
        /// that is empty. WhatType 0 turns on multi-select, the module's file filter and its own
        /// title; any other value keeps single select, no filter and the generic title. Returns the
        /// chosen paths, or an empty list on Cancel or error; the list is never null.
        /// </summary>
        internal static List<string> ShowOpenFileDialogue(short WhatType, bool ChangeActiveDirecory = true)
        {
            List<string> LSFilenames = new List<string>();
            try
            {
                // menime promenne, pokud jsou jine hodnoty
                OpenFileDialog dlg = new OpenFileDialog();
                dlg.Title = sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.open_title");
                dlg.Multiselect = false;
                if (WhatType == 0)
                {
                    dlg.Title = sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.open_title_0");
                    dlg.Multiselect = true;
                    dlg.Filter = sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.open_filter_0");
                }

                dlg.FilterIndex = 1;
                dlg.CheckFileExists = true;
                // The shared field follows the host directory here, even if the user then cancels.
                strApplicationPath = sellaTiaService.ActiveDirectory;
                if (strApplicationPath.Length < 1)
                {
                    strApplicationPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                }
                dlg.InitialDirectory = strApplicationPath;
                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    if (dlg.Multiselect)
                    {
                        if (dlg.FileNames.Length > 0)
                        {
                            for (int i = 0, loopTo = dlg.FileNames.Length; i < loopTo; i++)
                                LSFilenames.Add(dlg.FileNames[i]);
                        }
                        else
                            LSFilenames.Add(dlg.FileName);
                    }
                    else
                        LSFilenames.Add(dlg.FileName);

                    // In multi-select mode FileName is the first selected file; all files picked
                    // in one dialog come from one folder, which becomes the new active directory.
                    if (ChangeActiveDirecory)
                    {
                        var DIK = new FileInfo(dlg.FileName);
                        strApplicationPath = DIK.DirectoryName;
                        sellaTiaService.ActiveDirectory = strApplicationPath;
                    }
                }
                dlg.Dispose();
                dlg = null;
            }
            catch (Exception ex)
            {
                GlobalWriteError("sellaTiaObvebexMain:ShowOpenFileDialogue", ex, "");
            }
            return LSFilenames;
        } // ShowOpenFileDialogue
        /// <summary>
        /// Shows a save dialog and returns the chosen path, or an empty string on Cancel. On an
        /// error the value strFileName held at that moment is returned. WhatType 0, 1 and 3 select
        /// the filter texts save_filter_0, save_filter_1 and save_filter_2; any other value shows
        /// no filter. strFileName pre-fills the name box, and CheckFileExists is off so that a new
        /// name can be typed.
        /// </summary>
        internal static string ShowSaveFileDialogue(short WhatType, string strFileName = "", bool ChangeActiveDirecory = true)
        {
            SaveFileDialog dlg = null;
            try
            {
                dlg = new SaveFileDialog();
                dlg.Title = sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.save_title");
                if (WhatType == 0)
                {
                    dlg.Filter = sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.save_filter_0");
                }
                else if (WhatType == 1)
                {
                    dlg.Filter = sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.save_filter_1");
                }
                else if (WhatType == 3)
                {
                    dlg.Filter = sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.save_filter_2");
                }
                dlg.FilterIndex = 1;
                dlg.CheckFileExists = false;
                strApplicationPath = sellaTiaService.ActiveDirectory;
                if (strApplicationPath.Length < 1)
                {
                    strApplicationPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                }
                dlg.InitialDirectory = strApplicationPath;
                dlg.FileName = strFileName;
                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    strFileName = dlg.FileName;
                    if (ChangeActiveDirecory)
                    {
                        var DIK = new FileInfo(strFileName);
                        strApplicationPath = DIK.DirectoryName;
                        sellaTiaService.ActiveDirectory = strApplicationPath;
                    }
                }
                else
                    strFileName = string.Empty;
            }
            catch (Exception ex)
            {
                GlobalWriteError("sellaTiaObvebexMain:ShowOpenFileDialogue", ex, "");
            }
            finally
            {
                // The finally block disposes the dialog on every path, errors included.
                if (dlg != null) dlg.Dispose();
            }
            return strFileName;
        } // ShowSaveFileDialogue

        /// <summary>
        /// Opens a folder picker rooted at My Computer with the new-folder button hidden. It
        /// preselects preselected_path, or the Program Files (x86) folder when that is empty. It
        /// returns SelectedPath when that is not blank, otherwise null. Both parameters must be
        /// non-null because their Length is read; title becomes the description only when it is
        /// non-empty.
        /// </summary>
        internal static string ShowFolderBrowserDialog(string preselected_path = "", string title = "")
        {
            System.Windows.Forms.FolderBrowserDialog folderBrowserDialog_browse_folder = new System.Windows.Forms.FolderBrowserDialog();
            folderBrowserDialog_browse_folder.ShowNewFolderButton = false;
            if (title.Length > 0)
                folderBrowserDialog_browse_folder.Description = title;
            if (preselected_path.Length == 0)
                preselected_path = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86);
            folderBrowserDialog_browse_folder.RootFolder = Environment.SpecialFolder.MyComputer;
            folderBrowserDialog_browse_folder.SelectedPath = preselected_path;

            folderBrowserDialog_browse_folder.ShowDialog();
            if (!string.IsNullOrWhiteSpace(folderBrowserDialog_browse_folder.SelectedPath))
            {
                return folderBrowserDialog_browse_folder.SelectedPath;
            }
            return null;
        } // ShowFolderBrowserDialog
        /// <summary>
        /// Opens or reuses the editor form for a table name: r_junction, r_reach and
        /// r_cross_section each map to one form class, c_r_river to the river list, and other names
        /// do nothing. If a form of that class is open, the first one found receives the feature;
        /// otherwise a new form is shown, owned by the host's main window. feature_index indexes
        /// that table's Features; -1 shows the form without a feature.
        /// </summary>
        internal static void ShowDialogueOfObject(string what_to_show, int feature_index = -1)
        {
            try
            {
                bool bAlreadyOpen = false;
                switch (what_to_show ?? "")
                {
                    case "r_junction":
                        {
                            // The foreach with break acts as a first-or-none lookup. An already
                            // open form is given the feature but is not activated, unlike the
                            // river list below.
                            foreach (unEdObvebexJunction dlg in System.Windows.Forms.Application.OpenForms.OfType<unEdObvebexJunction>())
                            {
                                if (feature_index > -1)
                                {
                                    if (AccelerateDialogueLoad)
                                    {
                                        dlg.AccelerateDialogueLoad(sellaTiaService.get_Table("r_junction").Features[feature_index].sellaTiaID);
                                    }
                                    dlg.ShowFeature(sellaTiaService.get_Table("r_junction").Features[feature_index].sellaTiaID);
                                }
                                bAlreadyOpen = true;
                                break;
                            }
                            if (bAlreadyOpen == false)
                            {
                                // On a new form, AccelerateDialogueLoad runs before Show and
                                // ShowFeature runs after it, so the feature is put on a form that
                                // is already visible.
                                unEdObvebexJunction dlg = new unEdObvebexJunction();
                                if (feature_index > -1)
                                {
                                    if (AccelerateDialogueLoad)
                                    {
                                        dlg.AccelerateDialogueLoad(sellaTiaService.get_Table("r_junction").Features[feature_index].sellaTiaID);
                                    }
                                    dlg.Show((IWin32Window)sellaTiaService.GetMainForm());
                                    dlg.ShowFeature(sellaTiaService.get_Table("r_junction").Features[feature_index].sellaTiaID);
                                }
                                else
                                    dlg.Show((IWin32Window)sellaTiaService.GetMainForm());
                            }
                            break;
                        }

                    case "r_reach":
                        {
                            foreach (unEdObvebexReach dlg in System.Windows.Forms.Application.OpenForms.OfType<unEdObvebexReach>())
                            {
                                if (feature_index > -1)
                                {
                                    if (AccelerateDialogueLoad)
                                    {
                                        dlg.AccelerateDialogueLoad(sellaTiaService.get_Table("r_reach").Features[feature_index].sellaTiaID);
                                    }
                                    dlg.ShowFeature(sellaTiaService.get_Table("r_reach").Features[feature_index].sellaTiaID);
                                }
                                bAlreadyOpen = true;
                                break;
                            }
                            if (bAlreadyOpen == false)
                            {
                                unEdObvebexReach dlg = new unEdObvebexReach();
                                if (feature_index > -1)
                                {
                                    if (AccelerateDialogueLoad)
                                    {
                                        dlg.AccelerateDialogueLoad(sellaTiaService.get_Table("r_reach").Features[feature_index].sellaTiaID);
                                    }
                                    dlg.Show((IWin32Window)sellaTiaService.GetMainForm());
                                    dlg.ShowFeature(sellaTiaService.get_Table("r_reach").Features[feature_index].sellaTiaID);
                                }
                                else
                                    dlg.Show((IWin32Window)sellaTiaService.GetMainForm());
                            }
                            break;
                        }

                    case "r_cross_section":
                        {
                            foreach (sellaTiaObvebexCrossSection dlg in System.Windows.Forms.Application.OpenForms.OfType<sellaTiaObvebexCrossSection>())
                            {
                                if (feature_index > -1)
                                {
                                    if (AccelerateDialogueLoad)
                                    {
                                        dlg.AccelerateDialogueLoad(sellaTiaService.get_Table("r_cross_section").Features[feature_index].sellaTiaID);
                                    }
                                    dlg.ShowFeature(sellaTiaService.get_Table("r_cross_section").Features[feature_index].sellaTiaID);
                                }
                                bAlreadyOpen = true;
                                break;
                            }
                            if (bAlreadyOpen == false)
                            {
                                sellaTiaObvebexCrossSection dlg = new sellaTiaObvebexCrossSection();
                                if (feature_index > -1)
                                {
                                    if (AccelerateDialogueLoad)
                                    {
                                        dlg.AccelerateDialogueLoad(sellaTiaService.get_Table("r_cross_section").Features[feature_index].sellaTiaID);
                                    }
                                    dlg.Show((IWin32Window)sellaTiaService.GetMainForm());
                                    dlg.ShowFeature(sellaTiaService.get_Table("r_cross_section").Features[feature_index].sellaTiaID);
                                }
                                else
                                    dlg.Show((IWin32Window)sellaTiaService.GetMainForm());
                            }
                            break;
                        }

                    // The river list takes no feature; an open one is only given focus with
                    // Select.
                    case "c_r_river":
                        {
                            foreach (unEdObvebexRivers dlg in System.Windows.Forms.Application.OpenForms.OfType<unEdObvebexRivers>())
                            {
                                dlg.Select();
                                bAlreadyOpen = true;
                                break;
                            }
                            if (bAlreadyOpen == false)
                            {
                                unEdObvebexRivers dlg = new unEdObvebexRivers();
                                dlg.Show((IWin32Window)sellaTiaService.GetMainForm());
                            }
                            break;
                        }
                }
            }
            catch (Exception ex)
            {
                GlobalWriteError("sellaTiaObvebexMain:ShowDialogueOfObject", ex, "");
            }
        } // ShowDialogueOfObject

        /// <summary>
        /// Builds a small modal prompt on the fly: a client area of 250 by 70, a text box
        /// pre-filled with input, OK at x 90 and Cancel at x 170 (size.Width minus 160 and minus
        /// 80). Enter triggers OK and Esc triggers Cancel through AcceptButton and CancelButton.
        /// Returns the edited text on OK and null otherwise, so an empty string means OK was
        /// pressed with an empty box.
        /// </summary>
        internal static string ShowInputDialog(string input, string title)
        {
            System.Drawing.Size size = new System.Drawing.Size(250, 70);
            Form inputBox = new Form() { StartPosition = FormStartPosition.CenterParent, FormBorderStyle = FormBorderStyle.FixedToolWindow, ClientSize = size, Text = title };

            TextBox textBox = new TextBox();
            textBox.Size = new System.Drawing.Size(size.Width - 10, 23);
            textBox.Location = new System.Drawing.Point(5, 5);
            textBox.Text = input;
            inputBox.Controls.Add(textBox);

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
            if (result == DialogResult.OK)
                return textBox.Text;
            else
                return null;
        }
        #endregion ********** : DIALOGOVE FUNKCE KOMPONENTY ************

        #region ************ LONGPROF RELATED SUBS **********
        /// <summary>
        /// Asks every open long-profile form to reload its data, for example after features it
        /// shows have changed.
        /// </summary>
        internal static void RefreshAllLongProfForms()
        {
            foreach (sellaTiaObvebexLongProfDLL _long_prof in System.Windows.Forms.Application.OpenForms.OfType<sellaTiaObvebexLongProfDLL>())
            {
                _long_prof.RefreshData();
            }
        }
        #endregion ************ LONGPROF RELATED SUBS **********

        #region ************ REFRESH ALL DIALOGUES RELATED SUBS **********
        /// <summary>
        /// Unlike ShowDialogueOfObject, every open form of the matching class is refreshed, not
        /// only the first. feature_name is passed on unchanged, and other table names do nothing.
        /// </summary>
        internal static void RefreshDialogueOfObject(string table_name, string feature_name)
        {
            switch (table_name ?? "")
            {
                case "r_junction":
                    {
                        foreach (unEdObvebexJunction dlg in System.Windows.Forms.Application.OpenForms.OfType<unEdObvebexJunction>())
                        {
                            dlg.RefreshFeatureData(feature_name);
                        }
                        break;
                    }

                case "r_reach":
                    {
                        foreach (unEdObvebexReach dlg in System.Windows.Forms.Application.OpenForms.OfType<unEdObvebexReach>())
                        {
                            dlg.RefreshFeatureData(feature_name);
                        }
                        break;
                    }

                case "r_cross_section":
                    {
                        foreach (sellaTiaObvebexCrossSection dlg in System.Windows.Forms.Application.OpenForms.OfType<sellaTiaObvebexCrossSection>())
                        {
                            dlg.RefreshFeatureData(feature_name);
                        }
                        break;
                    }
            }
        }
        #endregion ************ REFRESH ALL DIALOGUES RELATED SUBS **********

        #region ************ HELP FUNCTIONS RELATED TO DATAGRIDVIEW **********
        /// <summary>
        /// GetClipboardContent returns null when no cells are selected, and then nothing is copied.
        /// </summary>
        internal static void DataGridViewCopyData(DataGridView DataGrid)
        {
            DataObject content = DataGrid.GetClipboardContent();
            if (content == null) { return; }
            // GetText gives the selection as text with tabs between columns and line breaks
            // between rows, the same layout DataGridViewPasteData splits on.
            Clipboard.SetText(content.GetText());
        }

        /// <summary>
        /// Empties a drop-down list bound to a table. Under Mono one SelectedIndex = -1, as a
        /// SelectedValue that is not listed, moves the list to its first row; a second one empties it.
        /// </summary>
        internal static void ClearComboBox(ComboBox box)
        {
            box.SelectedIndex = -1;
            box.SelectedIndex = -1;
        }

        /// <summary>
        /// Pastes clipboard text into DataGrid from the top-left of the current selection. Lines
        /// are rows and tabs separate columns. Values past the last column are dropped, and lines
        /// past the last row are dropped unless boolAddRowsIfNeeded adds rows first. Read-only
        /// cells, and cells whose text already equals the pasted value, are left alone. Any failure
        /// is logged and ends the paste, with cells written before it already changed.
        /// </summary>
        internal static void DataGridViewPasteData(ref DataGridView DataGrid, bool boolAddRowsIfNeeded = false)
        {
            try
            {
                // Splitting on '\r' and '\n' as single characters with RemoveEmptyEntries turns
                // \r\n into one break and drops blank lines, so an empty clipboard gives no lines
                // and the method returns.
                string[] lines = Clipboard.GetText().Split(Environment.NewLine.ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                if (lines.Length < 1)
                    return;

                // A last line holding only spaces or tabs, for example one left by a trailing tab,
                // is removed so it is not pasted as a row of blanks.
                if (lines[lines.Length - 1].Trim().Length < 1)
                {
                    List<string> lsl;
                    lsl = lines.ToList();
                    lsl.RemoveAt(lsl.Count - 1);
                    lines = lsl.ToArray();
                }
                if (lines.Length < 1)
                    return;

                // Row and column minimums are taken separately, giving the top-left corner of the
                // selection's bounding box. Min throws when no cell is selected; the catch logs it
                // and nothing is pasted.
                int row = DataGrid.SelectedCells.Cast<DataGridViewCell>().Select(data => data.RowIndex).ToList().Min();
                int col = DataGrid.SelectedCells.Cast<DataGridViewCell>().Select(data => data.ColumnIndex).ToList().Min();
                DataGridViewCell cell = null;
                int count_available_rows = DataGrid.RowCount - row;
                int needed_rows = lines.Length;
                // Example: a selection starting in row 2 of a 5-row grid with 4 lines to paste
                // leaves 3 rows available, so RowCount grows by 1 to 6.
                if (count_available_rows < needed_rows && boolAddRowsIfNeeded)
                {
                    DataGrid.RowCount = DataGrid.RowCount + (needed_rows - count_available_rows);
                }
                foreach (string line in lines)
                {
                    if (row < DataGrid.RowCount && line.Length > 0)
                    {
                        string[] arrValues = line.Split(new[] { "\t" }, StringSplitOptions.None);
                        for (int i = 0, loopTo = arrValues.Length; i < loopTo; i++)
                        {
                            if (col + i < DataGrid.ColumnCount)
                            {
                                cell = DataGrid[col + i, row];
                                if (!cell.ReadOnly)
                                {
                                    if (cell.Value is null || !string.Equals(cell.Value.ToString(), arrValues[i]))
                                    {
                                        // Convert.ChangeType parses with the current culture into
                                        // the column's ValueType; for example '3,5' becomes 3.5 in
                                        // a double column under a culture that uses ','. Text the
                                        // type cannot take throws into the catch and stops the
                                        // paste.
                                        cell.Value = Convert.ChangeType(arrValues[i], cell.ValueType);
                                    }
                                }
                            }
                        }
                        row = row + 1;
                    }
                }
            }
            catch (Exception ex)
            {
                GlobalWriteError("sellaTiaObvebexMain:DataGridViewPasteData", ex, "");
            }

        }
        #endregion ************ HELP FUNCTIONS RELATED TO DATAGRIDVIEW **********

        #region ********* : UPDATE LANGUAGE FUNCTIONS ************
        /// <summary>
        /// Vrací text uživatelského rozhraní ve správném jazyku.
        /// </summary>
        /// <param name="key_string"></param>
        /// <returns></returns>
        internal static string UpdateLanguageOfItem(string key_string)
        {
            // Puts the module's key prefix before key_string, so 'open_title' is looked up as
            // 'sellaTia.Brararex.Welratia.open_title'.
            return sellaTiaService.GetLanguageCorrectTextOfItem(string.Format("sellaTia.Brararex.Welratia.{0}", key_string));
        }

        /// <summary>
        /// Tato procedura má za úkol nahradit text u všech prvků dialogu textem ve správném jazyku.
        /// </summary>
        /// <param name="frmForm"></param>
        internal static void UpdateLanguageOfForm(Form frmForm)
        {
            // The caption key is prefix.FormName.Text. Each top-level control goes to
            // UpdateControl, which walks nested containers itself. Keys use the form's Name
            // property, so two forms with the same Name share their texts.
            frmForm.Text = sellaTiaService.GetLanguageCorrectTextOfItem(string.Format("sellaTia.Brararex.Welratia.{0}.Text", frmForm.Name));

            Control.ControlCollection control_collection = frmForm.Controls;
            foreach (Control c in control_collection)
            {
                UpdateControl(frmForm.Name, c);
            }
        }
        internal static void UpdateControl(string form_name, Control c)
        {
            // Types are compared exactly with GetType(), so subclasses of these controls are not
            // matched and keep their text, and types not listed here, such as TextBox, are
            // untouched. For these four types the lookup result is assigned directly, without the
            // key comparison the ToolStrip helpers make.
            if ((c.GetType() == typeof(Button)) || (c.GetType() == typeof(Label)) || (c.GetType() == typeof(CheckBox)) || (c.GetType() == typeof(RadioButton)))
            {
                c.Text = sellaTiaService.GetLanguageCorrectTextOfItem(string.Format("sellaTia.Brararex.Welratia.{0}.{1}.Text", form_name, c.Name));
            }
            else if ((c.GetType() == typeof(GroupBox)) || (c.GetType() == typeof(TabPage)))
            {
                // Containers with a caption get their own text first, then their children. All
                // keys use the form name, not the container name, so a control's key does not
                // depend on where it is nested.
                c.Text = sellaTiaService.GetLanguageCorrectTextOfItem(string.Format("sellaTia.Brararex.Welratia.{0}.{1}.Text", form_name, c.Name));
                foreach (Control tmp_control in c.Controls)
                {
                    UpdateControl(form_name, tmp_control);
                }
            }
            else if ((c.GetType() == typeof(Panel)) || (c.GetType() == typeof(SplitContainer)) || (c.GetType() == typeof(SplitterPanel)) || (c.GetType() == typeof(TableLayoutPanel)))
            {
                // Layout containers have no translated caption; only their children are processed.
                foreach (Control tmp_control in c.Controls)
                {
                    UpdateControl(form_name, tmp_control);
                }
            }
            else if (c.GetType() == typeof(DataGridView))
            {
                // A grid whose Tag reads DONOTTRANSLATE keeps its headers. Otherwise only exact
                // DataGridViewTextBoxColumn headers are looked up, and check-box, combo or button
                // columns stay as designed.
                if (((DataGridView)c).Tag is null || !((DataGridView)c).Tag.ToString().Equals("DONOTTRANSLATE"))
                {
                    foreach (DataGridViewColumn dgvcol in ((DataGridView)c).Columns)
                    {
                        if (dgvcol.GetType() == typeof(DataGridViewTextBoxColumn))
                        {
                            ((DataGridViewTextBoxColumn)dgvcol).HeaderText = sellaTiaService.GetLanguageCorrectTextOfItem(string.Format("sellaTia.Brararex.Welratia.{0}.{1}.HeaderText", form_name, dgvcol.Name));
                        }
                    }
                }
            }
            else if (c.GetType() == typeof(TabControl))
            {
                // Tab pages go through UpdateControl, so each page gets its caption and then its
                // controls.
                foreach (TabPage tp in ((TabControl)c).TabPages)
                {
                    UpdateControl(form_name, tp);
                }
            }
            else if ((c.GetType() == typeof(MenuStrip)) | (c.GetType() == typeof(ContextMenuStrip)))
            {
                // Only ToolStripMenuItem entries are translated, with their submenus through
                // UpdateMenuItem; separators and other items are skipped. The | operator evaluates
                // both type tests but gives the same result as ||.
                for (int i = 0, loopTo = ((ToolStrip)c).Items.Count; i < loopTo; i++)
                {
                    if (((ToolStrip)c).Items[i].GetType() == typeof(ToolStripMenuItem))
                        UpdateMenuItem(form_name, (ToolStripMenuItem)(((ToolStrip)c).Items[i]));
                }
            }
            else if (c.GetType() == typeof(ToolStrip))
            {
                // Items of a plain ToolStrip are dispatched by exact type to the matching helper,
                // and item types not listed are skipped.
                for (int i = 0, loopTo = ((ToolStrip)c).Items.Count; i < loopTo; i++)
                {
                    if (((ToolStrip)c).Items[i].GetType() == typeof(ToolStripButton))
                        UpdateButtonItem(form_name, (ToolStripButton)(((ToolStrip)c).Items[i]));
                    else if (((ToolStrip)c).Items[i].GetType() == typeof(ToolStripLabel))
                        UpdateLabelItem(form_name, (ToolStripLabel)(((ToolStrip)c).Items[i]));
                    else if (((ToolStrip)c).Items[i].GetType() == typeof(ToolStripMenuItem))
                        UpdateMenuItem(form_name, (ToolStripMenuItem)(((ToolStrip)c).Items[i]));
                    else if (((ToolStrip)c).Items[i].GetType() == typeof(ToolStripDropDownButton))
                        UpdateDropDownButtonItem(form_name, (ToolStripDropDownButton)(((ToolStrip)c).Items[i]));
                    else if (((ToolStrip)c).Items[i].GetType() == typeof(ToolStripSplitButton))
                        UpdateSplitButtonItem(form_name, (ToolStripSplitButton)(((ToolStrip)c).Items[i]));
                }
            }
        }

        /// <summary>
        /// Text and tooltip are looked up under separate .Text and .ToolTipText keys. Each is
        /// changed only when the lookup returns something other than the key itself, so a result
        /// equal to the key keeps the designer value.
        /// </summary>
        internal static void UpdateButtonItem(string form_name, ToolStripButton tsb)
        {
            string strSearch = string.Format("sellaTia.Brararex.Welratia.{0}.{1}.Text", form_name, tsb.Name);
            string strRes = sellaTiaService.GetLanguageCorrectTextOfItem(strSearch);
            if (!string.Equals(strRes, strSearch))
                tsb.Text = strRes;
            strSearch = string.Format("sellaTia.Brararex.Welratia.{0}.{1}.ToolTipText", form_name, tsb.Name);
            strRes = sellaTiaService.GetLanguageCorrectTextOfItem(strSearch);
            if (!string.Equals(strRes, strSearch))
                tsb.ToolTipText = strRes;
        }
        /// <summary>
        /// Same two lookups and the same key comparison as UpdateButtonItem, applied to a
        /// ToolStripLabel.
        /// </summary>
        internal static void UpdateLabelItem(string form_name, ToolStripLabel tsl)
        {
            string strSearch = string.Format("sellaTia.Brararex.Welratia.{0}.{1}.Text", form_name, tsl.Name);
            string strRes = sellaTiaService.GetLanguageCorrectTextOfItem(strSearch);
            if (!string.Equals(strRes, strSearch))
                tsl.Text = strRes;
            strSearch = string.Format("sellaTia.Brararex.Welratia.{0}.{1}.ToolTipText", form_name, tsl.Name);
            strRes = sellaTiaService.GetLanguageCorrectTextOfItem(strSearch);
            if (!string.Equals(strRes, strSearch))
                tsl.ToolTipText = strRes;
        }
        /// <summary>
        /// Translates a menu item unless its Tag is DONOTTRANSLATE or it is an entry of the MDI
        /// window list. A translated item has its tooltip cleared. Submenus are walked even below
        /// an item that was left untranslated, so the tag does not protect its children.
        /// </summary>
        internal static void UpdateMenuItem(string form_name, ToolStripMenuItem tsi)
        {
            if (tsi.Tag is null || tsi.Tag.ToString() != "DONOTTRANSLATE")
            {
                if (!(tsi.IsMdiWindowListEntry))
                {
                    string strSearch = string.Format("sellaTia.Brararex.Welratia.{0}.{1}.Text", form_name, tsi.Name);
                    string strRes = sellaTiaService.GetLanguageCorrectTextOfItem(strSearch);
                    if (!string.Equals(strRes, strSearch))
                    {
                        tsi.Text = strRes;
                        tsi.ToolTipText = string.Empty;
                    }
                }
            }
            if (tsi.HasDropDownItems)
            {
                for (int i = 0, loopTo = tsi.DropDownItems.Count; i < loopTo; i++)
                {
                    if (tsi.DropDownItems[i].GetType() == typeof(ToolStripMenuItem))
                        UpdateMenuItem(form_name, (ToolStripMenuItem)(tsi.DropDownItems[i]));
                }
            }
        }
        /// <summary>
        /// Text and tooltip are handled as in UpdateButtonItem, then each ToolStripMenuItem of the
        /// drop-down goes through UpdateMenuItem.
        /// </summary>
        internal static void UpdateDropDownButtonItem(string form_name, ToolStripDropDownButton tsddb)
        {
            string strSearch = string.Format("sellaTia.Brararex.Welratia.{0}.{1}.Text", form_name, tsddb.Name);
            string strRes = sellaTiaService.GetLanguageCorrectTextOfItem(strSearch);
            if (!string.Equals(strRes, strSearch))
                tsddb.Text = strRes;
            strSearch = string.Format("sellaTia.Brararex.Welratia.{0}.{1}.ToolTipText", form_name, tsddb.Name);
            strRes = sellaTiaService.GetLanguageCorrectTextOfItem(strSearch);
            if (!string.Equals(strRes, strSearch))
                tsddb.ToolTipText = strRes;
            if (tsddb.DropDownItems is object && tsddb.DropDownItems.Count > 0)
            {
                for (int i = 0, loopTo = tsddb.DropDownItems.Count; i < loopTo; i++)
                {
                    if (tsddb.DropDownItems[i].GetType() == typeof(ToolStripMenuItem))
                        UpdateMenuItem(form_name, (ToolStripMenuItem)(tsddb.DropDownItems[i]));
                }
            }
        }
        /// <summary>
        /// Same steps as UpdateDropDownButtonItem, for a split button.
        /// </summary>
        internal static void UpdateSplitButtonItem(string form_name, ToolStripSplitButton tssb)
        {
            string strSearch = string.Format("sellaTia.Brararex.Welratia.{0}.{1}.Text", form_name, tssb.Name);
            string strRes = sellaTiaService.GetLanguageCorrectTextOfItem(strSearch);
            if (!string.Equals(strRes, strSearch))
                tssb.Text = strRes;
            strSearch = string.Format("sellaTia.Brararex.Welratia.{0}.{1}.ToolTipText", form_name, tssb.Name);
            strRes = sellaTiaService.GetLanguageCorrectTextOfItem(strSearch);
            if (!string.Equals(strRes, strSearch))
                tssb.ToolTipText = strRes;
            if (tssb.DropDownItems is object && tssb.DropDownItems.Count > 0)
            {
                for (int i = 0, loopTo = tssb.DropDownItems.Count; i < loopTo; i++)
                {
                    if (tssb.DropDownItems[i].GetType() == typeof(ToolStripMenuItem))
                        UpdateMenuItem(form_name, (ToolStripMenuItem)(tssb.DropDownItems[i]));
                }
            }
        }
        #endregion ********* : UPDATE LANGUAGE FUNCTIONS ************
        #endregion ***** OBECNE *****

        #region ***** EDITORY ******
        #region ********* MATHEMATICAL RELATED FUNCTIONS **********

        /// <summary>
        /// Plane distance between the X and Y of two points; Z is ignored.
        /// </summary>
        internal static double PointToPointDistance(unEdPoint p1, unEdPoint p2)
        {
            return PointToPointDistance(p1.X, p1.Y, p2.X, p2.Y);
        }
        /// <summary>
        /// Euclidean distance; for example (0,0) to (3,4) gives 5.
        /// </summary>
        internal static double PointToPointDistance(double p1x, double p1y, double p2x, double p2y)
        {
            try
            {
                return System.Math.Sqrt(System.Math.Pow(p1x - p2x, 2d) + System.Math.Pow(p1y - p2y, 2d));
            }
            catch (Exception ex)
            {
                GlobalWriteError("sellaTiaObvebexMain:PointToPointDistance", ex, "");
            }
            return 0d;
        }
        /// <summary>
        /// Length from the first vertex to the last; fewer than two vertices give 0.
        /// </summary>
        internal static double LengthOfPolyline(List<unEdPoint> ListOfPoints)
        {
            return LengthOfPolyline(ListOfPoints, 0, ListOfPoints.Count - 1);
        }
        /// <summary>
        /// Sums the segment lengths from vertex start_index to end_index. An invalid or empty range
        /// returns 0. The result is in coordinate units.
        /// </summary>
        internal static double LengthOfPolyline(List<unEdPoint> ListOfPoints, int start_index, int end_index)
        {
            double length = 0d;
            // The range is checked as a whole: start_index must be below end_index and both must
            // lie inside the list, otherwise 0 is returned, including when start_index equals
            // end_index. Example: (0,0),(3,4),(3,10) with 0 and 2 gives 5 + 6 = 11.
            if (ListOfPoints.Count > 0 && start_index < end_index && start_index > -1 && end_index < ListOfPoints.Count)
            {
                double dx;
                dx = 0d;
                for (int i = start_index; i < end_index; i++)
                {
                    dx = PointToPointDistance(ListOfPoints[i], ListOfPoints[i + 1]);
                    length += dx;
                }
            }
            return length;
        }

        /// <summary>
        /// Returns the distance from PointFrom to the nearest point of the polyline, and writes
        /// that point to PointOn, creating it if PointOn is null. AddressLength receives the length
        /// along the polyline from the first vertex to PointOn, or that length as a percentage of
        /// the whole when IsAddressLengthPercentage is true. With fewer than two vertices the
        /// result is -1 and PointOn and AddressLength are left unchanged.
        /// </summary>
        internal static double PointToPolylineDistance(List<unEdPoint> sVertexes, unEdPoint PointFrom, ref unEdPoint PointOn, ref double AddressLength, bool IsAddressLengthPercentage = true)
        {
            // This procedure calculates the x, y coordinates of the point (on polyline),
            // which is a projection of the selected (point from) to this polyline, if such
            // point exists ON the polyline.
            // In case, that this projection point would be outside the polyline, then
            // it calculates the position of one of the polyline vertexes, which is closer
            // to the selected point.
            double dist = -1d;

            // Nejprve si zjistím, kolik máme v seznamu bodů.
            int lngVertexes = sVertexes.Count;
            if (lngVertexes > 0)
            {
                // Pripravim si promenne, abych nemusel definovat nove promenne v FOR cyklu.
                unEdPoint XcPointOn = new unEdPoint();
                unEdPoint oldPointOn = new unEdPoint();
                double dLineLength = 0d;
                int old_i = -1;

                // The loop runs over segments, one fewer than vertices, so a single vertex gives
                // no segment and old_i stays -1.
                lngVertexes -= 1;
                for (int i = 0, loopTo = lngVertexes; i < loopTo; i++)
                {
                    // V každé iteraci procházím všechny body jednotlivých segmentů
                    // Náš bod "Point_From" tedy vždy promítám na bod (jeho X,Y souřadnice) na některém 
                    // z jednotlivých segmentů v Polyline.
                    dLineLength = System.Math.Abs(PointToLineDistance(sVertexes[i], sVertexes[i + 1], PointFrom, ref XcPointOn));
                    // The absolute value is needed because PointToLineDistance returns a negative
                    // distance when it snaps to a segment end. The first segment always sets the
                    // best; after that only a strictly smaller distance replaces it, so ties keep
                    // the earlier segment.
                    if (object.Equals(i, 0) || dist > dLineLength)
                    {
                        // Nejmenší dLineLength je vlastně dist, kterou hledáme (tedy nejblížší prvek
                        // v l,pl) - je to takový bod, který leží buď na l,pl, tedy není vně od něj, 
                        // nebo pokud je vně, pak je to bod (některý bod vertexes), který je nejblíže PointFrom.
                        dist = dLineLength;

                        // Do proměnné oldPointOn ukladám bod, který je "dočasný"; je to bod
                        // PointFrom promítnutý na nejbližší segment polyline.
                        oldPointOn.Copy(XcPointOn);
                        old_i = i;
                    }
                }
                if (old_i > -1)
                {
                    // This loop was never realized, if the polyline had no points.

                    // PointOn souřadnice - X a Y - Hledáme uvnitř tohoto cyklu, který prochází všechny
                    // liniové segmenty v Polyline.
                    if (PointOn is null)
                    {
                        PointOn = new unEdPoint(oldPointOn);
                    }
                    else
                    {
                        PointOn.Copy(oldPointOn);
                    }

                    // To co chceme zjistit je:
                    // Odkazovací vzdálenost v liniové reprezentaci (nebo v %).
                    dLineLength = 0d;
                    // Example: vertices (0,0),(10,0),(10,10) and PointFrom (12,5). Segment 0 snaps
                    // to (10,0) at about 5.39; segment 1 gives the foot (10,5) at 2. So old_i is
                    // 1, the earlier segments add up to 10, AddressLength is 10 + 5 = 15, and 2 is
                    // returned.
                    if (old_i > 0)
                    {
                        // sečteme délky segmentů před nalezeným segmentem
                        for (int i = 0, loopTo1 = old_i - 1; i <= loopTo1; i++)
                        {
                            dLineLength += PointToPointDistance(sVertexes[i], sVertexes[i + 1]);
                        }
                    }
                    // k tomu pricist projection od last calculated point k PointOn
                    AddressLength = dLineLength + PointToPointDistance(sVertexes[old_i], PointOn);

                    // The percentage divides by the total length, so the example above gives 15 /
                    // 20, or 75. A polyline of zero length makes this 0 / 0, which is NaN.
                    if (IsAddressLengthPercentage)
                    {
                        AddressLength = 100d * (AddressLength / LengthOfPolyline(sVertexes));
                    }
                }
            }

            // Vrátí vzdálenost PointFrom od modifikovaného nebo nemodifikovaného PointOn
            return dist;
        }

        /// <summary>
        /// Projects PP onto the segment from start_point to end_point. The parameter t is the dot
        /// product of PP minus start and end minus start, divided by the squared length. For t in
        /// [0,1], cp is the foot of the perpendicular and the positive distance is returned.
        /// Otherwise cp is set to the nearer end, and the distance to it is returned negated, so
        /// the sign tells callers whether the point projects inside the segment. cp must be
        /// non-null, because only its X and Y are written.
        /// </summary>
        internal static double PointToLineDistance(unEdPoint start_point, unEdPoint end_point, unEdPoint PP, ref unEdPoint cp)
        {
            // Calculates the distance of the point (PP - Point_from) from the line segment, which is 
            // defined by (A,B) - which are the Point_Line_start (start_point) and Point_Line_end (end_point)

            double ds = -1000d;
            double Epsilon1 = 0d;
            double distA = 0d;
            distA = PointToPointDistance(start_point, PP);
            if (distA > Epsilon1)
            {
                distA = PointToPointDistance(end_point, PP);
            }
            if (distA < Epsilon1)
            {
                cp.X = PP.X;
                cp.Y = PP.Y;
                return distA;
            }

            // Vypocteme delku usecky (pomoci funkce PointToPoint...)
            double dab = PointToPointDistance(start_point, end_point);
            if (dab < Epsilon1)
            {
                ds = -1 * PointToPointDistance(start_point, PP);
                cp.X = start_point.X;
                cp.Y = start_point.Y;
                return ds;
            }

            // Pokud je cp na prolikajici primce (usek) v intervalu <0,1>, vraci tato funkce vzdalenost
            // ds = vzdalenost bodu od oresci primky (useku) a cp = bod na primce (souradnice), kde je kolmice.

            // pokud je cp na vně usecky (danem extendu), urci a vrati vzdalenost (ds) k prislusnemu koncovemu bodu,
            // ke kterému je blíže.

            distA = ((PP.X - start_point.X) * (end_point.X - start_point.X) + (PP.Y - start_point.Y) * (end_point.Y - start_point.Y)) / System.Math.Pow(dab, 2d);

            // Example with start (0,0) and end (10,0): PP (4,3) gives t = 40/100 = 0.4, cp (4,0)
            // and 3. PP (13,4) gives t = 1.3, so the branch below picks end (10,0), at 5 against
            // 13.6 from the start, and returns -5. A zero-length segment makes t 0/0, which is
            // NaN; no comparison with NaN holds, so it also goes below.
            if (0d <= distA && distA <= 1d)
            {
                cp.X = start_point.X + distA * (end_point.X - start_point.X);
                cp.Y = start_point.Y + distA * (end_point.Y - start_point.Y);
                ds = PointToPointDistance(cp, PP);
            }
            else
            {
                distA = PointToPointDistance(end_point, PP);
                dab = PointToPointDistance(start_point, PP);

                // If PP is equally far from both ends, end_point is chosen, since only a strictly
                // larger distance to the end selects start_point.
                if (distA > dab)
                {
                    ds = -1 * dab;
                    cp.X = start_point.X;
                    cp.Y = start_point.Y;
                }
                else
                {
                    ds = -1 * distA;
                    cp.X = end_point.X;
                    cp.Y = end_point.Y;
                }
            }

            // DONTTOUCH
            // VRACI ZAPORNOU VZDALENOST !!!

            return ds;
        }

        /// <summary>
        /// Integer-coordinate variant, used by DivideListOfVertexesIntoTwo on coordinates scaled by
        /// 100; start_index and start_index + 1 must both be valid indexes of AB. Vertical and
        /// horizontal segments are handled directly. For others the foot of the perpendicular is
        /// found by trigonometry, rounded to whole units and clamped into the segment's range. cp
        /// receives the resulting point. Unlike the unEdPoint overload, the returned distance is
        /// never negative.
        /// </summary>
        internal static double PointToLineDistance(System.Drawing.Point[] AB, int start_index, System.Drawing.Point PP, ref System.Drawing.Point cp)
        {
            double dac = 0d;
            double dpc = 0d;
            double ds = -1000d;
            int a = 0;
            int b = 0;
            int c = 0;
            int e = 0;
            int f = 0;
            double m1 = 0d;
            double q1 = 0d;
            double q2 = 0d;
            double vzd_ac = 0d;
            double stranai = 0d;
            bool bolHorVer = false;
            // Vertical segment: cp takes the segment's X and PP's Y, moved to the nearer end's Y
            // when PP lies above or below both ends. & binds tighter than |, so the test reads as
            // beyond both ends on one side, or beyond both on the other.
            if (AB[start_index + 1].X == AB[start_index].X)
            {
                cp.X = AB[start_index].X;
                cp.Y = PP.Y;
                if (PP.Y > AB[start_index].Y & PP.Y > AB[start_index + 1].Y | PP.Y < AB[start_index].Y & PP.Y < AB[start_index + 1].Y)
                {
                    if (System.Math.Abs(cp.Y - AB[start_index].Y) < System.Math.Abs(cp.Y - AB[start_index + 1].Y))
                    {
                        cp.Y = AB[start_index].Y;
                    }
                    else
                    {
                        cp.Y = AB[start_index + 1].Y;
                    }
                }
                bolHorVer = true;
            }
            // Horizontal segment, handled the same way on X. If both vertices coincide, both
            // branches run and this one, running second, decides cp.
            if (AB[start_index + 1].Y == AB[start_index].Y)
            {
                cp.X = PP.X;
                if (PP.X > AB[start_index].X & PP.X > AB[start_index + 1].X | PP.X < AB[start_index].X & PP.X < AB[start_index + 1].X)
                {
                    if (System.Math.Abs(cp.X - AB[start_index].X) < System.Math.Abs(cp.X - AB[start_index + 1].X))
                    {
                        cp.X = AB[start_index].X;
                    }
                    else
                    {
                        cp.X = AB[start_index + 1].X;
                    }
                }
                cp.Y = AB[start_index].Y;
                bolHorVer = true;
            }
            // d2 and stranai end up as the squared X and Y differences, so ds is the ordinary
            // Euclidean distance from PP to cp.
            if (bolHorVer)
            {
                double d1 = System.Math.Abs(PP.X - cp.X);
                stranai = System.Math.Abs(PP.X - cp.X);
                double d2 = d1 * stranai;
                stranai = System.Math.Abs(PP.Y - cp.Y);
                ds = System.Math.Abs(PP.Y - cp.Y);
                stranai *= ds;
                ds = System.Math.Sqrt(d2 + stranai);
            }
            else
            {
                // General case: a is the largest Y among PP and both vertices, and b, c and the
                // matching term for the second vertex mirror Y as a - y, so all mirrored values
                // are zero or positive. m is the slope in that mirrored frame and q1 its offset,
                // describing the line m*x - y - q1 = 0.
                a = PP.Y;
                if (AB[start_index].Y > a)
                {
                    a = AB[start_index].Y;
                }
                if (AB[start_index + 1].Y > a)
                {
                    a = AB[start_index + 1].Y;
                }
                b = -(PP.Y - a);
                c = -(AB[start_index].Y - a);
                double m = (-(AB[start_index + 1].Y - a) - c) / (double)(AB[start_index + 1].X - AB[start_index].X);
                m1 = -m;
                q1 = m * AB[start_index].X - c;
                q2 = m1 * PP.X + b + q1;
                // dac is |q2| / sqrt(m*m + 1), the perpendicular distance from PP to the infinite
                // line through the segment. The sign of q2 tells on which side PP lies, and
                // together with the sign of m it picks the direction of the step to the foot. dpc
                // and vzd_ac split dac into X and Y parts by the line's angle.
                dac = System.Math.Abs(q2) / System.Math.Sqrt(m1 * m1 + 1d);
                dpc = System.Math.Sin(System.Math.Atan(System.Math.Abs(m))) * System.Math.Abs(dac);
                vzd_ac = System.Math.Cos(System.Math.Atan(System.Math.Abs(m))) * System.Math.Abs(dac);
                if (m > 0d)
                {
                    if (q2 > 0d)
                    {
                        cp.X = System.Convert.ToInt32(PP.X + dpc);
                        cp.Y = System.Convert.ToInt32(PP.Y + vzd_ac);
                    }
                    else
                    {
                        cp.X = System.Convert.ToInt32(PP.X - dpc);
                        cp.Y = System.Convert.ToInt32(PP.Y - vzd_ac);
                    }
                }
                else if (q2 > 0d)
                {
                    cp.X = System.Convert.ToInt32(PP.X - dpc);
                    cp.Y = System.Convert.ToInt32(PP.Y + vzd_ac);
                }
                else
                {
                    cp.X = System.Convert.ToInt32(PP.X + dpc);
                    cp.Y = System.Convert.ToInt32(PP.Y - vzd_ac);
                }
                e = cp.X;
                f = cp.Y;
                // e and f clamp each coordinate of the rounded foot on its own into the range the
                // segment spans, taking the nearer vertex coordinate when the foot falls outside.
                if (cp.X > AB[start_index].X & cp.X > AB[start_index + 1].X | cp.X < AB[start_index].X & cp.X < AB[start_index + 1].X)
                {
                    if (System.Math.Abs(cp.X - AB[start_index].X) < System.Math.Abs(cp.X - AB[start_index + 1].X))
                    {
                        e = AB[start_index].X;
                    }
                    else
                    {
                        e = AB[start_index + 1].X;
                    }
                }
                if (cp.Y > AB[start_index].Y & cp.Y > AB[start_index + 1].Y | cp.Y < AB[start_index].Y & cp.Y < AB[start_index + 1].Y)
                {
                    if (System.Math.Abs(cp.Y - AB[start_index].Y) < System.Math.Abs(cp.Y - AB[start_index + 1].Y))
                    {
                        f = AB[start_index].Y;
                    }
                    else
                    {
                        f = AB[start_index + 1].Y;
                    }
                }
                // Only when clamping moved the foot is the distance recomputed from the clamped
                // cp. Otherwise ds keeps its starting value of -1000, and the perpendicular
                // distance dac is returned below.
                if (!(e == cp.X) | !(f == cp.Y))
                {
                    cp.X = e;
                    cp.Y = f;
                    double d1 = System.Math.Abs(PP.X - cp.X);
                    stranai = System.Math.Abs(PP.X - cp.X);
                    double d2 = d1 * stranai;
                    stranai = System.Math.Abs(PP.Y - cp.Y);
                    ds = System.Math.Abs(PP.Y - cp.Y);
                    stranai *= ds;
                    ds = System.Math.Sqrt(d2 + stranai);
                }
            }
            if (ds == -1000d)
            {
                return dac;
            }
            return ds;
        }
        /// <summary>
        /// Locates pt on a polyline with a tolerance of 0.01 coordinate units. A vertex hit returns
        /// that vertex's neighbours, with -1 where there is none: before at the first vertex, after
        /// at the last. A segment hit returns the segment's two vertices. No hit, a null or empty
        /// list, or a null pt leaves both at -1. Vertices are tested before segments, so a point at
        /// a vertex never reports a segment.
        /// </summary>
        internal static void PointOnPolyline_PositionInvestigation(List<unEdPoint> sVertexes, unEdPoint pt, ref int vertex_index_before, ref int vertex_index_after)
        {
            vertex_index_before = -1;
            vertex_index_after = -1;
            if (!(sVertexes is null) && sVertexes.Count > 0 && !(pt is null))
            {
                int n = sVertexes.Count;

                // ********************************************************
                // 1)
                // pokud je to identicky vertex, vraci indexy sousednich vertexu
                // pro kazdy vertex (z celeho adresare) to srovnam s puvodnim bodem
                for (int i = 0, loopTo = n - 1; i <= loopTo; i++)
                {
                    if (PointToPointDistance(pt, sVertexes[i]) < 0.01f)
                    {
                        vertex_index_before = i - 1;
                        vertex_index_after = i + 1;
                        if (vertex_index_after == n)
                        {
                            vertex_index_after = -1;
                        }
                        return;
                    }
                }


                // ********************************************************
                // 2)
                // pokud je to bod na segmentu, vraci indexy koncovych vertexu segmentu
                unEdPoint cp = new unEdPoint();
                // The absolute distance is used. A negative value marks a snap to a segment end,
                // and it could be under 0.01 only for a point that already matched a vertex above,
                // so segment hits are in practice points within 0.01 of the segment's interior.
                for (int i = 0, loopTo1 = n - 2; i <= loopTo1; i++)
                {
                    if (System.Math.Abs(PointToLineDistance(sVertexes[i], sVertexes[i + 1], pt, ref cp)) < 0.01f)
                    {
                        // we have found the segment on which was the point written...
                        vertex_index_before = i;
                        vertex_index_after = i + 1;
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Returns how far along the polyline pt lies, measured from the first vertex, using the
        /// indexes from PointOnPolyline_PositionInvestigation. When pt is not on the polyline the
        /// result stays int.MaxValue, the same value as NULL_VALUE. A one-vertex polyline also
        /// gives int.MaxValue, because its single vertex reports -1 on both sides.
        /// </summary>
        internal static double PointOnPolyline_DistanceFromStartingPoint(List<unEdPoint> sVertexes, unEdPoint pt)
        {
            double Adresarova_delka = int.MaxValue;
            int intLB = -1;
            int intLA = -1;
            PointOnPolyline_PositionInvestigation(sVertexes, pt, ref intLB, ref intLA);
            // At least one index is set, so pt is on the polyline. No vertex before means pt is
            // the first vertex (0), and no vertex after means it is the last (the full length).
            if (intLB != -1 | intLA != -1)
            {

                // jsem na V0 a vracim 0
                if (intLB == -1)
                {
                    Adresarova_delka = 0d;
                }
                else if (intLA == -1)
                {
                    Adresarova_delka = LengthOfPolyline(sVertexes);
                }
                else if (intLA - intLB == 2)
                {
                    // Neighbours two apart mean pt sits on vertex intLA - 1, so the answer is the
                    // length up to that vertex. Example: vertices (0,0),(10,0),(10,10) and pt
                    // (10,0) give before 0 and after 2, so the result is 10.
                    Adresarova_delka = LengthOfPolyline(sVertexes, 0, intLA - 1);
                }
                else
                {
                    // tohle je po modifikaci ze dne 26.4.2013
                    if (intLB == 0)
                    {
                        Adresarova_delka = 0d;
                    }
                    else
                    {
                        Adresarova_delka = LengthOfPolyline(sVertexes, 0, intLB);
                    }
                    // pt lies inside segment intLB: the length up to vertex intLB, set by the
                    // branches above, plus the straight distance from that vertex. With the same
                    // vertices, pt (10,4) lies on segment 1, giving 10 + 4 = 14.
                    Adresarova_delka += PointToPointDistance(sVertexes[intLB], pt);
                }
            }
            return Adresarova_delka;
        }

        /// <summary>
        /// Tests every segment of first_list against every segment of second_list with
        /// IntersectionOfTwoLines, ends included. Returns null when nothing crosses; otherwise it
        /// returns the distinct crossing points in the order found, by first-list segment and then
        /// second-list segment. first_list_index receives, for each point, the index of its
        /// first-list segment; it must be non-null when a crossing exists, and entries are
        /// appended, not reset. Parallel segments, even overlapping ones, yield no point.
        /// </summary>
        internal static List<unEdPoint> IntersectionOfTwoPolylines(List<unEdPoint> first_list, List<unEdPoint> second_list, ref List<int> first_list_index)
        {
            List<unEdPoint> vertexes = null;
            unEdPoint sellaTiaPoint = new unEdPoint();
            int listCount_first = first_list.Count - 1;
            int listCount_second = second_list.Count - 1;
            for (int si1 = 0; si1 < listCount_first; si1++)
            {
                for (int si2 = 0; si2 < listCount_second; si2++)
                {
                    if (IntersectionOfTwoLines(first_list[si1], first_list[si1 + 1], second_list[si2], second_list[si2 + 1], ref sellaTiaPoint, true, true))
                    {
                        if (vertexes == null)
                            vertexes = new List<unEdPoint>();
                        unEdPoint new_point = new unEdPoint(sellaTiaPoint.X, sellaTiaPoint.Y, sellaTiaPoint.Z);
                        // A crossing that lands on a shared vertex is found by two adjacent
                        // segments. It is kept only once, provided sellaTiaPoint equality compares
                        // coordinates. The coordinates are rounded to 3 decimals, which helps
                        // those duplicates compare equal.
                        if (!(vertexes.Contains(new_point)))
                        {
                            vertexes.Add(new_point);
                            // tady ukladam index prvniho segmentu prvni polyline ...
                            first_list_index.Add(si1);
                        }
                    }
                }
            }
            return vertexes;
        }

        internal static bool IntersectionOfTwoLines(unEdPoint LineA0, unEdPoint LineA1, unEdPoint LineB0, unEdPoint LineB1, ref unEdPoint intersect_point, bool including_vertexes = true, bool is_line_segment = true)
        {
            // This function searches for the intersection point among
            // two lines, which can be one-segment lines (if is_line_segment = True), or
            // if not, these two lines has their own start and end points.
            // If the parameter including_vertexes = True, the procedure
            // seachres for the intersection not only if the lines are really intersected,
            // but also with vertexes of these two lines.
            bool func_intersection_result = false;
            double intersectx = 0d;
            double intersecty = 0d;
            func_intersection_result = Inner_IntersectionOfTwoLines(LineA0.X, LineA0.Y, LineA1.X, LineA1.Y, LineB0.X, LineB0.Y, LineB1.X, LineB1.Y, ref intersectx, ref intersecty, including_vertexes, is_line_segment);
            // intersect_point is written only on success, and only its X and Y; its Z stays as it
            // was.
            if (func_intersection_result)
            {
                intersect_point.X = intersectx;
                intersect_point.Y = intersecty;
            }
            return func_intersection_result;
        }
        internal static bool Inner_IntersectionOfTwoLines(double start1x, double start1y, double end1x, double end1y, double start2x, double start2y, double end2x, double end2y, ref double intersectx, ref double intersecty, bool including_vertexes = true, bool is_line_segment = true)
        {
            bool func_intersection_result = false;
            // vd is the cross product of the two direction vectors. Zero means the lines are
            // parallel or collinear; false is returned and intersectx and intersecty are left
            // untouched.
            double vd = (end1x - start1x) * (end2y - start2y) - (end1y - start1y) * (end2x - start2x);
            if (!(vd == 0d))
            {
                double u_a = ((start1y - start2y) * (end2x - start2x) - (start1x - start2x) * (end2y - start2y)) / vd;
                double u_b = ((start1y - start2y) * (end1x - start1x) - (start1x - start2x) * (end1y - start1y)) / vd;
                intersectx = System.Math.Round(start1x + u_a * (end1x - start1x), 3);
                intersecty = System.Math.Round(start1y + u_a * (end1y - start1y), 3);

                // we don't only want the solution if this lines intersects
                if (!is_line_segment)
                {
                    func_intersection_result = true; // the solution is found...
                }
                else
                {
                    // we want be sure that if this solution is between vertexes ...
                    if (including_vertexes)
                    {
                        // A closed range: a crossing exactly at an end of either segment counts.
                        // The other branch uses the open range and rejects such touches.
                        if (u_a >= 0d && u_a <= 1d && u_b >= 0d && u_b <= 1d)
                        {
                            func_intersection_result = true;
                        }
                    }
                    else
                    {
                        // or not between vertexes ...
                        if (0d < u_a && u_a < 1d && 0d < u_b && u_b < 1d)
                        {
                            func_intersection_result = true; // the solution is found...
                        }
                    }
                }
            }
            return func_intersection_result;
        }

        /// <summary>
        /// Returns the slope dy/dx with two markers: 0 for a vertical line (equal X, identical
        /// points included) and NaN for a horizontal one. A real slope of 0 cannot come out,
        /// because equal Y is caught first, so 0 always means vertical to AngleOfLine_Smernice and
        /// GetPointOnPerpendicularLine.
        /// </summary>
        internal static double SmernicePrimky(unEdPoint a, unEdPoint b)
        {
            return Inner_SmernicePrimky(a.X, a.Y, b.X, b.Y);
        }
        private static double Inner_SmernicePrimky(double x1, double y1, double x2, double y2)
        {
            double smernice = 0d;
            if (x2 - x1 != 0d)
            {
                if (y2 - y1 != 0d)
                {
                    smernice = (y2 - y1) / (x2 - x1);
                }
                else
                {
                    return double.NaN;
                }
            }
            else
            {
                smernice = 0d;
            }
            return smernice;
        } // Inner_SmernicePrimky

        internal static double AngleOfLine_Smernice(unEdPoint a, unEdPoint b)
        {
            return AngleOfLine_Smernice(a.X, a.Y, b.X, b.Y);
        }
        /// <summary>
        /// Direction from (x1,y1) to (x2,y2) in degrees, counter-clockwise from the +X axis with Y
        /// upwards, in the range [0, 360). Vertical lines give 90 going up and 270 otherwise;
        /// horizontal ones give 0 going right and 180 otherwise. Identical points fall into the
        /// vertical case and give 270.
        /// </summary>
        internal static double AngleOfLine_Smernice(double x1, double y1, double x2, double y2)
        {
            double smernice_angle = double.NaN;
            double smernice = Inner_SmernicePrimky(x1, y1, x2, y2);
            if (smernice == 0d)
            {
                if (y1 < y2)
                {
                    smernice_angle = 90d;
                }
                else
                {
                    smernice_angle = 270d;
                }
            }
            else if (double.IsNaN(smernice))
            {
                if (x1 < x2)
                {
                    smernice_angle = 0d;
                }
                else
                {
                    smernice_angle = 180d;
                }
            }
            else
            {
                // beta is the acute angle to the X axis, and the quadrant comes from the signs of
                // the X and Y differences. Example: (0,0) to (-1,1) has slope -1 and beta 45, X
                // decreases and Y increases, so the result is 180 - 45 = 135.
                double beta = System.Math.Abs(System.Math.Atan(smernice)) * (180d / System.Math.PI);
                if (x1 < x2)
                {
                    if (y1 < y2)
                    {
                        smernice_angle = beta;
                    }
                    else
                    {
                        smernice_angle = 360d - beta;
                    }
                }
                else if (y1 < y2)
                {
                    smernice_angle = 180d - beta;
                }
                else
                {
                    smernice_angle = 180d + beta;
                }
            }
            return smernice_angle;
        } // AngleOfLine_Smernice

        /// <summary>
        /// Interior angle at pb between the directions to pa and to pc, from the law of cosines.
        /// The result is in degrees rounded to one decimal, from 0 to 180, with no sense of turn.
        /// Example: pa (1,0), pb (0,0), pc (0,1) give a = b = 1, c = sqrt(2), cosine 0, so 90.0. If
        /// pa or pc coincides with pb, the division is 0/0 and NaN is returned.
        /// </summary>
        internal static double GetAngleBetweenThreePoints(unEdPoint pa, unEdPoint pb, unEdPoint pc)
        {
            //Strana "a" A-B
            double a = System.Math.Sqrt(System.Math.Pow(pa.X - pb.X, 2d) + System.Math.Pow(pa.Y - pb.Y, 2d));
            //Strana "b" B-C
            double b = System.Math.Sqrt(System.Math.Pow(pc.X - pb.X, 2d) + System.Math.Pow(pc.Y - pb.Y, 2d));
            //Strana "c" A-C
            double c = System.Math.Sqrt(System.Math.Pow(pa.X - pc.X, 2d) + System.Math.Pow(pa.Y - pc.Y, 2d));
            return System.Math.Round(System.Math.Acos((System.Math.Pow(a, 2d) + System.Math.Pow(b, 2d) - System.Math.Pow(c, 2d)) / (2d * a * b)) * (180d / System.Math.PI), 1);
        }

        /// <summary>
        /// Bisector direction, in degrees in [0, 360), of the directions pa to pb and pc to pb,
        /// both taken from AngleOfLine_Smernice. Example: pa (0,0), pb (10,0), pc (10,10): pa to pb
        /// is 0 and pc to pb is 270. Their mean is 135, but they are 270 apart, so 180 is added and
        /// 315 is returned.
        /// </summary>
        internal static double GetAngleBetweenThreePoints_Oriented(unEdPoint pa, unEdPoint pb, unEdPoint pc)
        {
            double uhel2 = 0d;
            double uhel3 = 0d;
            double uhel = 0d;
            uhel = AngleOfLine_Smernice(pa, pb);
            if (uhel < 0d)
            {
                uhel = 360d + uhel;
            }
            uhel2 = AngleOfLine_Smernice(pc, pb);
            if (uhel2 < 0d)
            {
                uhel2 = 360d + uhel2;
            }
            // The mean of the two directions bisects the angle. When they lie more than 180 apart
            // across zero, the mean is turned by 180, so 350 and 10 give 0 rather than 180.
            uhel3 = (uhel + uhel2) / 2d;
            if (System.Math.Abs(uhel - uhel2) > 180d)
            {
                uhel3 += 180d;
            }
            if (uhel3 < 0d)
            {
                uhel3 += 360d;
            }
            if (uhel3 < 0d)
            {
                uhel3 += 360d;
            }
            if (uhel3 >= 360d)
            {
                uhel3 -= 360d;
            }
            if (uhel3 > 360d)
            {
                uhel3 -= 360d;
            }
            return uhel3;
        } // Get_AngleBetweenThreePoints_Oriented

        /// <summary>
        /// Returns a new point at distance from p_on_line, perpendicular to the line from
        /// p_line_from to p_on_line. With Y upwards, a positive distance lands to the right of that
        /// direction and a negative one to the left; zero returns a copy of p_on_line. Z is always
        /// taken from p_on_line.
        /// </summary>
        internal static unEdPoint GetPointOnPerpendicularLine(unEdPoint p_line_from, unEdPoint p_on_line, double distance)
        {
            // pokud je vzdalenost 0, pak vratim kopii bodu p_on_line
            unEdPoint func_p = null;
            if (distance == 0d)
            {
                func_p = new unEdPoint(p_on_line.X, p_on_line.Y, p_on_line.Z);
            }
            else
            {
                double smernice = SmernicePrimky(p_line_from, p_on_line);
                // Marker 0 means vertical (see SmernicePrimky), so the offset is purely along X.
                // Example: (0,0) to (0,5) with distance 2 gives (2,5).
                if (smernice == 0d)
                {
                    if (p_line_from.Y < p_on_line.Y)
                    {
                        func_p = new unEdPoint(p_on_line.X + distance, p_on_line.Y, p_on_line.Z);
                    }
                    else
                    {
                        func_p = new unEdPoint(p_on_line.X - distance, p_on_line.Y, p_on_line.Z);
                    }
                }
                else if (double.IsNaN(smernice))
                {
                    // NaN means horizontal, so the offset is along Y, downwards for a line running
                    // toward +X. Example: (0,0) to (5,0) with distance 2 gives (5,-2).
                    if (p_line_from.X < p_on_line.X)
                    {
                        func_p = new unEdPoint(p_on_line.X, p_on_line.Y - distance, p_on_line.Z);
                    }
                    else
                    {
                        func_p = new unEdPoint(p_on_line.X, p_on_line.Y + distance, p_on_line.Z);
                    }
                }
                else
                {
                    // atan(-1/slope) is the angle of the normal, and distance_x and distance_y are
                    // its parts scaled to distance. atan covers only half a turn, so subtracting
                    // can land on either side. Example: (0,0) to (4,4) with distance 2 gives the
                    // normal angle -45 and the candidate (2.586, 5.414), which lies to the left.
                    double smernice_of_perpendicular_line = System.Math.Atan(-1d / smernice);
                    double distance_x = distance * System.Math.Cos(smernice_of_perpendicular_line);
                    double distance_y = distance * System.Math.Sin(smernice_of_perpendicular_line);
                    // žádaný bod smím posunovat o vypočítanou vzdálenost ve směru normály k této přímce
                    func_p = new unEdPoint(p_on_line.X - distance_x, p_on_line.Y - distance_y, p_on_line.Z);

                    // This point can be in the both ways shifted from the original line...
                    // We have to check it away and we have to shift it to the opposite way...

                    int direction_of_li_pt1 = DirectionOfPointFromLineSegment(p_line_from, p_on_line, func_p);
                    // If the candidate lies on the side opposite to the one the sign of distance
                    // asks for, it is mirrored through p_on_line; the example above becomes
                    // (5.414, 2.586), on the right.
                    if ((distance > 0d && direction_of_li_pt1 == -1) || (distance < 0d && direction_of_li_pt1 == 1))
                    {
                        func_p.X = p_on_line.X + distance_x;
                        func_p.Y = p_on_line.Y + distance_y;
                    }
                }
            }
            return func_p;
        } // GetPointOnPerpendicularLine

        /// <summary>
        /// Sign of the z component of AB x AP. With Y upwards, -1 means P is left of the direction
        /// A to B, 1 means right, and 0 means P is on the infinite line through A and B, not only
        /// on the segment. Example: A (0,0), B (1,0), P (0,1) give Z = 1, so -1. Z coordinates play
        /// no part.
        /// </summary>
        internal static int DirectionOfPointFromLineSegment(unEdPoint A, unEdPoint B, unEdPoint P)
        {
            // podle znamenka vrací a vypočítává, na které straně od úsečky (A - B) se nachází bod (P)
            unEdPoint AB = new unEdPoint(B.X - A.X, B.Y - A.Y, B.Z);
            unEdPoint AP = new unEdPoint(P.X - A.X, P.Y - A.Y, P.Z);

            // apply a cross product and extract the z component 
            // if this value will be zero, then the point P will be on line of the line segment.
            double Z = AB.X * AP.Y - AB.Y * AP.X;
            if (Z > 0d)
            {
                return -1;
            }
            else if (Z < 0d)
            {
                return 1;
            }
            else
            {
                return 0;
            }
        } // DirectionOfPointFromLineSegment

        /// <summary>
        /// Even-odd ray test: it counts polygon edges that straddle test_point's Y and cross that
        /// horizontal at an X below test_point.X; an odd count means inside. The edge from the last
        /// vertex back to the first is always included (j starts at the last index), so the polygon
        /// may be given open or closed. The straddle test makes the two Ys differ, so the division
        /// is never by zero. An empty list returns false.
        /// </summary>
        internal static bool IsPointInPolygon1(List<unEdPoint> polygon, unEdPoint test_point)
        {
            if (polygon is null)
                return false;

            bool oddNodes = false;
            int polyCorners = polygon.Count;
            int j = polyCorners - 1;
            for (int i = 0, loopTo = polyCorners; i < loopTo; i++)
            {
                if ((polygon[i].Y < test_point.Y && polygon[j].Y >= test_point.Y || polygon[j].Y < test_point.Y && polygon[i].Y >= test_point.Y) && polygon[i].X + (test_point.Y - polygon[i].Y) / (polygon[j].Y - polygon[i].Y) * (polygon[j].X - polygon[i].X) < test_point.X)
                {
                    oddNodes = !oddNodes;
                }
                j = i;
            }
            return oddNodes;
        } // IsPointInPolygon1

        /// <summary>
        /// Same even-odd ray test, with two early true results: a vertex equal to test_point, and a
        /// point on a horizontal edge between oldPoint.X and pointD.X when oldPoint.X is the
        /// smaller. The crossing uses &lt;=, where IsPointInPolygon1 uses &lt;.
        /// </summary>
        internal static bool IsPointInPolygon2(List<unEdPoint> polygon, unEdPoint test_point)
        {
            if (polygon is null)
                return false;

            bool inside = false;

            // Starting from the last vertex closes the polygon, as j does in IsPointInPolygon1. An
            // empty list makes Last() throw InvalidOperationException.
            unEdPoint oldPoint = polygon.Last();

            foreach (unEdPoint pointD in polygon)
            {
                if (pointD.X == test_point.X && pointD.Y == test_point.Y)
                    return true;
                if (pointD.Y == oldPoint.Y && test_point.Y == oldPoint.Y && oldPoint.X <= test_point.X && test_point.X <= pointD.X)
                    return true;

                if (pointD.Y < test_point.Y && oldPoint.Y >= test_point.Y || oldPoint.Y < test_point.Y && pointD.Y >= test_point.Y)
                {
                    if (pointD.X + (test_point.Y - pointD.Y) / (oldPoint.Y - pointD.Y) * (oldPoint.X - pointD.X) <= test_point.X)
                    {
                        inside = !inside;
                    }
                }
                oldPoint = pointD;
            }
            return inside;
        } // IsPointInPolygon2

        /// <summary>
        /// Returns the index of the first vertex strictly closer than distance to test_point,
        /// scanning from the start, or -1. When several vertices are in range, the lowest index
        /// wins.
        /// </summary>
        internal static int IsPointInDistanceFromPolylineVertex(List<unEdPoint> polyline, unEdPoint test_point, double distance)
        {
            int lvCount = polyline.Count;
            for (int i = 0, loopTo = lvCount; i < loopTo; i++)
            {
                if (PointToPointDistance(polyline[i], test_point) < distance)
                {
                    return i;
                }
            }
            return -1;
        } // IsPointInDistanceFromPolylineVertex

        /// <summary>
        /// Checks only the two ends: 0 if the first vertex is strictly within distance, otherwise
        /// the last index if that one is, otherwise -1. The first end is checked first, so a short
        /// polyline with both ends in range gives 0. An empty list throws on polyline[0].
        /// </summary>
        internal static int IsPointInDistanceFromPolylineEnd(List<unEdPoint> polyline, unEdPoint test_point, double distance)
        {
            if (PointToPointDistance(polyline[0], test_point) < distance)
            {
                return 0;
            }
            int lvMaxIndex = polyline.Count - 1;
            if (PointToPointDistance(polyline[lvMaxIndex], test_point) < distance)
            {
                return lvMaxIndex;
            }
            return -1;
        } // IsPointInDistanceFromPolylineEnd

        /// <summary>
        /// Straight-line interpolation through (x1,y1) and (x2,y2), evaluated at dx; it
        /// extrapolates when dx lies outside [x1,x2]. Example: (0,10), (10,20) and dx 2.5 give
        /// 12.5. Equal x1 and x2 give NaN.
        /// </summary>
        internal static double LinearInterpolation(double x1, double y1, double x2, double y2, double dx)
        {
            // metoda vraci (dy): dy = y1 + (y2-y1)*(dx-x1)/(x2-x1)
            if (x2 - x1 != 0d)
            {
                return (y2 - y1) / (x2 - x1) * (dx - x1) + y1;
            }
            return double.NaN;
        }

        /// <summary>
        /// Splits the polyline at the point on it nearest to sVertex and moves sVertex onto that
        /// point. V0 gets the vertices up to the start of the chosen segment, followed by that
        /// point; V1 gets the point, followed by the remaining vertices. The search runs on integer
        /// copies scaled by 100, so the split point is rounded to two decimals. With one vertex V0
        /// and V1 are cleared; with none they are left as they are.
        /// </summary>
        internal static void DivideListOfVertexesIntoTwo(List<unEdPoint> sVertexesToDivide, ref unEdPoint sVertex, ref List<unEdPoint> V0, ref List<unEdPoint> V1)
        {
            int i = 0;
            int lngCount = 0;
            double dist = 0d;
            double dLineLength = 0d;
            System.Drawing.Point[] points = null;
            System.Drawing.Point np = default, p = default, XcPointOn = default;
            int lngPointPositionInLine = -1;

            // Nejprve si zjistím, kolik máme v seznamu bodů.
            lngCount = sVertexesToDivide.Count;
            if (lngCount > 0)
            {
                // Pripravim si promenne, abych nemusel definovat nove promenne v FOR cyklu.

                dist = -1d;
                // One slot more than needed: only the first Count slots are filled and read, since
                // PointToLineDistance uses indexes i and i + 1 with i below Count - 1.
                points = new System.Drawing.Point[lngCount + 1];

                // Převedu vstupní seznam objektů sellaTiaPoint do seznamu bodů typu System.Drawing.Point
                // v tomto seznamu jsou souřadnice x a y krát 100...
                for (i = 0; i < lngCount; i++)
                {
                    // Convert.ToInt32 rounds to the nearest integer, with halves going to the even
                    // one. It throws OverflowException once a scaled coordinate leaves the Int32
                    // range, that is beyond about plus or minus 21,474,836 in input units.
                    points[i].X = System.Convert.ToInt32(100d * sVertexesToDivide[i].X);
                    points[i].Y = System.Convert.ToInt32(100d * sVertexesToDivide[i].Y);
                }

                // Převedu daný bod sVertex typu sellaTiaPoint na bod typu System.Drawing.Point
                // v němž je souřadnice x a y krát 100
                p.X = System.Convert.ToInt32(100d * sVertex.X);
                p.Y = System.Convert.ToInt32(100d * sVertex.Y);
                lngCount -= 1;
                lngPointPositionInLine = -1;
                for (i = 0; i < lngCount; i++)
                {
                    // V každé iteraci procházím všechny body jednotlivých segmentů
                    // Náš bod "Point_From" tedy vždy promítám na bod (jeho X,Y souřadnice) na některém 
                    // z jednotlivých segmentů v Polyline.
                    dLineLength = System.Math.Abs(PointToLineDistance(points, i, p, ref XcPointOn));
                    // Ties keep the earlier segment, because only a strictly smaller distance
                    // replaces the best. A point at a shared vertex therefore splits on the
                    // segment that ends at that vertex.
                    if (object.Equals(i, 0) || dist > dLineLength)
                    {
                        // Nejmenší dLineLength je vlastně dist, kterou hledáme (tedy nejblížší prvek
                        // v l,pl) - je to takový bod, který leží buď na l,pl, tedy není vně od něj, 
                        // nebo pokud je vně, pak je to bod (některý bod vertexes), který je nejblíže PointFrom.
                        dist = dLineLength;

                        // Do proměnné np ukladám bod, který je "dočasný"; je to bod p
                        // promítnutý na nejbližší segment polyline.

                        np.X = XcPointOn.X;
                        np.Y = XcPointOn.Y;

                        lngPointPositionInLine = i;
                    }
                }
                if (lngPointPositionInLine > -1)
                {
                    // This loop was never realized, if the polyline had no points.

                    // PointOn souřadnice - X a Y - Hledáme uvnitř tohoto cyklu, který prochází všechny
                    // liniové segmenty v Polyline.
                    sVertex.X = np.X / 100d;
                    // Dividing by 100 turns the integer foot back into input units. sVertex is a
                    // ref parameter, so the caller sees the moved coordinates; its Z is unchanged.
                    sVertex.Y = np.Y / 100d;

                    // this code creates the "BOTTOM" part - the part BEFORE the intersection...
                    unEdPoint[] ur_pt0_points = new unEdPoint[lngPointPositionInLine + 2];
                    // V0 holds vertices 0 to pos plus the split point, pos + 2 items; V1 holds the
                    // split point plus vertices pos + 1 to the end, Count - pos items. Example:
                    // vertices (0,0),(10,0),(10,10) and sVertex (10,4.003) select segment 1 and
                    // move sVertex to (10,4), so V0 = (0,0),(10,0),(10,4) and V1 = (10,4),(10,10).
                    unEdPoint[] ur_pt1_points = new unEdPoint[sVertexesToDivide.Count - lngPointPositionInLine];

                    // this code creates the "TOP" part - the part AFTER the intersection...
                    int li_0 = default;
                    int li_1 = default;
                    li_0 = 0;
                    li_1 = 1;

                    // this code couples intersection point with the last point of ur_pt0_points, and
                    // with the first point of ur_pt1_points ...
                    ur_pt0_points[lngPointPositionInLine + 1] = new unEdPoint(sVertex);
                    // Each list gets its own instance of the split point, so moving the end of one
                    // list later does not move the start of the other.
                    ur_pt1_points[0] = new unEdPoint(sVertex);

                    for (i = 0; i < sVertexesToDivide.Count; i++)
                    {
                        if (i <= lngPointPositionInLine) // this condition is present even for first point
                        {
                            ur_pt0_points[li_0] = new unEdPoint(sVertexesToDivide[i]);
                            li_0 += 1;
                        }
                        else
                        {
                            ur_pt1_points[li_1] = new unEdPoint(sVertexesToDivide[i]);
                            li_1 += 1;
                        }
                    }
                    // V0 and V1 are replaced by new lists rather than filled, so the list objects
                    // the caller passed in stay unchanged on this path.
                    V0 = ur_pt0_points.ToList();
                    V1 = ur_pt1_points.ToList();
                    return;
                }
                V0.Clear();
                V1.Clear();
                return;
            }
            return;
        } // DivideListOfVertexesIntoTwo
        #endregion ********* MATHEMATICAL RELATED FUNCTIONS **********

        #region ***** UNEDSERVICE FUNCTIONS ******
        /// <summary>
        /// Repairs the geometry of the GraphicObject of this feature, which can be broken
        /// after the intersection, divide ... functions are called.
        /// </summary>
        /// <param name="list_of_vertexes"></param>
        /// <param name="f"></param>
        internal static void SetValueOfGraphicObjectVertexes(List<unEdPoint> list_of_vertexes, ref IFeature f, bool refresh_extend = false)
        {
            IGraphicObject graphic_object = f.GraphicObject;
            graphic_object.Vertexes = list_of_vertexes;
            if (refresh_extend)
                graphic_object.ExtendsRefresh();
            f.GraphicObject = graphic_object;
        }
        /// <summary>
        /// Deep copy: each point goes through the unEdPoint copy constructor into a new instance,
        /// so moving a point in the result leaves the points of source_list where they were. A null
        /// source throws.
        /// </summary>
        internal static List<unEdPoint> GetHardCopyOfListOfVertexes(List<unEdPoint> source_list)
        {
            List<unEdPoint> target_list = new List<unEdPoint>();
            for (int target_point = 0, loopTo = source_list.Count; target_point < loopTo; target_point++)
            {
                target_list.Add(new unEdPoint(source_list[target_point]));
            }
            return target_list;
        }
        /// <summary>
        /// Builds a line feature from pt_list through objFactory, gives it the default line style
        /// and adds it to table_name, returning the added feature. If a row with unedid equal to
        /// feature_name already exists, the ID becomes feature_name, an underscore and the table's
        /// current row count; for example R1 in a table of 57 rows becomes R1_57.
        /// </summary>
        internal static IFeature CreateNewLineFeature(string feature_name, List<unEdPoint> pt_list, string table_name)
        {
            IGraphicObject sellatiaGraphicObject = objFactory.GetNewGraphicObject(enumGraphicObjectType.UsekObjekt, pt_list);
            IGraphicObjectStyle sellatiaGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.UsekObjekt);
            IFeature unedfeature = objFactory.GetNewFeature(sellatiaGraphicObject, -1, feature_name);
            unedfeature.Style = sellatiaGraphicObjectStyle;
            // Single quotes are doubled so the name can sit inside the quoted filter literal; a
            // null name is searched as an empty string.
            List<int> selected_index = sellaTiaService.get_Table(table_name).SelectIndexes(string.Format("unedid='{0}'", (feature_name ?? "").Replace("'", "''")));
            if (selected_index != null) // we found another line with same sellatia id - we will create the name another way...
            {
                if (selected_index.Count > 0)
                    unedfeature.sellaTiaID = string.Format("{0}_{1}", feature_name, sellaTiaService.get_Table(table_name).DataTable.Rows.Count);
            }
            sellaTiaService.get_Table(table_name).FeatureAdd(ref unedfeature);
            return unedfeature;
        }
        /// <summary>
        /// Same steps as CreateNewLineFeature, including the renaming of a duplicate ID, for a
        /// single-point geometry built from pt.
        /// </summary>
        internal static IFeature CreateNewPointFeature(string feature_name, unEdPoint pt, string table_name)
        {
            List<unEdPoint> pt_list = new List<unEdPoint>();
            pt_list.Add(pt);
            IGraphicObject sellatiaGraphicObject = objFactory.GetNewGraphicObject(enumGraphicObjectType.POINT, pt_list);
            IGraphicObjectStyle sellatiaGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.POINT);
            IFeature unedfeature = objFactory.GetNewFeature(sellatiaGraphicObject, -1, feature_name);
            unedfeature.Style = sellatiaGraphicObjectStyle;
            List<int> selected_index = sellaTiaService.get_Table(table_name).SelectIndexes(string.Format("unedid='{0}'", (feature_name ?? "").Replace("'", "''")));
            if (selected_index != null) // we found another point with same sellatia id - we will create the name another way...
            {
                if (selected_index.Count > 0)
                    unedfeature.sellaTiaID = string.Format("{0}_{1}", feature_name, sellaTiaService.get_Table(table_name).DataTable.Rows.Count);
            }
            sellaTiaService.get_Table(table_name).FeatureAdd(ref unedfeature);
            return unedfeature;
        }

        /// <summary>
        /// Shows the rename dialog modally over parent_form, with map redrawing held off, then
        /// carries each rename into dependent tables. The table of the first feature decides the
        /// cascade for every pair, so the list should hold features of one table, and
        /// list_of_old_names[i] must belong to lstFeatures[i]. Tables other than c_river, r_reach
        /// and r_cross_section get no cascade. Redrawing is switched back on and a redraw requested
        /// whatever the dialog result.
        /// </summary>
        internal static void RenameListOfFeatures(Form parent_form, ref List<IFeature> lstFeatures, ref List<string> list_of_old_names)
        {
            sellaTiaService.GlobalStopRedrawing = true;
            unedRename RenameForm = new unedRename();
            RenameForm.Name = "sellatiaRename";
            RenameForm.ListofFeaturesToRename = lstFeatures;
            if (RenameForm.ShowDialog(parent_form) == DialogResult.OK)
            {
                list_of_old_names = RenameForm.ListofOldNames;
                if (list_of_old_names is object && list_of_old_names.Count > 0)
                {
                    // no we can change the name of rivers in some tables - especially r_reach and r_cross_section
                    lstFeatures = RenameForm.ListofFeaturesToRename;
                    // lstFeatures is replaced by the dialog's list, and the loop reads the new IDs
                    // from it by the same index as the old names.
                    string strCurrentFeatureType = lstFeatures[0].Parent.Name;
                    for (int names_index = 0, loopTo = list_of_old_names.Count; names_index < loopTo; names_index++)
                    {
                        if ((strCurrentFeatureType == "c_river"))
                        {
                            RenameFeature_River(list_of_old_names[names_index], lstFeatures[names_index].sellaTiaID);
                        }
                        else if ((strCurrentFeatureType == "r_reach"))
                        {
                            RenameFeature_Reach(list_of_old_names[names_index], lstFeatures[names_index].sellaTiaID);
                        }
                        else if ((strCurrentFeatureType == "r_cross_section"))
                        {
                            RenameFeature_CrossSection(list_of_old_names[names_index], lstFeatures[names_index].sellaTiaID);
                        }
                    }
                }
            }
            RenameForm.Close();
            RenameForm.Dispose();
            sellaTiaService.GlobalStopRedrawing = false;
            sellaTiaService.Redraw();
        } // RenameListOfFeatures

        /// <summary>
        /// Rewrites the river's own row in c_river and the c_r_river reference in reaches, cross
        /// sections and junctions from the old river name to the new one. Rows are matched by
        /// exact name, and quotes are doubled for the filter.
        /// </summary>
        internal static void RenameFeature_River(string strOldName, string strNewName)
        {
            int datarows_count = 0;
            foreach (DataRow river in sellaTiaService.get_Table("c_river").DataTable.Select(string.Format("name='{0}'", (strOldName ?? "").Replace("'", "''"))))
                river["name"] = strNewName;
            List<IFeature> selected_features = sellaTiaService.get_Table("r_reach").SelectFeatures(string.Format("c_r_river='{0}'", (strOldName ?? "").Replace("'", "''")));
            if (selected_features is object && selected_features.Count > 0)
            {
                datarows_count = selected_features.Count;
                for (int si = 0, loopTo = datarows_count - 1; si <= loopTo; si++)
                    selected_features[si].DataRow["c_r_river"] = strNewName;
            }

            selected_features = sellaTiaService.get_Table("r_cross_section").SelectFeatures(string.Format("c_r_river='{0}'", (strOldName ?? "").Replace("'", "''")));
            if (selected_features is object && selected_features.Count > 0)
            {
                datarows_count = selected_features.Count;
                for (int si = 0, loopTo1 = datarows_count - 1; si <= loopTo1; si++)
                    selected_features[si].DataRow["c_r_river"] = strNewName;
            }

            selected_features = sellaTiaService.get_Table("r_junction").SelectFeatures(string.Format("c_r_river='{0}'", (strOldName ?? "").Replace("'", "''")));
            if (selected_features is object && selected_features.Count > 0)
            {
                datarows_count = selected_features.Count;
                for (int si = 0, loopTo2 = datarows_count - 1; si <= loopTo2; si++)
                    selected_features[si].DataRow["c_r_river"] = strNewName;
            }
        } // RenameFeature_River
        /// <summary>
        /// Only junction rows hold a reach reference here: their c_r_reach is rewritten from the
        /// old reach ID to the new one, with quotes doubled for the filter.
        /// </summary>
        internal static void RenameFeature_Reach(string strOldName, string strNewName)
        {
            // new names will be OK ...
            List<IFeature> selected_features = sellaTiaService.get_Table("r_junction").SelectFeatures(string.Format("c_r_reach='{0}'", (strOldName ?? "").Replace("'", "''")));
            if (selected_features != null)
            {
                if (selected_features.Count > 0)
                {
                    for (int si = 0, loopTo = selected_features.Count - 1; si <= loopTo; si++)
                        selected_features[si].DataRow["c_r_reach"] = strNewName;
                }
            }
        }
        /// <summary>
        /// Likewise, only the c_r_cross_section column of r_junction is rewritten for a renamed
        /// cross section.
        /// </summary>
        internal static void RenameFeature_CrossSection(string strOldName, string strNewName)
        {
            // new names will be OK ...
            List<IFeature> selected_features = sellaTiaService.get_Table("r_junction").SelectFeatures(string.Format("c_r_cross_section='{0}'", (strOldName ?? "").Replace("'", "''")));
            if (selected_features != null)
            {
                if (selected_features.Count > 0)
                {
                    for (int si = 0, loopTo = selected_features.Count - 1; si <= loopTo; si++)
                        selected_features[si].DataRow["c_r_cross_section"] = strNewName;
                }
            }
        }

        /// <summary>
        /// Returns the positions in ListOfCrossingPoints whose system feature is the given line,
        /// matched by table name and sellaTia ID with ordinal, case-sensitive comparison. Returns
        /// null, not an empty list, when the list is missing, empty or has no match, so callers
        /// must test for null.
        /// </summary>
        internal static List<int> GetIndexesOfCrossingPointsOnLine(IFeature system_line_feature)
        {
            if (ListOfCrossingPoints != null && ListOfCrossingPoints.Count > 0)
            {
                List<int> list_of_selected_crossing_points_indexes = null;
                for (int i = 0, loopTo = ListOfCrossingPoints.Count; i < loopTo; i++)
                {
                    if ((string.Equals(ListOfCrossingPoints[i].system_feature_table, system_line_feature.Parent.Name))
                        && (string.Equals(ListOfCrossingPoints[i].system_feature_sellatia_id, system_line_feature.sellaTiaID)))
                    {
                        if (list_of_selected_crossing_points_indexes == null)
                            list_of_selected_crossing_points_indexes = new List<int>();
                        list_of_selected_crossing_points_indexes.Add(i);
                    }
                }
                return list_of_selected_crossing_points_indexes;
            }
            else
                return null;
        }
        #endregion ***** UNEDSERVICE FUNCTIONS ******
        #endregion ***** EDITORY ******
    }
}
