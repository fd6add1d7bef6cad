using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;
using sellaTia.TypeLib;
using System.IO;
using System.Reflection;

namespace sellaTia.Brararex.Welratia
{
    /// <summary>
    /// Hlavní třída pluginu s vazbou na uživatelské rozhraní.
    /// </summary>
    public class sellaTiaObvebexWelratia : IPlugin
    {
        /// <summary>
        /// This default name stays in use when no host service can be created, because the
        /// translated text is fetched only inside the host check.
        /// </summary>
        private string strPluginName = "BraraRex - vodní welratia";
        private string strBaseName = "PlugIn_OBVEBEX_WELRATIA";
        // názvy tabulek editovatelné dialogovým oknem - použití odkaždé formuláře ie tabulkakeera obsahuje pole sellaTiaID
        private string[] arrTableNameDialogue = {
                                                    "r_junction",
                                                    "r_reach",
                                                    "r_cross_section",
                                                    "r_bank",
                                                    "r_levee"
                                                };

        // konstruktor
        public sellaTiaObvebexWelratia()
        {
            // UI setup runs only while the shared service is still null, so only the first
            // instance builds menus and buttons and loads settings. Later instances skip all of it
            // and keep the untranslated default name.
            if (sellaTiaObvebexMain.sellaTiaService == null)
            {
                // vytvoření singleton objektu se službami pro práci s uživatelským rozhraním aplikace sellaTia
                sellaTiaObvebexMain.CreateInstanceOfSellaTiaService();

                // jestliže je aktivní aplikace sellaTia jako hostitel pluginu
                if (sellaTiaObvebexMain.sellaTiaService != null)
                {
                    // jazyková korektura názvu pluginu
                    strPluginName = sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem(string.Format("unEd.unEdMDIForm.{0}.Text", strBaseName));

                    // pro všechny kotroly hlavní formuláře aplikace sellaTia
                    foreach (Control mainFormControl in sellaTiaObvebexMain.sellaTiaService.GetMainForm().Controls)
                    {
                        // jestliže je kontrola menu aplikace
                        if (mainFormControl.GetType() == typeof(MenuStrip))
                        {
                            AddMenuItems((MenuStrip)mainFormControl);
                        }
                        // jinak jestliže je kontrola tlačítek nástrojů aplikace
                        else if (mainFormControl.GetType() == typeof(ToolStrip))
                        {
                            AddButtonItems((ToolStrip)mainFormControl);
                        }
                        // jinak jestliže je kontrola panelu nástrojů aplikace a obsahuje tlačítka
                        else if (mainFormControl.GetType() == typeof(Panel) &&
                                 mainFormControl.Name.Equals("PanelForToolStrips") &&
                                 mainFormControl.HasChildren)
                        {
                            // jestliže panel obsahuje kontrolu pluginu, tak ji smaže, aby mohla být aktualizována
                            if (mainFormControl.Controls.ContainsKey(strBaseName))
                            {
                                // The earlier strip of this plugin is removed by its name first,
                                // so that building the UI again replaces it instead of adding a
                                // second copy. Its width is then also left out of the position sum
                                // below.
                                mainFormControl.Controls.RemoveByKey(strBaseName);
                            }

                            // hledání prostoru na přidání další skupiny tlačítek
                            Int32 toolStripLocationLeft = 0;
                            if (mainFormControl.HasChildren)
                            {
                                // The new strip's position starts at the first child's left edge
                                // and adds the widths of all children. This places it directly
                                // after them, provided they sit side by side from left to right
                                // with no gaps. With the first child at Left 3 and widths 100 and
                                // 80, the new strip goes at 183.
                                toolStripLocationLeft = mainFormControl.Controls[0].Left;
                            }
                            foreach (Control flowLayoutOneLocation in mainFormControl.Controls)
                            {
                                toolStripLocationLeft += flowLayoutOneLocation.Width;
                            }

                            // panel nemusí obsahovat přímo objekt skupiny nástrojů
                            ToolStrip pluginToolStrip = new ToolStrip();
                            // nastavení nástrojů
                            pluginToolStrip.Name = strBaseName;
                            // Buttons are added while the strip is still detached. Top and Left
                            // are set only after it joins the panel.
                            AddButtonItems(pluginToolStrip);
                            pluginToolStrip.Dock = DockStyle.None;
                            pluginToolStrip.AutoSize = true;
                            // přidání nástrojů k ostatním nástrojům pluginům
                            mainFormControl.Controls.Add(pluginToolStrip);
                            pluginToolStrip.Top = 0;
                            pluginToolStrip.Left = toolStripLocationLeft;
                        }
                    }

                    // aktualizace parametrů pluginu
                    sellaTiaObvebexMain.LoadApplicationSettings();
                }
            }
        }

