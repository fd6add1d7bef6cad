using System;
using System.Linq;
using System.Reflection;
using System.IO;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using sellaTia.TypeLib;


namespace sellaTia.Brararex.Voda
{
    public class unEdObvebexVoda : IPlugin
    {
        /// <summary>
        /// Fallback plug-in name. It is replaced by the localized text only when this constructor
        /// finds no existing service and creates it.
        /// </summary>
        private string strPluginName = "BraraRex - vodovod";
        private string strBaseName = "PlugIn_OBVEBEX_VODA";
        /// <summary>
        /// These are the tables that RunFunction accepts for dialog editing. Any table not in this
        /// list is refused by "UpdateData_FromPropertyGrid", "CanBeEditedByDialogue" and
        /// "EditByDialogue".
        /// </summary>
        private string[] arrTableNameDialogue = { "v_uzel", "v_nadrz", "v_potrubi", "v_cerpadlo" };


        /// <summary>
        /// Konstruktor doplňku
        /// 
        /// přidání menu a tlačítek na panel nástrojů, pokud existuje kromě toho by na konci mohlo proběhnout načtení nastavení aplikace
        /// </summary>
        public unEdObvebexVoda()
        {
            //nemusí se inicializovat pokud je již vytvořena jiným doplnkem
            if (unEdObvebexMain.unEdService is null)
            {
                // The service is shared through unEdObvebexMain. When another plug-in has already
                // created it, this whole block is skipped, so this constructor adds no menus or
                // buttons and loads no settings.
                unEdObvebexMain.CreateInstanceOfUnEdService();

                //pokud existuje správce doplňků
                if (!(unEdObvebexMain.unEdService is null))
                {
                    //název doplňku
                    strPluginName = unEdObvebexMain.unEdService.GetLanguageCorrectTextOfItem("unEd.unEdMDIForm." + strBaseName + ".Text");

                    //přidám položky do menu
                    foreach (Control cItem in unEdObvebexMain.unEdService.GetMainForm().Controls)
                    {
                        // This is an exact type comparison, so a control derived from MenuStrip or
                        // ToolStrip is not matched here.
                        if (cItem.GetType() == typeof(MenuStrip))
                        {
                            AddMenuItems((MenuStrip)cItem);
                        }
                        else if (cItem.GetType() == typeof(ToolStrip))
                        {
                            AddButtonItems((ToolStrip)cItem);
                        }
                        //nebo na panel nástrojů
                        else if (cItem.GetType() == typeof(Panel) && cItem.Name.Equals("PanelForToolStrips") && cItem.HasChildren)
                        {
                            //pro můj panel může ale také nemusí existovat, pak ho nejdříve smažu na začátek
                            if (cItem.Controls.ContainsKey(strBaseName))
                            {
                                // Removing the strip left from an earlier run keeps the host from
                                // getting a second copy. Its width is then also left out of the
                                // iLeft sum below.
                                cItem.Controls.RemoveByKey(strBaseName);
                            }

                            //nastavím pozici tlačítka
                            int iLeft = 0;
                            if (cItem.HasChildren)
                            {
                                // The new strip starts from the first child's Left and adds every
                                // child's width, so it lands just after the existing strips. For
                                // example, a first Left of 3 with widths 100 and 80 gives 183.
                                iLeft = cItem.Controls[0].Left;
                            }

                            //sčítám jejich šířky
                            foreach (Control cToolStrip in cItem.Controls)
                            {
                                iLeft += cToolStrip.Width;
                            }

                            //vytvořím panel nástrojů hydrologie
                            ToolStrip tsHydro = new ToolStrip();
                            // The name is the key that RemoveByKey above looks for on the next
                            // run.
                            tsHydro.Name = strBaseName;

                            //přidám položky na panel nástrojů
                            AddButtonItems(tsHydro);

                            //od top nesmí záviset na stylu panelu
                            tsHydro.Dock = DockStyle.None;

                            //nastavím auto velikost panelu
                            tsHydro.AutoSize = true;

                            //přidám do panelu s nástroji MDI dokumentu
                            cItem.Controls.Add(tsHydro);

                            //nastavím top a left doková party
                            tsHydro.Top = 0;
                            // Top and Left are set after the strip is added to the panel and after
                            // Dock is set to None. With any other Dock value these positions would
                            // be overridden.
                            tsHydro.Left = iLeft;
                        }
                    }

                    //načtu nastavení aplikace
                    unEdObvebexMain.LoadApplicationSettings();
                }
            }
        }


