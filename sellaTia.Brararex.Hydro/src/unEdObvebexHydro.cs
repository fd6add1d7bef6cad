using System;
using System.Collections.Generic;
using sellaTia.TypeLib;
using System.Windows.Forms;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Linq;

namespace sellaTia.Brararex.Hydro
{
    /// <summary>
    /// Hlavní třída pluginu ObvebexHydro
    /// </summary>
    public class unEdObvebexHydro : IPlugin
    {
        /// <summary>
        /// Replaced in the constructor by the localised text for the key built from strBaseName,
        /// once the service is available.
        /// </summary>
        private string strPluginName = "BraraRex - srážko-odtokový děj";
        /// <summary>
        /// Every menu item and button name starts with this prefix. ButtonAndMenuItem_Click strips
        /// it and switches on the rest, so the suffixes used in AddMenuItems and AddButtonItems
        /// must match the case labels there.
        /// </summary>
        private string strBaseName = "PlugIn_OBVEBEX_HYDRO";    // Base name for ToolStripMenuItems and ToolStripButtons
        /// <summary>
        /// Layers whose features this plug-in edits through its own dialogues. RunFunction accepts
        /// only these table names.
        /// </summary>
        private string[] arrTableNameDialogue = new string[] { "rain_gauge", "uzlovy_vtok", "povodi" };

        /// <summary>
        /// Konstruktor - inicializace pluginu 
        /// </summary>
        public unEdObvebexHydro()
        {
            // Setup runs only while the shared service is still null. A second instance made after
            // that adds no menus or buttons and keeps the built-in plug-in name.
            if (sellaTiaObvebexMain.sellaTiaService == null)
            {
                sellaTiaObvebexMain.CreateInstanceOfUnEdService();
                if (sellaTiaObvebexMain.sellaTiaService != null)
                {
                    // The key has the form "unEd.unEdMDIForm.PlugIn_OBVEBEX_HYDRO.Text".
                    this.strPluginName = sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem(string.Format("unEd.unEdMDIForm.{0}.Text", this.strBaseName));

                    foreach (Control c in sellaTiaObvebexMain.sellaTiaService.GetMainForm().Controls)
                    {
                        // Exact type comparison, so controls derived from MenuStrip or ToolStrip
                        // are not matched here.
                        if (c.GetType() == typeof(MenuStrip))
                        {
                            // Get a handle to the MenuStrip and call the AddMenuItems event.
                            this.AddMenuItems((MenuStrip)c);
                        }
                        else if (c.GetType() == typeof(ToolStrip))
                        {
                            // Get a handle to the ToolStrip and call the AddButtonItems event.
                            this.AddButtonItems((ToolStrip)c);
                        }
                        else if (c.GetType() == typeof(Panel) && c.Name.Equals("PanelForToolStrips") && c.HasChildren == true)
                        {
                            // Get a handle to the Panel and call the AddButtonItems event.
                            if (c.Controls.ContainsKey(this.strBaseName))
                                c.Controls.RemoveByKey(this.strBaseName);

                            // The new strip is placed right after the existing ones: the first
                            // control's Left plus the widths of all controls. For example, Left 0
                            // and strips 120 and 80 wide put it at 200. Any strip of ours is
                            // removed first, so it is not counted in this sum.
                            int iLeft = 0;
                            if (c.HasChildren)
                                iLeft = c.Controls[0].Left;
                            foreach (Control c1 in c.Controls)   // prohledav sve Controly ma Panelu ToolStripu
                            {
                                iLeft += c1.Width;
                            }
                            ToolStrip tsStrip = new ToolStrip();
                            tsStrip.Name = this.strBaseName;
                            this.AddButtonItems(tsStrip);
                            // With Dock None, Top and Left set below decide the position instead
                            // of the panel's docking.
                            tsStrip.Dock = DockStyle.None;
                            tsStrip.AutoSize = true;
                            c.Controls.Add(tsStrip);
                            tsStrip.Top = 0;
                            tsStrip.Left = iLeft;   // calc how many Pixels is ocupated with other Controls
                        }
                    }
                    // Settings are loaded only on this first-instance path, after the menus and
                    // buttons exist.
                    sellaTiaObvebexMain.LoadApplicationSettings();  // NACITANI HODNOT Z KONFIG. SOUBORU
                }
            }
        }