        // název assembly normálně "jmeno_pluginu.dll"
        public string AssemblyName
        {
            get
            {
                // Location is the full path of the loaded plugin file, and Name keeps only the
                // file name with its extension.
                return new FileInfo(Assembly.GetExecutingAssembly().Location).Name;
            }
        }

        // jazykovvě specifický název pluginu
        public string Name
        {
            get
            {
                return strPluginName;
            }
        }

        // událost pri stisku levého nebo pravého tlačítka myši nad plátnem mapy
        //    sender               - objekt odesílatele (kontroly plátna mapy)
        //    e                    - parametry udalosti pohybu
        //    mode                 - aktuální pracovní mód sellaTia
        //    no_pixels_in_m       - poměr přiblížení obrazu 1:xx
        //    coor                 - aktuální souřadnice pod myší
        //    list_of_tables       - seznam tabulek zapojených do aktuální mapy
        public bool Event_MouseDown(object sender, MouseEventArgs e, enumWorkingMode mode, Double no_pixels_in_m, unEdPoint coor, List<String> list_of_tables)
        {
            // Returns false, reporting that this plugin did nothing with the event, as
            // Event_MouseUp does when no object is opened.
            return false;
        }

        // událost pri pohybu myši nad plátnem mapy
        //    sender               - objekt odesílatele (kontroly plátna mapy)
        //    e                    - parametry udalosti pohybu
        //    mode                 - aktuální pracovní mód sellaTia
        //    no_pixels_in_m       - poměr přiblížení obrazu 1:xx
        //    coor                 - aktuální souřadnice pod myší
        //    list_of_tables       - seznam tabulek zapojených do aktuální mapy
        public bool Event_MouseMove(object sender, MouseEventArgs e, enumWorkingMode mode, Double no_pixels_in_m, unEdPoint coor, List<String> list_of_tables)
        {
            // Returns false, reporting that this plugin did nothing with the event.
            return false;
        }