        #region IPlugin property
        /// <summary>
        /// AssemblyName
        /// </summary>
        public string AssemblyName
        {
            get
            {
                // This returns only the file name of the plug-in assembly, without its directory.
                return new FileInfo(Assembly.GetExecutingAssembly().Location).Name;
            }
        }

        /// <summary>
        /// Name of plugin
        /// </summary>
        /// <returns></returns>
        public string Name
        {
            get
            {
                return strPluginName;
            }
        }
        #endregion


        #region IPlugin method
        /// <summary>
        /// Implementace události z unEd
        /// 
        /// Tato událost není při unEd.Editoru ani použita
        /// 
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        /// <param name="mode"></param>
        /// <param name="no_pixels_in_m"></param>
        /// <param name="coor"></param>
        /// <param name="list_of_tables"></param>
        /// <returns></returns>
        public bool Event_MouseDown(object sender, MouseEventArgs e, enumWorkingMode mode, double no_pixels_in_m, unEdPoint coor, List<string> list_of_tables)
        {
            return false;
        }


        /// <summary>
        /// Implementace události z unEd
        /// 
        /// Tato událost není při unEd.Editoru ani použita
        /// 
        ///  </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        /// <param name="mode"></param>
        /// <param name="no_pixels_in_m"></param>
        /// <param name="coor"></param>
        /// <param name="list_of_tables"></param>
        /// <returns></returns>
        public bool Event_MouseMove(object sender, MouseEventArgs e, enumWorkingMode mode, double no_pixels_in_m, unEdPoint coor, List<string> list_of_tables)
        {
            return false;
        }


        /// <summary>
        /// Implementace události z unEd
        /// 
        /// 
        ///  </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        /// <param name="mode"></param>
        /// <param name="no_pixels_in_m"></param>
        /// <param name="coor"></param>
        /// <param name="list_of_tables"></param>
        /// <returns></returns>
        public bool Event_MouseUp(object sender, MouseEventArgs e, enumWorkingMode mode, double no_pixels_in_m, unEdPoint coor, List<string> list_of_tables)
        {
            bool bLocked = false;

            try
            {
                //musí existovat proměnná na správce doplňků
                if (!(unEdObvebexMain.unEdService is null))
                {
                    //jen pro tvorbu změn (unEd)
                    if (e.Button == MouseButtons.Left && mode == enumWorkingMode.wmInfo)
                    {
                        //potřebný pixel pro snap
                        const int iPixelForSnap = 5;
                        // The snap tolerance is converted from pixels to map units. For example, 5
                        // px at 2 pixels per metre gives 2.5 m, so zooming in shrinks the search
                        // radius on the map.
                        double dMaxDistOnMap = iPixelForSnap / no_pixels_in_m;

                        //coordinates of searching onject on map
                        //upravené podle aktuálního bodu
                        unEdPoint coordOfSearchPoint = new unEdPoint();

                        //closest distance
                        double dClosestDistance;

                        //index of closest found object
                        int iClosestIndex;


                        //for table v_uzel
                        if (list_of_tables.Contains("v_uzel"))
                        {
                            iClosestIndex = -1;
                            dClosestDistance = 1000 * dMaxDistOnMap;

                            // The starting values set above are replaced by this call. An object
                            // counts only if it is both within the tolerance and has a valid
                            // index.
                            dClosestDistance = unEdObvebexMain.unEdService.GetClosestDistance("v_uzel", coor, dMaxDistOnMap, ref coordOfSearchPoint, ref iClosestIndex);
                            if (dClosestDistance < dMaxDistOnMap && iClosestIndex > -1)
                            {
                                //dialog
                                unEdObvebexMain.ShowDialogueOfObject("v_uzel", iClosestIndex);
                                // Once an object is found, the later tables are skipped. This
                                // gives nodes priority over tanks, tanks over mains, and mains
                                // over the last table.
                                bLocked = true;
                            }
                        }


                        //for table v_nadrz
                        if (list_of_tables.Contains("v_nadrz") && !bLocked)
                        {
                            iClosestIndex = -1;
                            dClosestDistance = 1000 * dMaxDistOnMap;

                            dClosestDistance = unEdObvebexMain.unEdService.GetClosestDistance("v_nadrz", coor, dMaxDistOnMap, ref coordOfSearchPoint, ref iClosestIndex);
                            if (dClosestDistance < dMaxDistOnMap && iClosestIndex > -1)
                            {
                                //dialog
                                unEdObvebexMain.ShowDialogueOfObject("v_nadrz", iClosestIndex);
                                bLocked = true;
                            }
                        }


                        //for table v_potrubi
                        if (list_of_tables.Contains("v_potrubi") && !bLocked)
                        {
                            iClosestIndex = -1;
                            dClosestDistance = 1000 * dMaxDistOnMap;

                            dClosestDistance = unEdObvebexMain.unEdService.GetClosestDistance("v_potrubi", coor, dMaxDistOnMap, ref coordOfSearchPoint, ref iClosestIndex);
                            if (dClosestDistance < dMaxDistOnMap && iClosestIndex > -1)
                            {
                                //dialog
                                unEdObvebexMain.ShowDialogueOfObject("v_potrubi", iClosestIndex);
                                bLocked = true;
                            }
                        }


                        //for table v_cerpadlo
                        if (list_of_tables.Contains("v_cerpadlo") && !bLocked)
                        {
                            iClosestIndex = -1;
                            dClosestDistance = 1000 * dMaxDistOnMap;

                            dClosestDistance = unEdObvebexMain.unEdService.GetClosestDistance("v_cerpadlo", coor, dMaxDistOnMap, ref coordOfSearchPoint, ref iClosestIndex);
                        }


                    }
                }
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("unEdObvebexVoda:Event_MouseUp", ex);
            }

            // True tells the host that the click was handled by this plug-in. Any exception is
            // logged and then treated as not handled.
            return bLocked;
        }