        #region IPlugin Members
        /// <summary>
        /// Jméno souboru tohoto pluginu
        /// </summary>
        public string AssemblyName
        {
            get
            {
                // Returns only the file name of the plug-in DLL, without its folder.
                return new FileInfo(Assembly.GetExecutingAssembly().Location).Name;
            }
        }

        /// <summary>
        /// Jméno pluginu
        /// </summary>
        public string Name
        {
            get { return this.strPluginName; }
        }

        /// <summary>
        /// Událost, když na pracovní ploše uživatel stiskne tlačítko myši
        /// </summary>
        /// <param name="sender">Instance sender třídy MouseEventArgs</param>
        /// <param name="e">Instance e třídy MouseEventArgs</param>
        /// <param name="mode">Pracovní mod enumWorkingMode</param>
        /// <param name="no_pixels_in_m">Aktuální zvetšení (pocet pixelu v jednom metru v reálné délce)</param>
        /// <param name="coor">Reálná souřadnice windows myši na plněnce</param>
        /// <param name="list_of_tables">Seznam vrstev sloužící k editaci souboru bez nutnosti jiné vrstvy vypínat</param>
        /// <returns>True když je zpracován stisk tlačítka myši</returns>
        public Boolean Event_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e, enumWorkingMode mode, double no_pixels_in_m, unEdPoint coor, List<string> list_of_tables)
        {
            return false;
        }