        // událost pri puštění stisknutého levého nebo pravého tlačítka myši nad plátnem mapy
        //    sender               - objekt odesílatele (kontroly plátna mapy)
        //    e                    - parametry udalosti pohybu
        //    mode                 - aktuální pracovní mód sellaTia
        //    no_pixels_in_m       - poměr přiblížení obrazu 1:xx
        //    coor                 - aktuální souřadnice pod myší
        //    list_of_tables       - seznam tabulek zapojených do aktuální mapy
        public bool Event_MouseUp(object sender, MouseEventArgs e, enumWorkingMode mode, Double no_pixels_in_m, unEdPoint coor, List<String> list_of_tables)
        {
            // This becomes true only when a dialog is opened. Any exception is logged and the
            // method then returns false.
            Boolean functionReturn = false;

            try
            {
                // jestliže je aktivní aplikace sellaTia jako hostitel pluginu a jestliže je stisknuto levé tlačítko myši a je pracovní režim "objektové vyhledávání"
                if ((sellaTiaObvebexMain.sellaTiaService != null) && (e.Button == MouseButtons.Left) && (mode == enumWorkingMode.wmInfo))
                {
                    // maximální mapový rozměr pro vyhledání objektu
                    Double max_search_distance = 5 / no_pixels_in_m;
                    // The search radius is 5 screen pixels converted to map units. At 2 pixels per
                    // metre it is 5 / 2 = 2.5 m; at 0.5 pixels per metre it is 10 m.
                    unEdPoint searched_point = new unEdPoint();
                    Int32 searched_index = -1;

                    // styčník vodního toku v okolí raw bodu
                    Double distance = 1000 * max_search_distance;
                    // Lookups run in a fixed priority: junction, reach, cross-section, bank,
                    // levee. The first table with a hit opens its dialog and the rest are not
                    // searched. Setting the distance to 1000 times the limit makes a table that is
                    // absent from the map fail the distance test below.
                    if (list_of_tables.Contains("r_junction"))
                    {
                        distance = sellaTiaObvebexMain.sellaTiaService.GetClosestDistance("r_junction", coor, max_search_distance, ref searched_point, ref searched_index, false);
                    }

                    // byl nalezen styčník vodního toku - vyvolat nebo dát do popředí dialog toků
                    if ((distance < max_search_distance) && (searched_index > -1))
                    {
                        sellaTiaObvebexMain.ShowDialogueOfObject("r_junction", searched_index);
                        functionReturn = true;
                    }
                    else
                    {
                        // úsek umělého/dualiního toje v okolí raw bodu
                        distance = 1000 * max_search_distance;
                        // The index is reset before each table so that an index left over from the
                        // previous lookup cannot pass the check below.
                        searched_index = -1;
                        if (list_of_tables.Contains("r_reach"))
                        {
                            distance = sellaTiaObvebexMain.sellaTiaService.GetClosestDistance("r_reach", coor, max_search_distance, ref searched_point, ref searched_index, false);
                        }

                        // byl nalezen úsek umělého/dualiního toje s roš´hraní raw bodu - vyvolat nebo dát do popředí dialog toků
                        if ((distance < max_search_distance) && (searched_index > -1))
                        {
                            sellaTiaObvebexMain.ShowDialogueOfObject("r_reach", searched_index);
                            functionReturn = true;
                        }
                        else
                        {
                            // příčný profil toků v okolí raw bodu
                            distance = 1000 * max_search_distance;
                            searched_index = -1;
                            if (list_of_tables.Contains("r_cross_section"))
                            {
                                distance = sellaTiaObvebexMain.sellaTiaService.GetClosestDistance("r_cross_section", coor, max_search_distance, ref searched_point, ref searched_index, false);
                            }

                            // byl nalezen příčný profil kanálu nebo toku s roš´hraní raw bodu - vyvolat nebo dát do popředí dialog toků
                            if ((distance < max_search_distance) && (searched_index > -1))
                            {
                                sellaTiaObvebexMain.ShowDialogueOfObject("r_cross_section", searched_index);
                                functionReturn = true;
                            }
                            else
                            {
                                // rozměry břehů kanálu nebo toku
                                distance = 1000 * max_search_distance;
                                searched_index = -1;
                                if (list_of_tables.Contains("r_bank"))
                                {
                                    distance = sellaTiaObvebexMain.sellaTiaService.GetClosestDistance("r_bank", coor, max_search_distance, ref searched_point, ref searched_index, false);
                                }

                                // byly nalezeny rozměry břehů kanálu nebo toku s roš´hraní raw bodu - vyvolat nebo dát do popředí dialog toků
                                if ((distance < max_search_distance) && (searched_index > -1))
                                {
                                    sellaTiaObvebexMain.ShowDialogueOfObject("r_bank", searched_index);
                                    functionReturn = true;
                                }
                                else
                                {
                                    // rozměry hrází kanálu nebo toku
                                    distance = 1000 * max_search_distance;
                                    searched_index = -1;
                                    if (list_of_tables.Contains("r_levee"))
                                    {
                                        distance = sellaTiaObvebexMain.sellaTiaService.GetClosestDistance("r_levee", coor, max_search_distance, ref searched_point, ref searched_index, false);
                                    }
                                    // byly nalezeny rozměry hrází kanálu nebo toku s roš´hraní raw bodu - vyvolat nebo dát do popředí dialog toků
                                    if ((distance < max_search_distance) && (searched_index > -1))
                                    {
                                        sellaTiaObvebexMain.ShowDialogueOfObject("r_levee", searched_index);
                                        functionReturn = true;
                                    }
                                }
                            }
                        }
                    }
                }
            }

            // zachycení všech vyvolaných chyb
            catch (Exception ev)
            {
                // zápis chyby do souboru
                sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexVoda:Event_MouseUp", ev, "");
            }

            // A false result means no object lay within the radius in any of the five tables, or
            // an error was logged.
            return functionReturn;
        }

        // událost pri překreslení podkladu mapy
        //    hDc                  - logické okno Windows pro kterékoliv kreslení a přístup k jeho atributům.
        //    drawRect             - bod výšky a šířky v pixelech plátna mapy nezměněné odstíny lupy
        //    canvasZoomRect       - souřadnice viditelné oblasti plátna mapy použité pro zjištění geometrie objektu viditelného na obrazovce
        //    canvasMarginXY       - absolutní posunutí plátna mimo viditelnou oblast obrazovky nezměněné odstíny lupy
        //    canvasScaleRate      - relativní přiblížení / oddálení plátna mapy
        public bool RedrawBackground(Graphics hDc, Rectangle drawRect, Rectangle canvasZoomRect, Point canvasMarginXY, Double canvasScaleRate)
        {
            // Returns false; this plugin draws nothing beneath the map.
            return false;
        }