        /// <summary>
        /// Metoda funkcí custom vrstvy doplňku před vykreslením vrstev z unEd
        /// 
        /// 
        /// </summary>
        /// <param name="hDc"></param>
        /// <param name="drawRect"></param>
        /// <param name="canvasZoomRect"></param>
        /// <param name="canvasMarginXY"></param>
        /// <param name="canvasScaleRate"></param>
        /// <returns></returns>
        public bool RedrawBackground(Graphics hDc, Rectangle drawRect, Rectangle canvasZoomRect, Point canvasMarginXY, double canvasScaleRate)
        {
            //nedělám nic pokud nemám nastavenou potřebnou vrstvu
            if (!unEdObvebexMain.bDrawCrossingPoints)
            {
                return false;
            }

            try
            {
                // Drawing is skipped when every crossing point lies outside the visible map area.
                if (CrossingPointsIntersectsCanvasZoomRectangle(canvasZoomRect))
                {
                    RedrawCrossingPoints(hDc, drawRect, canvasZoomRect, canvasMarginXY, canvasScaleRate);
                }
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("unEdObvebexVoda:RedrawBackground", ex);
            }

            // This always returns false, whether or not anything was drawn.
            return false;
        }


        /// <summary>
        /// Metoda funkcí custom vrstvy doplňku po vykreslení vrstev z unEd
        /// </summary>
        /// <param name="hDc"></param>
        /// <param name="drawRect"></param>
        /// <param name="canvasZoomRect"></param>
        /// <param name="canvasMarginXY"></param>
        /// <param name="canvasScaleRate"></param>
        /// <returns></returns>
        public bool RedrawForeground(Graphics hDc, Rectangle drawRect, Rectangle canvasZoomRect, Point canvasMarginXY, double canvasScaleRate)
        {
            return false;
        }


        /// <summary>
        /// Metoda volání doplňku
        /// 
        /// unity UpdateData z PropertyGridu
        /// 
        /// 
        /// </summary>
        /// <param name="function_name"></param>
        /// <param name="parameters"></param>
        /// <returns></returns>
        public bool RunFunction(string function_name, params object[] parameters)
        {
            // The return value tells the caller whether this plug-in recognised and handled the
            // function.
            bool bLocked = false;

            //aktualizace dat
            if (function_name.Equals("UpdateData_FromPropertyGrid"))
            {
                //předané parametry
                //(tablename,guidunEdId) name of table and guid for updating data (string,string)
                if (parameters != null && parameters.Count() == 2 && arrTableNameDialogue.Contains(parameters[0].ToString()))
                {
                    string strGuidunEdId = parameters[1].ToString();
                    // An empty id is ignored and nothing is refreshed.
                    if (strGuidunEdId.Length > 0)
                    {
                        // Longitudinal profiles are refreshed before the object dialog, because
                        // the edited data may appear in both.
                        unEdObvebexMain.RefreshAllLongProfForms();

                        //obnovím dialog objektu
                        unEdObvebexMain.RefreshDialogueOfObject(parameters[0].ToString(), strGuidunEdId);

                        bLocked = true;
                    }
                }
            }
            //zkontrolovat se hodnota dá zadat z dialogu
            else if (function_name.Equals("CanBeEditedByDialogue"))
            {
                //předané parametry
                //(tablename) name of table (string)
                if (parameters != null && parameters.Count() == 1 && arrTableNameDialogue.Contains(parameters[0].ToString()))
                {
                    // This only answers whether the table is supported. No dialog is opened here.
                    bLocked = true;
                }
            }
            //zadání hodnoty z dialogu
            else if (function_name.Equals("EditByDialogue"))
            {
                //předané parametry
                //(tablename, unEdID) např. ("v_uzel","{94F98087-1CF8-4b95-BF25-07E9A924E4B0}") 
                if (parameters != null && parameters.Count() == 2 && arrTableNameDialogue.Contains(parameters[0].ToString()))
                {
                    string strGuidunEdId = parameters[1].ToString();
                    if (strGuidunEdId.Length > 0)
                    {
                        // The index is taken from the feature that has this id.
                        int iIndex = unEdObvebexMain.unEdService.get_Table(parameters[0].ToString()).get_Feature(strGuidunEdId).Index;
                        // The dialog opens only when the feature stored at that index carries the
                        // same id, so a mismatch returns false.
                        if (unEdObvebexMain.unEdService.get_Table(parameters[0].ToString()).Features[iIndex].sellaTiaID.Equals(strGuidunEdId))
                        {
                            //dialog
                            unEdObvebexMain.ShowDialogueOfObject(parameters[0].ToString(), iIndex);
                            bLocked = true;
                        }
                    }
                }
            }

            return bLocked;
        }
        #endregion