        /// <summary>
        /// Událost, když na pracovní ploše uživatel pohne myší
        /// </summary>
        /// <param name="sender">Instance sender třídy MouseEventArgs</param>
        /// <param name="e">Instance e třídy MouseEventArgs</param>
        /// <param name="mode">Pracovní mod enumWorkingMode</param>
        /// <param name="no_pixels_in_m">Aktuální zvetšení (pocet pixelu v jednom metru v reálné délce)</param>
        /// <param name="coor">Reálná souřadnice windows myši na plněnce</param>
        /// <param name="list_of_tables">Seznam vrstev sloužící k editaci souboru bez nutnosti jiné vrstvy vypínat</param>
        /// <returns>True když je zpracován pohyb myši</returns>
        public Boolean Event_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e, enumWorkingMode mode, double no_pixels_in_m, unEdPoint coor, List<string> list_of_tables)
        {
            return false;
        }

        /// <summary>
        /// Událost, když na pracovní ploše uživatel uvolní tlačítko myši
        /// </summary>
        /// <param name="sender">Instance sender třídy MouseEventArgs</param>
        /// <param name="e">Instance e třídy MouseEventArgs</param>
        /// <param name="mode">Pracovní mod enumWorkingMode</param>
        /// <param name="no_pixels_in_m">Aktuální zvetšení (pocet pixelu v jednom metru v reálné délce)</param>
        /// <param name="coor">Reálná souřadnice windows myši na plněnce</param>
        /// <param name="list_of_tables">Seznam vrstev sloužící k editaci souboru bez nutnosti jiné vrstvy vypínat</param>
        /// <returns>True když je zpracováno uvolnění tlačítka myši</returns>
        public Boolean Event_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e, enumWorkingMode mode, double no_pixels_in_m, unEdPoint coor, List<string> list_of_tables)
        {
            // Stays false unless a feature was found and its dialogue opened. The caller treats
            // true as the mouse-up being handled.
            Boolean bMouseUp = false;

            try
            {
                if (sellaTiaObvebexMain.sellaTiaService != null)
                {
                    // Only a left click in info mode opens a dialogue. Other buttons and modes
                    // fall through with false.
                    if (e.Button == MouseButtons.Left && mode == enumWorkingMode.wmInfo)
                    {
                        // The pick tolerance is 5 screen pixels converted to map metres. At 2
                        // pixels per metre it is 2.5 m. A zero scale gives an infinite tolerance.
                        double dMaxDistanceInMap = 5 / no_pixels_in_m;   // je 5 pixelu pro blizkou vzdalenost od uzlu
                        
                        unEdPoint poHandle = new unEdPoint();
                        int iFeatureIndex = -1;
                        // Starts far beyond the tolerance. If the layer is not in list_of_tables,
                        // no search runs and the hit test below fails.
                        double dClosest = 1000 * dMaxDistanceInMap;

                        // Layers are tried in a fixed priority: rain gauge, then point inflow,
                        // then catchment. The first hit wins, even if a lower-priority feature is
                        // nearer.
                        if (list_of_tables.Contains("rain_gauge"))
                            dClosest = sellaTiaObvebexMain.sellaTiaService.GetClosestDistance("rain_gauge", coor, dMaxDistanceInMap, ref poHandle, ref iFeatureIndex, false);
                        // Both conditions are needed. The distance alone does not prove a feature
                        // index was returned.
                        if (dClosest < dMaxDistanceInMap && iFeatureIndex > -1)
                        {  // vrstva rain_gauge je v editaci
                            sellaTiaObvebexMain.ShowDialogueOfObject("rain_gauge", iFeatureIndex);
                            bMouseUp = true;
                        }
                        else
                        {  // hledání nebylo úspěšné, hledám pro dalši vrstvu či je chyba
                            // The distance and index are reset before each further layer, so a
                            // near miss on the previous layer cannot pass the test.
                            dClosest = 1000 * dMaxDistanceInMap;
                            iFeatureIndex = -1;
                            if (list_of_tables.Contains("uzlovy_vtok"))
                                dClosest = sellaTiaObvebexMain.sellaTiaService.GetClosestDistance("uzlovy_vtok", coor, dMaxDistanceInMap, ref poHandle, ref iFeatureIndex, false);
                            if (dClosest < dMaxDistanceInMap && iFeatureIndex > -1)
                            {  // vrstva uzlovy_vtok je v editaci
                                sellaTiaObvebexMain.ShowDialogueOfObject("uzlovy_vtok", iFeatureIndex);
                                bMouseUp = true;
                            }
                            else
                            {  // hledání nebylo úspěšné, hledám pro dalši vrstvu či je chyba
                                dClosest = 1000 * dMaxDistanceInMap;
                                iFeatureIndex = -1;
                                if (list_of_tables.Contains("povodi"))
                                    dClosest = sellaTiaObvebexMain.sellaTiaService.GetClosestDistance("povodi", coor, dMaxDistanceInMap, ref poHandle, ref iFeatureIndex, false);
                                if (dClosest < dMaxDistanceInMap && iFeatureIndex > -1)
                                {  // vrstva povodi je v editaci
                                    sellaTiaObvebexMain.ShowDialogueOfObject("povodi", iFeatureIndex);
                                    bMouseUp = true;
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception vyjimka)
            {
                // Errors are logged and swallowed; the event then reports false.
                sellaTiaObvebexMain.GlobalWriteError("unEdObvebexHydro:Event_MouseUp", vyjimka, "");
            }
            return bMouseUp;
        }

        /// <summary>
        /// Událost, když se vykreslí pozadí pracovní plochy
        /// </summary>
        /// <param name="hDc">Handle k instanci s.r. třídy</param>
        /// <param name="drawRect">Vykreslovaci okno v logickych jednotkach. Je-li null, pak použij všechno.</param>
        /// <param name="canvasZoomRect">Oblast grafu v logických jednotkach na displeji (tj. vnitřní obdelník bez rámeček popisků a os)</param>
        /// <param name="canvasMarginXY">Okraje oblasti grafu v logických jednotkách</param>
        /// <param name="canvasScaleRate">Aktuální zvetšení (pocet pixelu v jednom metru v reálné délce)</param>
        /// <returns></returns> 
        public Boolean RedrawBackground(Graphics hDc, Rectangle drawRect, Rectangle canvasZoomRect, Point canvasMarginXY, double canvasScaleRate)
        {
            return false;
        }

        /// <summary>
        /// Událost, když se vykreslí popředí pracovní plochy
        /// </summary>
        /// <param name="hDc">Handle k instanci s.r. třídy</param>
        /// <param name="drawRect">Vykreslovaci okno v logickych jednotkach. Je-li null, pak použij všechno.</param>
        /// <param name="canvasZoomRect">Oblast grafu v logických jednotkach na displeji (tj. vnitřní obdelník bez rámeček popisků a os)</param>
        /// <param name="canvasMarginXY">Okraje oblasti grafu v logických jednotkách</param>
        /// <param name="canvasScaleRate">Aktuální zvetšení (pocet pixelu v jednom metru v reálné délce)</param>
        /// <returns></returns> 
        public Boolean RedrawForeground(Graphics hDc, Rectangle drawRect, Rectangle canvasZoomRect, Point canvasMarginXY, double canvasScaleRate)
        {
            return false;
        }

        /// <summary>
        /// Funkce, která se zavolá odněkud shora, aby se zavolala akce
        /// </summary>
        /// <param name="function_name">Jméno funkce, která se má zavolat. Lze definovat vlastní jména uvnitř pluginu. Může to být třeba i specifický tag od Buttonu v Panelu.</param>
        /// <param name="parameters">Pole parametrů pro funkci</param>
        /// <returns>Hodnota true když výsledek proběhl bez problémů</returns>
        public bool RunFunction(string function_name, params object[] parameters)
        {
            bool bResult = false;
            // Dispatch is by exact, case-sensitive name. Unknown names return false.
            if (function_name.Equals("UpdateData_FromPropertyGrid"))
            {  // funkce PropertyGridu, která signalizuje update hodnot vlastností
                // Expects the table name and the feature's unEdID. Any other count is ignored.
                if (parameters != null && parameters.Count() == 2)
                {
                    string strTableName = parameters[0].ToString();
                    if (arrTableNameDialogue.Contains<string>(strTableName))
                    {  // nekontroluju, zda editace je již aktivovaná
                        string strUNEDID = parameters[1].ToString();
                        // An empty ID is rejected, so no refresh is made without a feature to
                        // match.
                        if (strUNEDID.Length > 0)
                        {
                            sellaTiaObvebexMain.RefreshDialogueOfObject(strTableName, strUNEDID);
                            bResult = true;
                        }
                    }
                }
            }
            else if (function_name.Equals("CanBeEditedByDialogue"))
            {  // funkce PropertyGridu, která vyzaduje, aby plugin provedl kontrolu, zda lze feature editovat podle dialogu
                // Answers true for any of the three dialogue tables. No check is made on the
                // feature or the edit state.
                if (parameters != null && parameters.Count() == 1)
                {
                    string strTableName = parameters[0].ToString();
                    if (arrTableNameDialogue.Contains<string>(strTableName))
                    {  // nekontroluju, zda editace je již aktivovaná
                        bResult = true;
                    }
                }
            }
            else if (function_name.Equals("EditByDialogue"))
            {  // funkce PropertyGridu, která vyzaduje, aby se editoval dialog feature
                if (parameters != null && parameters.Count() == 2)
                {
                    string strTableName = parameters[0].ToString();
                    if (arrTableNameDialogue.Contains<string>(strTableName))
                    {  // nekontroluju, zda editace je již aktivovaná
                        string strUNEDID = parameters[1].ToString();
                        if (strUNEDID.Length > 0)
                        {
                            // The feature is looked up by ID to get its index. The index is then
                            // used to read the Features list and compare IDs again, so the
                            // dialogue opens only when index and ID refer to the same feature.
                            int iIndex = sellaTiaObvebexMain.sellaTiaService.get_Table(strTableName).get_Feature(strUNEDID).Index;
                            if (sellaTiaObvebexMain.sellaTiaService.get_Table(strTableName).Features[iIndex].sellaTiaID.Equals(strUNEDID))
                            {  // prvek pod podle jeho indexu má totožné jméno
                                sellaTiaObvebexMain.ShowDialogueOfObject(strTableName, iIndex);
                                bResult = true;
                            }
                        }
                    }
                }
            }
            return bResult;
        }

        #endregion

        #region Help events

        /// <summary>
        /// Přidávání ToolStripMenuItems do hlavního menu unEd
        /// </summary>
        /// <param name="ms">MenuStrip pro který se mají volat ToolStripMenuItems</param>
        private void AddMenuItems(MenuStrip ms)
        {
            try
            {
                // Our items go under the host's Edit menu, keyed "mnuEdit".
                ToolStripMenuItem menuItem1 = (ToolStripMenuItem)ms.Items["mnuEdit"]; // vlastni editace, kam se ulozi
                // mazani polozek
                if (menuItem1.DropDownItems.ContainsKey(this.strBaseName + "_Catchment"))
                    menuItem1.DropDownItems.RemoveByKey(this.strBaseName + "_Catchment");
                // Items with the same key are removed before insertion, so repeated calls do not
                // add duplicates.
                if (menuItem1.DropDownItems.ContainsKey(this.strBaseName + "_NodeInflow"))
                    menuItem1.DropDownItems.RemoveByKey(this.strBaseName + "_NodeInflow");
                if (menuItem1.DropDownItems.ContainsKey(this.strBaseName + "_RainGauge"))
                    menuItem1.DropDownItems.RemoveByKey(this.strBaseName + "_RainGauge");

                // IndexOfKey returns -1 when the separator is missing. The items are then inserted
                // at the top, at positions 0, 1 and 2.
                int iPositionIndex = menuItem1.DropDownItems.IndexOfKey("mnuEditSeparator"); // vlozeni editace
                int iIndex = iPositionIndex; // vkladani za polozku oddělovac
                // The items are inserted in sequence right after the separator: catchment, point
                // inflow, rain gauge.
                ToolStripMenuItem miExtraMenuItem = new ToolStripMenuItem("Povodí", null, new EventHandler(this.ButtonAndMenuItem_Click));
                miExtraMenuItem.Name = this.strBaseName + "_Catchment";
                menuItem1.DropDownItems.Insert(iIndex + 1, miExtraMenuItem);
                miExtraMenuItem = new ToolStripMenuItem("Bodový vtok", null, new EventHandler(this.ButtonAndMenuItem_Click));
                miExtraMenuItem.Name = this.strBaseName + "_NodeInflow";
                menuItem1.DropDownItems.Insert(iIndex + 2, miExtraMenuItem);
                miExtraMenuItem = new ToolStripMenuItem("Srážkoměr", null, new EventHandler(this.ButtonAndMenuItem_Click));
                miExtraMenuItem.Name = this.strBaseName + "_RainGauge";
                menuItem1.DropDownItems.Insert(iIndex + 3, miExtraMenuItem);


                // Only a removal is done in the View menu; nothing is added back.
                menuItem1 = (ToolStripMenuItem)ms.Items["mnuView"];     // Nabídka zobrazit
                if (menuItem1.DropDownItems.ContainsKey(this.strBaseName + "_View_Hydro"))
                    menuItem1.DropDownItems.RemoveByKey(this.strBaseName + "_View_Hydro");

                menuItem1 = (ToolStripMenuItem)ms.Items["mnuTools"];    // Nabídka nastroje
                                                                      // mazani polozek
                if (menuItem1.DropDownItems.ContainsKey(this.strBaseName + "_Tools_Hydro"))
                    menuItem1.DropDownItems.RemoveByKey(this.strBaseName + "_Tools_Hydro");  // zde je název pro klíč položky

                // Tools items go after "mnuToolsSeparator": the block-rain database first, then
                // the isoline submenu.
                iPositionIndex = menuItem1.DropDownItems.IndexOfKey("mnuToolsSeparator"); // vlozeni za polozku oddělovac
                iIndex = iPositionIndex;
                miExtraMenuItem = new ToolStripMenuItem("Databáze blokových dešťů", null, new EventHandler(ButtonAndMenuItem_Click));
                miExtraMenuItem.Name = strBaseName + "_BlockRainDB";
                menuItem1.DropDownItems.Insert(iIndex + 1, miExtraMenuItem);


                // The parent item also has the click handler, but its name has no case in the
                // switch, so clicking it does nothing. Only its two sub-items act.
                miExtraMenuItem = new ToolStripMenuItem("SF izolinie", null, new EventHandler(ButtonAndMenuItem_Click));
                miExtraMenuItem.Name = strBaseName + "_SFIsolines";
                ToolStripMenuItem miExtraMenuItem1 = new ToolStripMenuItem("Tvorba", null, new EventHandler(ButtonAndMenuItem_Click));
                miExtraMenuItem1.Name = strBaseName + "_SFIsolines_Dialogue";
                miExtraMenuItem.DropDownItems.Add(miExtraMenuItem1);
                miExtraMenuItem1 = new ToolStripMenuItem("Přiřazení", null, new EventHandler(ButtonAndMenuItem_Click));
                miExtraMenuItem1.Name = strBaseName + "_SFIsolines_Assignment";
                miExtraMenuItem.DropDownItems.Add(miExtraMenuItem1);
                // Only the parent is inserted; its sub-items travel with it.
                menuItem1.DropDownItems.Insert(iIndex + 2, miExtraMenuItem);             
            }
            catch (Exception vyjimka)
            {
                sellaTiaObvebexMain.GlobalWriteError("unEdObvebexSrazky:AddMenuItems", vyjimka, "");
            }
        }

        /// <summary>
        /// Přidávání ToolStripButtons do hlavního menu unEd
        /// </summary>
        /// <param name="ts">ToolStrip pro který se mají volat ToolStripButtons</param>
        private void AddButtonItems(ToolStrip ts)
        {
            try
            {
                // The same remove-then-add pattern makes this call repeatable on the same strip.
                if (ts.Items.ContainsKey(this.strBaseName + "_Catchment"))
                    ts.Items.RemoveByKey(this.strBaseName + "_Catchment");
                ToolStripItem tsbItem = ts.Items.Add("Povodí", Properties.Resources.info_edit_catchment.ToBitmap(), new EventHandler(this.ButtonAndMenuItem_Click));
                tsbItem.Name = this.strBaseName + "_Catchment";
                // Items.Add appends, so the last item is the one just added. The tooltip therefore
                // repeats its text, which stays hidden by the image-only style.
                tsbItem.ToolTipText = ts.Items[ts.Items.Count - 1].Text;
                tsbItem.DisplayStyle = ToolStripItemDisplayStyle.Image;
              
                if (ts.Items.ContainsKey(this.strBaseName + "_NodeInflow"))
                    ts.Items.RemoveByKey(this.strBaseName + "_NodeInflow");
                tsbItem = ts.Items.Add("Bodový vtok", Properties.Resources.info_edit_node_inflow.ToBitmap(), new EventHandler(this.ButtonAndMenuItem_Click));
                tsbItem.Name = this.strBaseName + "_NodeInflow";
                tsbItem.ToolTipText = ts.Items[ts.Items.Count - 1].Text;
                tsbItem.DisplayStyle = ToolStripItemDisplayStyle.Image;
              
                if (ts.Items.ContainsKey(this.strBaseName + "_RainGauge"))
                    ts.Items.RemoveByKey(this.strBaseName + "_RainGauge");
                tsbItem = ts.Items.Add("Srážkoměr", Properties.Resources.info_edit_gauge.ToBitmap(), new EventHandler(this.ButtonAndMenuItem_Click));
                tsbItem.Name = this.strBaseName + "_RainGauge";
                tsbItem.ToolTipText = ts.Items[ts.Items.Count - 1].Text;
                tsbItem.DisplayStyle = ToolStripItemDisplayStyle.Image;

            }
            catch (Exception vyjimka)
            {
                sellaTiaObvebexMain.GlobalWriteError("unEdObvebexHydro:AddButtonItems", vyjimka, "");
            }
        }


        /// <summary>
        /// Spouštění funkcionality podle jména tlačítka či položky menu
        /// </summary>
        /// <param name="sender">Sender, od koho se právě přichází, když je to ToolStripMenuItem</param>
        /// <param name="e">Kontrolní parametry akceptané unEd</param>
        private void ButtonAndMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                // Every button and menu action is gated on the licence. Without it, clicks
                // silently do nothing.
                if (sellaTiaObvebexMain.sellaTiaService != null && sellaTiaObvebexMain.sellaTiaService.IsModuleLicenced((int)enumModuleIDs.BrararexHydro))
                {
                    string strButtonName = string.Empty;
                    // Only these three sender types give a name. Any other sender leaves the name
                    // empty and nothing runs.
                    if (sender.GetType() == typeof(ToolStripMenuItem))   // tlačítka jsou jmenována podle plného názvu
                    {
                        strButtonName = ((ToolStripMenuItem)sender).Name;
                    }
                    else if (sender.GetType() == typeof(ToolStripButton))
                    {
                        strButtonName = ((ToolStripButton)sender).Name;
                    }
                    else if (sender.GetType() == typeof(ToolStripSplitButton))
                    {
                        strButtonName = ((ToolStripSplitButton)sender).Name;
                    }
                    // Only names carrying our prefix are handled. The remainder, such as
                    // "_Catchment", selects the action.
                    if (strButtonName.Length > 0 && strButtonName.Substring(0, strBaseName.Length).Equals(this.strBaseName))
                    {
                        strButtonName = strButtonName.Substring(this.strBaseName.Length);

                        switch (strButtonName)
                        {
                            case "_Catchment":
                                // Index -1 opens the dialogue with no feature chosen from the map.
                                sellaTiaObvebexMain.ShowDialogueOfObject("povodi", -1);
                                break;
                            case "_NodeInflow":
                                sellaTiaObvebexMain.ShowDialogueOfObject("uzlovy_vtok", -1);
                                break;                   
                            case "_RainGauge":
                                sellaTiaObvebexMain.ShowDialogueOfObject("rain_gauge", -1);
                                break;
                            case "_BlockRainDB":
                                sellaTiaObvebexBlockRainDatabase formBlockRain = new sellaTiaObvebexBlockRainDatabase();
                                // Shown modally over the main form, so this handler returns only
                                // after that form closes.
                                formBlockRain.ShowDialog(sellaTiaObvebexMain.sellaTiaService.GetMainForm());
                                break;
                            case "_SFIsolines_Dialogue":
                                sellaTiaObvebexARF.OpenAndRunARFDialogue();
                                break;
                            case "_SFIsolines_Assignment":
                                sellaTiaObvebexARF.AssignARFIsolineToCatchment();
                                break;
                        }
                    }
                }

            }
            catch (Exception vyjimka)
            {
                // The sender's text is logged with the error so the clicked item can be
                // identified.
                sellaTiaObvebexMain.GlobalWriteError("unEdObvebexHydro:ButtonAndMenuItem_Click", vyjimka, sender.ToString());
            }
        }
        #endregion


    }
}