        // událost pri překreslení popředí mapy
        //    hDc                  - logické okno Windows pro kterékoliv kreslení a přístup k jeho atributům.
        //    drawRect             - bod výšky a šířky v pixelech plátna mapy nezměněné odstíny lupy
        //    canvasZoomRect       - souřadnice viditelné oblasti plátna mapy použité pro zjištění geometrie objektu viditelného na obrazovce
        //    canvasMarginXY       - absolutní posunutí plátna mimo viditelnou oblast obrazovky nezměněné odstíny lupy
        //    canvasScaleRate      - relativní přiblížení / oddálení plátna mapy
        public bool RedrawForeground(Graphics hDc, Rectangle drawRect, Rectangle canvasZoomRect, Point canvasMarginXY, Double canvasScaleRate)
        {
            // Returns false; this plugin draws nothing over the map.
            return false;
        }

        // provedení funkce pluginu
        //     function_name - text jména funkce (velikost písma je brána v úvahu)
        //     parameters    - vstupní parametry funkce
        public bool RunFunction(String function_name, params Object[] parameters)
        {
            Boolean functionReturn = false;

            // změna v datech vstupuní do dialogů zásahem do datové tabulky PropertyGrid 
            if (function_name.Equals("UpdateData_FromPropertyGrid"))
            {
                // Exactly two parameters are required: the table name and the feature id. Any
                // other count, or a table outside the dialogue list, returns false.
                if ((parameters != null) && (parameters.Count() == 2))
                {
                    // jestliže je vstupní parametr typu "text"
                    String strTableName = parameters[0].ToString();
                    if (arrTableNameDialogue.Contains(strTableName))
                    {
                        String strFeatureId = parameters[1].ToString();
                        // jestliže bylo předáno id tabulkového objektu
                        if (strFeatureId.Length > 0)
                        {
                            // zobrazení původně načtených dat pomocí dialogového okna
                            sellaTiaObvebexMain.RefreshAllLongProfForms();
                            sellaTiaObvebexMain.RefreshDialogueOfObject(strTableName, strFeatureId);

                            // True is returned only for a known table with a non-empty id.
                            functionReturn = true;
                        }
                    }
                }
            }

            // jestliže již mapový objekt je editovatelný přes dialogové okno
            else if (function_name.Equals("CanBeEditedByDialogue"))
            {
                // Exactly one parameter, the table name, is accepted. Only the five dialogue
                // tables answer true. The river table is not among them.
                if ((parameters != null) && (parameters.Count() == 1))
                {
                    // jestliže vstupní parametr  je typu "text"
                    String strTableName = parameters[0].ToString();
                    // jestliže se jedná o dialogově editovatelné tabulky
                    if (arrTableNameDialogue.Contains(strTableName))
                    {
                        // jsou akceptovány pouze typy map a typy tabulek, které jsou přímo editovatelné formulářem
                        functionReturn = true;
                    }
                }
            }

            // jestliže bylo vyvoláno dialogové okno pro editaci
            else if (function_name.Equals("EditByDialogue"))
            {
                if ((parameters != null) && (parameters.Count() == 2))
                {
                    // jestliže vstupní parametr je typu "text"
                    String strTableName = parameters[0].ToString();
                    if (arrTableNameDialogue.Contains(strTableName))
                    {
                        String featureId = parameters[1].ToString();
                        // jestliže bylo předáno id tabulkového objektu
                        if (featureId.Length > 0)
                        {
                            // zjištění fyzického indexu atributového záznamu z id záznamu
                            Int32 intIndexOfTableFeature = sellaTiaObvebexMain.sellaTiaService.get_Table(strTableName).get_Feature(featureId).Index;
                            // inecializace dialogu pro editaci dat tabulky s předáním indexu pro editaci faktických dat objektu, protože id dat se může změnit
                            if (sellaTiaObvebexMain.sellaTiaService.get_Table(strTableName).Features[intIndexOfTableFeature].sellaTiaID.Equals(featureId))
                            {
                                // The dialog gets the index, not the id, since the id of the
                                // record may change while it is being edited.
                                sellaTiaObvebexMain.ShowDialogueOfObject(strTableName, intIndexOfTableFeature);
                                functionReturn = true;
                            }
                        }
                    }
                }
            }

            return functionReturn;
        }