        #region private metody pro doplněk
        /// <summary>
        /// Metoda na přidání položek do menu plug inu do main menu unEd editoru
        /// </summary>
        /// <param name="ms"></param>
        private void AddMenuItems(MenuStrip ms)
        {
            try
            {
                //přidání položek při editování
                ToolStripMenuItem mnuEdit = (ToolStripMenuItem)ms.Items["mnuEdit"];
                // An item left from an earlier call is removed first, so calling this again does
                // not duplicate the submenu.
                if (mnuEdit.DropDownItems.ContainsKey(strBaseName + "_Edit_Voda"))
                {
                    mnuEdit.DropDownItems.RemoveByKey(strBaseName + "_Edit_Voda");
                }

                //vložím MenuItem
                int index = mnuEdit.DropDownItems.IndexOfKey("mnuEditSeparator");
                ToolStripMenuItem mnuPlugInItemEdit = new ToolStripMenuItem("Vodovod");
                mnuPlugInItemEdit.Name = strBaseName + "_Edit_Voda";
                // The new submenu is placed directly after the host separator.
                mnuEdit.DropDownItems.Insert(index + 1, mnuPlugInItemEdit);

                //body
                mnuPlugInItemEdit.DropDownItems.Add("Uzly", null, ButtonAndMenuItem_Click);
                // Each item is named after it is added, using the last index. The name's suffix
                // after strBaseName is what ButtonAndMenuItem_Click switches on, so the suffix
                // strings must match the case labels.
                mnuPlugInItemEdit.DropDownItems[mnuPlugInItemEdit.DropDownItems.Count - 1].Name = strBaseName + "_Nodes";


                //dialog řady
                mnuPlugInItemEdit.DropDownItems.Add(new ToolStripSeparator());
                mnuPlugInItemEdit.DropDownItems.Add("Řady", null, ButtonAndMenuItem_Click);
                // "_Watermains" opens a modeless window in the click handler, unlike most other
                // items here.
                mnuPlugInItemEdit.DropDownItems[mnuPlugInItemEdit.DropDownItems.Count - 1].Name = strBaseName + "_Watermains";


                //přidání položek při zobrazování
                mnuEdit = (ToolStripMenuItem)ms.Items["mnuView"];
                // Same rule as for the Edit menu: remove the old submenu, then insert the new one
                // after the host separator.
                if (mnuEdit.DropDownItems.ContainsKey(strBaseName + "_View_Voda"))
                {
                    mnuEdit.DropDownItems.RemoveByKey(strBaseName + "_View_Voda");
                }

                //vložím MenuItem
                index = mnuEdit.DropDownItems.IndexOfKey("mnuViewSeparator");
                mnuPlugInItemEdit = new ToolStripMenuItem("Vodovod");
                mnuPlugInItemEdit.Name = strBaseName + "_View_Voda";
                mnuEdit.DropDownItems.Insert(index + 1, mnuPlugInItemEdit);

                //okna
                mnuPlugInItemEdit.DropDownItems.Add("Podélný profil výběru", null, ButtonAndMenuItem_Click);
                mnuPlugInItemEdit.DropDownItems[mnuPlugInItemEdit.DropDownItems.Count - 1].Name = strBaseName + "_LongProfOfSelection";


                //přidání položek do nástrojů
                mnuEdit = (ToolStripMenuItem)ms.Items["mnuTools"];
                // Same rule again for the Tools menu.
                if (mnuEdit.DropDownItems.ContainsKey(strBaseName + "_Tools_Voda"))
                {
                    mnuEdit.DropDownItems.RemoveByKey(strBaseName + "_Tools_Voda");
                }

                //vložím MenuItem
                index = mnuEdit.DropDownItems.IndexOfKey("mnuToolsSeparator");
                mnuPlugInItemEdit = new ToolStripMenuItem("Vodovod");
                mnuPlugInItemEdit.Name = strBaseName + "_Tools_Voda";
                mnuEdit.DropDownItems.Insert(index + 1, mnuPlugInItemEdit);

                //body
                mnuPlugInItemEdit.DropDownItems.Add("Výběry dat", null, ButtonAndMenuItem_Click);
                mnuPlugInItemEdit.DropDownItems[mnuPlugInItemEdit.DropDownItems.Count - 1].Name = strBaseName + "_Selection";
                mnuPlugInItemEdit.DropDownItems.Add("Dialog funkcí", null, ButtonAndMenuItem_Click);
                mnuPlugInItemEdit.DropDownItems[mnuPlugInItemEdit.DropDownItems.Count - 1].Name = strBaseName + "_Tools";

                //DropDownItems
                ToolStripMenuItem mnuCrossing = (ToolStripMenuItem)mnuPlugInItemEdit.DropDownItems.Add("Křížení");
                // "Křížení" gets no click handler of its own. Only its two children dispatch
                // actions.
                mnuPlugInItemEdit.DropDownItems[mnuPlugInItemEdit.DropDownItems.Count - 1].Name = strBaseName + "_Crossing";
                mnuCrossing.DropDownItems.Add("Nastavení", null, ButtonAndMenuItem_Click);
                mnuCrossing.DropDownItems[mnuCrossing.DropDownItems.Count - 1].Name = strBaseName + "_Crossing_Settings";
                mnuCrossing.DropDownItems.Add("Výpočet", null, ButtonAndMenuItem_Click);
                mnuCrossing.DropDownItems[mnuCrossing.DropDownItems.Count - 1].Name = strBaseName + "_Crossing_Calc";

                //další
                mnuPlugInItemEdit.DropDownItems.Add(new ToolStripSeparator());
                mnuPlugInItemEdit.DropDownItems.Add("Nastavení", null, ButtonAndMenuItem_Click);
                mnuPlugInItemEdit.DropDownItems[mnuPlugInItemEdit.DropDownItems.Count - 1].Name = strBaseName + "_Settings";
                mnuPlugInItemEdit.DropDownItems.Add("Výpočty", null, ButtonAndMenuItem_Click);
                mnuPlugInItemEdit.DropDownItems[mnuPlugInItemEdit.DropDownItems.Count - 1].Name = strBaseName + "_Computation";
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("unEdObvebexVoda:AddMenuItems", ex);
            }
        }