        // přidáná nabídky do hlavního menu apolikace
        private void AddMenuItems(MenuStrip ms)
        {
            try
            {
                // nabídka upravit - vodní welratia
                ToolStripMenuItem ts = (ToolStripMenuItem)ms.Items["mnuEdit"];
                // An existing submenu of this plugin is removed first, so repeated setup leaves a
                // single copy.
                if (ts.DropDownItems.ContainsKey(strBaseName + "_Edit_Welratia"))
                {
                    ts.DropDownItems.RemoveByKey(strBaseName + "_Edit_Welratia");
                }
                // If the separator key is missing, IndexOfKey returns -1 and the submenu is
                // inserted at the top, index 0.
                Int32 location = ts.DropDownItems.IndexOfKey("mnuEditSeparator");
                ToolStripMenuItem tsm = new ToolStripMenuItem("Vodní welratia");
                tsm.Name = strBaseName + "_Edit_Welratia";
                ts.DropDownItems.Insert(location + 1, tsm);
                tsm.DropDownItems.Add("Styčníky", null, this.ButtonAndMenuItem_Click);
                // Add appends at the end, so the last index is the item just created. The name set
                // here is what the click handler switches on.
                tsm.DropDownItems[tsm.DropDownItems.Count - 1].Name = strBaseName + "_Junction";
                tsm.DropDownItems.Add("Úseky vodních toků", null, this.ButtonAndMenuItem_Click);
                tsm.DropDownItems[tsm.DropDownItems.Count - 1].Name = strBaseName + "_Reach";
                tsm.DropDownItems.Add("Příčné profily", null, this.ButtonAndMenuItem_Click);
                tsm.DropDownItems[tsm.DropDownItems.Count - 1].Name = strBaseName + "_CrossSection";
                tsm.DropDownItems.Add("Welratia", null, this.ButtonAndMenuItem_Click);
                tsm.DropDownItems[tsm.DropDownItems.Count - 1].Name = strBaseName + "_River";

                // nabídka zobrazení - vodní welratia
                ts = (ToolStripMenuItem)ms.Items["mnuView"];
                if (ts.DropDownItems.ContainsKey(strBaseName + "_View_Welratia"))
                {
                    ts.DropDownItems.RemoveByKey(strBaseName + "_View_Welratia");
                }
                location = ts.DropDownItems.IndexOfKey("mnuViewSeparator");
                tsm = new ToolStripMenuItem("Vodní welratia");
                tsm.Name = strBaseName + "_View_Welratia";
                ts.DropDownItems.Insert(location + 1, tsm);
                tsm.DropDownItems.Add("Podélný profil výběru", null, this.ButtonAndMenuItem_Click);
                tsm.DropDownItems[tsm.DropDownItems.Count - 1].Name = strBaseName + "_LongProfOfSelection";

                // nabídka nástroje - vodní welratia
                ts = (ToolStripMenuItem)ms.Items["mnuTools"];
                if (ts.DropDownItems.ContainsKey(strBaseName + "_Tools_Welratia"))
                {
                    ts.DropDownItems.RemoveByKey(strBaseName + "_Tools_Welratia");
                }
                location = ts.DropDownItems.IndexOfKey("mnuToolsSeparator");
                tsm = new ToolStripMenuItem("Vodní welratia");
                tsm.Name = strBaseName + "_Tools_Welratia";
                ts.DropDownItems.Insert(location + 1, tsm);
                tsm.DropDownItems.Add("Výběry dat", null, this.ButtonAndMenuItem_Click);
                tsm.DropDownItems[tsm.DropDownItems.Count - 1].Name = strBaseName + "_Selection";
                tsm.DropDownItems.Add("Dialog funkcí", null, this.ButtonAndMenuItem_Click);
                tsm.DropDownItems[tsm.DropDownItems.Count - 1].Name = strBaseName + "_Tools";
                // The separator has no name. It splits data tools from settings and computation.
                tsm.DropDownItems.Add(new ToolStripSeparator());
                // No case in the click handler matches this name, so clicking it does nothing.
                tsm.DropDownItems.Add("Nastavení", null, this.ButtonAndMenuItem_Click);
                tsm.DropDownItems[tsm.DropDownItems.Count - 1].Name = strBaseName + "_Settings";
                // No case in the click handler matches this name, so clicking it does nothing.
                tsm.DropDownItems.Add("Výpočty", null, this.ButtonAndMenuItem_Click);
                tsm.DropDownItems[tsm.DropDownItems.Count - 1].Name = strBaseName + "_Computation";
            }
            catch (Exception e)
            {
                // výpis chyby do souboru
                sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexWelratia:AddMenuItems", e, "");
            }
        }

        // přidání tlačítek do hlavního panelu apolikace
        private void AddButtonItems(ToolStrip ts)
        {
            try
            {
                // seznam "vodní welratia"
                ToolStripSplitButton tssb = new ToolStripSplitButton("XXXXXXXXXX", null, this.ButtonAndMenuItem_Click);
                // Clicking the split button itself opens its drop-down, through the
                // "_watercourses" case in the click handler.
                tssb.Name = strBaseName + "_watercourses";
                tssb.ToolTipText = tssb.Text;
                tssb.DisplayStyle = ToolStripItemDisplayStyle.Text;

                ToolStripItem tsi = tssb.DropDownItems.Add("Výběry dat", null, this.ButtonAndMenuItem_Click);
                tsi.Name = strBaseName + "_Selection";
                tsi.ToolTipText = tsi.Text;
                tsi.DisplayStyle = ToolStripItemDisplayStyle.Text;

                tsi = tssb.DropDownItems.Add("Dialog funkcí", null, this.ButtonAndMenuItem_Click);
                tsi.Name = strBaseName + "_Tools";
                tsi.ToolTipText = tsi.Text;
                tsi.DisplayStyle = ToolStripItemDisplayStyle.Text;

                tsi = tssb.DropDownItems.Add("Nastavení", null, this.ButtonAndMenuItem_Click);
                tsi.Name = strBaseName + "_Settings";
                tsi.ToolTipText = tsi.Text;
                tsi.DisplayStyle = ToolStripItemDisplayStyle.Text;

                // The split button and the separators are added without a name check, unlike the
                // buttons below.
                ts.Items.Add(tssb);
                ts.Items.Add(new ToolStripSeparator());

                // Each image button of the plugin is removed by name before it is added again, so
                // the strip keeps one copy of each.
                if (ts.Items.ContainsKey(strBaseName + "_Junction"))
                {
                    ts.Items.RemoveByKey(strBaseName + "_Junction");
                }
                tsi = ts.Items.Add("Styčníky vodních toků", sellaTia.Brararex.Welratia.Properties.Resources.junction.ToBitmap(), this.ButtonAndMenuItem_Click);
                tsi.Name = strBaseName + "_Junction";
                // The last item of the strip is the button just added, so the tooltip repeats its
                // own text.
                tsi.ToolTipText = ts.Items[ts.Items.Count - 1].Text;
                // Only the image is shown; the text is seen only as the tooltip.
                tsi.DisplayStyle = ToolStripItemDisplayStyle.Image;

                if (ts.Items.ContainsKey(strBaseName + "_Reach"))
                {
                    ts.Items.RemoveByKey(strBaseName + "_Reach");
                }
                tsi = ts.Items.Add("Úseky vodních toků", sellaTia.Brararex.Welratia.Properties.Resources.reach.ToBitmap(), this.ButtonAndMenuItem_Click);
                tsi.Name = strBaseName + "_Reach";
                tsi.ToolTipText = ts.Items[ts.Items.Count - 1].Text;
                tsi.DisplayStyle = ToolStripItemDisplayStyle.Image;

                if (ts.Items.ContainsKey(strBaseName + "_CrossSection"))
                {
                    ts.Items.RemoveByKey(strBaseName + "_CrossSection");
                }
                tsi = ts.Items.Add("Příčné profily vodních toků", sellaTia.Brararex.Welratia.Properties.Resources.profil.ToBitmap(), this.ButtonAndMenuItem_Click);
                tsi.Name = strBaseName + "_CrossSection";
                tsi.ToolTipText = ts.Items[ts.Items.Count - 1].Text;
                tsi.DisplayStyle = ToolStripItemDisplayStyle.Image;

                if (ts.Items.ContainsKey(strBaseName + "_River"))
                {
                    ts.Items.RemoveByKey(strBaseName + "_River");
                }
                tsi = ts.Items.Add("Vodní welratia", sellaTia.Brararex.Welratia.Properties.Resources.river.ToBitmap(), this.ButtonAndMenuItem_Click);
                tsi.Name = strBaseName + "_River";
                tsi.ToolTipText = ts.Items[ts.Items.Count - 1].Text;
                tsi.DisplayStyle = ToolStripItemDisplayStyle.Image;

                ts.Items.Add(new ToolStripSeparator());

                if (ts.Items.ContainsKey(strBaseName + "_LongProfOfSelection"))
                {
                    ts.Items.RemoveByKey(strBaseName + "_LongProfOfSelection");
                }
                tsi = ts.Items.Add("Podélný profil výběru vodního toku", sellaTia.Brararex.Welratia.Properties.Resources.long_prof.ToBitmap(), this.ButtonAndMenuItem_Click);
                tsi.Name = strBaseName + "_LongProfOfSelection";
                tsi.ToolTipText = ts.Items[ts.Items.Count - 1].Text;
                tsi.DisplayStyle = ToolStripItemDisplayStyle.Image;
            }
            catch (Exception e)
            {
                // výpis chyby do souboru
                sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexWelratia:AddButtonItems", e, "");
            }
        }