        /// <summary>
        /// Metoda přidání tlačítek do panelu nástrojů plug inu
        /// </summary>
        /// <param name="ts"></param>
        private void AddButtonItems(ToolStrip ts)
        {
            try
            {
                // Clicking the main part of the split button is handled in the click handler by
                // opening its drop-down.
                ToolStripSplitButton tssbWaterSupply = new ToolStripSplitButton("XXXXXXXXXX", null, ButtonAndMenuItem_Click);
                // This name is the key for the "_watersupply" case in ButtonAndMenuItem_Click.
                tssbWaterSupply.Name = strBaseName + "_watersupply";
                tssbWaterSupply.ToolTipText = tssbWaterSupply.Text;
                tssbWaterSupply.DisplayStyle = ToolStripItemDisplayStyle.Text;

                //dropDown button
                ToolStripItem tsiSection;
                // These drop-down items share their names with the matching menu items, so the
                // same case in the click handler serves both.
                tsiSection = tssbWaterSupply.DropDownItems.Add("Výběry dat", null, ButtonAndMenuItem_Click);
                tsiSection.Name = strBaseName + "_Selection";
                tsiSection.ToolTipText = tsiSection.Text;
                tsiSection.DisplayStyle = ToolStripItemDisplayStyle.Text;
                ToolStripItem tsiAlgorithm = tssbWaterSupply.DropDownItems.Add("Dialog funkcí", null, ButtonAndMenuItem_Click);
                tsiAlgorithm.Name = strBaseName + "_Tools";
                tsiAlgorithm.ToolTipText = tsiAlgorithm.Text;
                tsiAlgorithm.DisplayStyle = ToolStripItemDisplayStyle.Text;
                ToolStripItem tsiSettings = tssbWaterSupply.DropDownItems.Add("Nastavení", null, ButtonAndMenuItem_Click);
                tsiSettings.Name = strBaseName + "_Settings";
                tsiSettings.ToolTipText = tsiSettings.Text;
                tsiSettings.DisplayStyle = ToolStripItemDisplayStyle.Text;

                // Items go onto the strip in this order: split button, separator, nodes icon,
                // separator, profile icon.
                ts.Items.Add(tssbWaterSupply);
                
                ts.Items.Add(new ToolStripSeparator());

                ToolStripItem tsiItem;

                //pokud ikona již existuje, odstraním ji
                if (ts.Items.ContainsKey(strBaseName + "_Nodes"))
                {
                    // An icon left from an earlier call is removed before it is added again.
                    // Separators are not removed, so they accumulate on repeated calls.
                    ts.Items.RemoveByKey(strBaseName + "_Nodes");
                }

                //přidám ikony
                tsiItem = ts.Items.Add("Uzly", Properties.Resources.info_edit_node.ToBitmap(), ButtonAndMenuItem_Click);
                tsiItem.Name = strBaseName + "_Nodes";
                tsiItem.ToolTipText = tsiItem.Text;
                // The icon shows only its image. The text is kept as the tooltip.
                tsiItem.DisplayStyle = ToolStripItemDisplayStyle.Image;


                ts.Items.Add(new ToolStripSeparator());


                //pokud ikona již existuje, odstraním ji
                if (ts.Items.ContainsKey(strBaseName + "_LongProfOfSelection"))
                {
                    ts.Items.RemoveByKey(strBaseName + "_LongProfOfSelection");
                }

                //přidám ikony
                tsiItem = ts.Items.Add("Podélný profil výběru vodovodu", Properties.Resources.long_prof.ToBitmap(), ButtonAndMenuItem_Click);
                tsiItem.Name = strBaseName + "_LongProfOfSelection";
                tsiItem.ToolTipText = tsiItem.Text;
                tsiItem.DisplayStyle = ToolStripItemDisplayStyle.Image;
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("unEdObvebexVoda:AddButtonItems", ex);
            }
        }