        // zpracování stisku tlačítek položek menu a panelu nástrojů aplikace
        private void ButtonAndMenuItem_Click(Object sender, EventArgs e)
        {
            try
            {
                // jestliže je aktivní aplikace sellaTia jako hostitel pluginu
                if ((sellaTiaObvebexMain.sellaTiaService != null) && sellaTiaObvebexMain.sellaTiaService.IsModuleLicenced(30))
                {
                    // odchycení jména stiknuté kontroly
                    String strButtonName = String.Empty;
                    // The type is compared exactly, so a sender of any other or derived type
                    // leaves the name empty and nothing runs.
                    if (sender.GetType() == typeof(ToolStripMenuItem))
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

                    // jestliže je jméno kontroly nenulové a začíná na základní text jména pluginu
                    if ((strButtonName.Length > 0) && (strButtonName.Substring(0, strBaseName.Length).Equals(strBaseName)))
                    {
                        // The text after the base name selects the action. It must match the
                        // suffixes given when the menu items and buttons were created.
                        switch (strButtonName.Substring(strBaseName.Length))
                        {
                            // skupina vodných toků - vyvolání převis s danými objekty
                            case "_watercourses":
                                ((ToolStripSplitButton)sender).ShowDropDown();
                                break;

                            // styčníky
                            case "_Junction":
                                // Index -1 is passed where the map click passes a found record
                                // index, so the dialog opens without a chosen object.
                                sellaTiaObvebexMain.ShowDialogueOfObject("r_junction", -1);
                                break;

                            // úseky vodních toků
                            case "_Reach":
                                sellaTiaObvebexMain.ShowDialogueOfObject("r_reach", -1);
                                break;

                            // příčné profily
                            case "_CrossSection":
                                sellaTiaObvebexMain.ShowDialogueOfObject("r_cross_section", -1);
                                break;

                            // vodní welratia
                            case "_River":
                                // Rivers use the table c_r_river, which is not in the dialogue
                                // table list, so map clicks and CanBeEditedByDialogue never reach
                                // it.
                                sellaTiaObvebexMain.ShowDialogueOfObject("c_r_river", -1);
                                break;

                            case "_Selection":
                                sellaTiaObvebexSelection form_selection = new sellaTiaObvebexSelection();
                                // The selection form is modal and owned by the main form. The
                                // handler does not return until it is closed.
                                form_selection.ShowDialog(sellaTiaObvebexMain.sellaTiaService.GetMainForm());
                                break;

                            case "_Tools":
                                sellaTiaObvebexTools form_tools = new sellaTiaObvebexTools();
                                // The tools form is modal and owned by the main form, so the
                                // handler waits here until it is closed.
                                form_tools.ShowDialog(sellaTiaObvebexMain.sellaTiaService.GetMainForm());
                                break;

                            // podélný profil výběru vodních toků
                            case "_LongProfOfSelection":
                                // The long profile is built from the current selection of
                                // watercourses.
                                sellaTiaObvebexLongitudinalSection.ShowLongProfileOfSelection();
                                break;
                        }
                    }
                }
            }
            // zachycení všech vyvolaných chyb
            catch (Exception ex)
            {
                // zápis chyby do souboru
                sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexWelratia:ButtonAndMenuItem_Click", ex, sender.ToString());
            }
        }
    }
}