        /// <summary>
        /// Itemy z menu jsou zde obslouženy
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ButtonAndMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                //musí se kontrolovat licence, vždy - nelze si otevřít komponentu pokud neexistuje správce doplňků
                if (!(unEdObvebexMain.unEdService is null) && unEdObvebexMain.unEdService.IsModuleLicenced((int)enumLicenceType.Water))
                {
                    //jméno prvku, který se považuje za menu item
                    string strCallerMenuItem = string.Empty;

                    //rozlišení ToolStripMenuItem a ToolStripButton
                    if (sender.GetType() == typeof(ToolStripMenuItem))
                    {
                        strCallerMenuItem = ((ToolStripMenuItem)sender).Name;
                    }
                    else if (sender.GetType() == typeof(ToolStripButton))
                    {
                        strCallerMenuItem = ((ToolStripButton)sender).Name;
                    }
                    else if (sender.GetType() == typeof(ToolStripSplitButton))
                    {
                        strCallerMenuItem = ((ToolStripSplitButton)sender).Name;
                    }


                    if (strCallerMenuItem.Length > 0)
                    {
                        // The item must start with this plug-in's prefix. The switch below then
                        // acts on the remainder of the name.
                        if (strCallerMenuItem.Substring(0, strBaseName.Length).Equals(strBaseName))
                        {
                            switch (strCallerMenuItem.Substring(strBaseName.Length))
                            {
                                case "_watersupply":
                                    {
                                        ((ToolStripSplitButton) sender).ShowDropDown();
                                        break;
                                    }
                                case "_Nodes":
                                case "_Tanks":
                                case "_Lines":
                                case "_Pumps":
                                    {
                                        // The full item name, including the prefix, is passed on,
                                        // not only the suffix.
                                        unEdObvebexMain.ShowDialogueOfObject(strCallerMenuItem);
                                        break;
                                    }
                                case "_Watermains":
                                    {
                                        //objekt třídy
                                        unEdObvebexWatermain oAnything = new unEdObvebexWatermain();

                                        //objekt na parantním formu správce doplňků
                                        oAnything.Show(unEdObvebexMain.unEdService.GetMainForm());

                                        break;
                                    }
                                case "_Selection":
                                    {
                                        //výběry dat
                                        sellaTiaObvebexSelection oSelection = new sellaTiaObvebexSelection();

                                        //spouštím dialog
                                        oSelection.ShowDialog(unEdObvebexMain.unEdService.GetMainForm());

                                        break;
                                    }
                                case "_Tools":
                                    {
                                        //algoritmy
                                        sellaTiaObvebexTools oTools = new sellaTiaObvebexTools();

                                        //spouštím dialog
                                        oTools.ShowDialog(unEdObvebexMain.unEdService.GetMainForm());

                                        break;
                                    }
                                case "_Settings":
                                    {
                                        //nastavení
                                        sellaTiaObvebexSettings oSettings = new sellaTiaObvebexSettings();

                                        //spouštím dialog
                                        oSettings.ShowDialog(unEdObvebexMain.unEdService.GetMainForm());

                                        break;
                                    }
                                case "_Computation":
                                    {
                                        //dialog výpočtů
                                        sellaTiaObvebexComputation oComputation = new sellaTiaObvebexComputation();

                                        //spouštím dialog
                                        oComputation.ShowDialog(unEdObvebexMain.unEdService.GetMainForm());

                                        break;
                                    }
                                case "_LongProfOfSelection":
                                    {
                                        sellaTiaObvebexLongitudinalSection.ShowLongProfileOfSelection();
                                        break;
                                    }
                                case "_Crossing_Settings":
                                    {
                                        sellaTia.Common.unEdCrossing sfNew = new sellaTia.Common.unEdCrossing();
                                        // The form is given a fixed name before it is shown.
                                        sfNew.Name = "unEdCrossing";

                                        sfNew.Show(unEdObvebexMain.unEdService.GetMainForm());
                                        break;
                                    }
                                case "_Crossing_Calc":
                                    {
                                        // The computation runs directly, without a settings
                                        // dialog.
                                        unEdObvebexMain.RunCrossingComputation();
                                        break;
                                    }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // The sender's text is logged with the error to identify which item failed.
                unEdObvebexMain.GlobalWriteError("unEdObvebexVoda:ButtonAndMenuItem_Click", ex, sender.ToString());
            }
        }


        #region Vykreslení křížení
        /// <summary>
        /// Pokud úplně neleží mimo viditelnost plánu
        /// 
        /// </summary>
        /// <param name="canvasZoomRect"></param>
        /// <returns></returns>
        private bool CrossingPointsIntersectsCanvasZoomRectangle(Rectangle canvasZoomRect)
        {
            //pokud jsou data v seznamu
            if (!(unEdObvebexMain.ListOfCrossingPoints is null) && unEdObvebexMain.ListOfCrossingPoints.Count > 0)
            {
                //----------------------------------------------------------------------------------
                //neleží data řad zcela mimo, stačí aby leželi částečně
                //----------------------------------------------------------------------------------
                //zcela mimo vlevo
                if (unEdObvebexMain.ListOfCrossingPoints.Max(cp => cp.point.X) < canvasZoomRect.Left / 100)
                {
                    // Every crossing X lies left of the visible area.
                    return false;
                }
                //zcela mimo dole
                if (unEdObvebexMain.ListOfCrossingPoints.Max(cp => cp.point.Y) < canvasZoomRect.Bottom / 100)
                {
                    // Every crossing Y lies below the visible Bottom.
                    return false;
                }
                //zcela mimo vpravo
                if (unEdObvebexMain.ListOfCrossingPoints.Min(cp => cp.point.X) > canvasZoomRect.Right / 100)
                {
                    // Every crossing X lies right of the visible area.
                    return false;
                }
                //zcela mimo nahoře
                if (unEdObvebexMain.ListOfCrossingPoints.Min(cp => cp.point.Y) > canvasZoomRect.Top / 100)
                {
                    // Every crossing Y lies above the visible Top.
                    return false;
                }
                //----------------------------------------------------------------------------------

                return true;
            }
            // A null or empty list draws nothing.
            return false;
        }


        /// <summary>
        /// Vykreslení v mezipaměti
        /// </summary>
        /// <param name="hDc"></param>
        /// <param name="drawRect"></param>
        private void RedrawCrossingPoints(Graphics hDc, Rectangle drawRect, Rectangle canvasZoomRect, Point canvasMarginXY, double canvasScaleRate)
        {
            //převod jednotek na body na plánu, tady je to z mého, takže převod musí proběhnout
            Point[] aptCoordinates = null;
            // This fills aptCoordinates with one pixel point per crossing point, in the same order
            // as the list.
            int iCoordinates = RecalculateCrossingPointsToPoints(ref aptCoordinates, canvasZoomRect, canvasMarginXY, canvasScaleRate);

            //počet bodů             
            if (iCoordinates > 0 && iCoordinates == unEdObvebexMain.ListOfCrossingPoints.Count)
            {
                //bod vykreslím jako kružnici + průměry z levého horního do pravého dolního a a levého dolního do pravého horního                
                Rectangle rectEllipse = Rectangle.FromLTRB(-3, -3, 3, 3);
                iCoordinates = unEdObvebexMain.ListOfCrossingPoints.Count;
                for (int iCounter = 0; iCounter < iCoordinates; iCounter++)
                {
                    //podmínka, aby byl body nesmí být mimo plán     
                    if (PointInCanvasZoomRectangle(unEdObvebexMain.ListOfCrossingPoints[iCounter].point, canvasZoomRect))
                    {
                        // The rectangle is moved so the circle is centred on the point.
                        rectEllipse.X = aptCoordinates[iCounter].X - 3;
                        rectEllipse.Y = aptCoordinates[iCounter].Y - 3;
                        hDc.DrawEllipse(Pens.Red, rectEllipse);

                        //z levého horního do pravého dolního
                        hDc.DrawLine(Pens.Red, aptCoordinates[iCounter].X - 5, aptCoordinates[iCounter].Y - 5, aptCoordinates[iCounter].X + 5, aptCoordinates[iCounter].Y + 5);

                        //z levého dolního do pravého horního
                        hDc.DrawLine(Pens.Red, aptCoordinates[iCounter].X - 5, aptCoordinates[iCounter].Y + 5, aptCoordinates[iCounter].X + 5, aptCoordinates[iCounter].Y - 5);
                    }
                }
            }
        }
        /// <summary>
        /// Převod souřadnic
        /// </summary>
        /// <param name="apiPoint"></param>
        /// <returns></returns>
        private int RecalculateCrossingPointsToPoints(ref Point[] apiPoint, Rectangle canvasZoomRect, Point canvasMarginXY, double canvasScaleRate)
        {
            int icount = unEdObvebexMain.ListOfCrossingPoints.Count;
            if (icount > 0)
            {
                //posčet bodů je v seznamu
                //---------------------------------------------------------------
                apiPoint = new Point[icount];
                int pixelX = 0, pixelY = 0;

                //projdu všechny body
                for (int iCounter = 0; iCounter < icount; iCounter++)
                {
                    //převedu souřadnice
                    RecalculateUnitsToPixels(unEdObvebexMain.ListOfCrossingPoints[iCounter].point.X, unEdObvebexMain.ListOfCrossingPoints[iCounter].point.Y, ref pixelX, ref pixelY, canvasZoomRect, canvasMarginXY, canvasScaleRate);

                    //dosadím souřadnice pro jeden bod
                    apiPoint[iCounter].X = pixelX;
                    apiPoint[iCounter].Y = pixelY;
                }
            }
            else
            {
                //body prostě pole nemají
                apiPoint = Array.Empty<Point>();
            }

            // The length equals the list count when the list is non-empty.
            return apiPoint.Length;
        }
        /// <summary>
        /// Převod souřadnic z jednotek na pixely na plánu
        /// </summary>
        /// <param name="dblX"></param>
        /// <param name="dblY"></param>
        /// <returns></returns>
        private void RecalculateUnitsToPixels(double dblX, double dblY, ref int px, ref int py, Rectangle canvasZoomRect, Point canvasMarginXY, double canvasScaleRate)
        {
            double dblXm;

            //převod do jednotek
            //převedu souřadnice bodu na pixely
            dblXm = canvasMarginXY.X + canvasScaleRate * ((100 * dblX) - canvasZoomRect.Left);
            // The cast to int truncates toward zero.
            px = (int)dblXm;

            // Y is measured down from Top, because map Y grows upward while screen Y grows
            // downward. For example, margin 5, scale 0.5, Top 2000 and Y 18 give 5 + 0.5·(2000 −
            // 1800) = 105.
            dblXm = canvasMarginXY.Y + canvasScaleRate * (canvasZoomRect.Top - (100 * dblY));
            py = (int)dblXm;
        }
        /// <summary>
        /// Metoda, která zkontroluje, zda bod leží na plánu
        /// </summary>
        /// <param name="p"></param>
        /// <param name="canvasZoomRect"></param>
        /// <returns></returns>
        private bool PointInCanvasZoomRectangle(unEdPoint p, Rectangle canvasZoomRect)
        {
            //nezkoumám nic jiného; když bod leží v zoomoBoxu, tak ho vykresluji
            if (canvasZoomRect.Left / 100 <= p.X && p.X <= canvasZoomRect.Right / 100 && canvasZoomRect.Bottom / 100 <= p.Y && p.Y <= canvasZoomRect.Top / 100)
            {
                return true;
            }

            return false;
        }
        #endregion
        #endregion
    }
}
