/*
 * Writes a longitudinal-profile description of an ordered chain of network features to an XML file
 * with a .vxml extension, then optionally opens that file. SaveAndOpenLongProfFile first decides
 * whether the profile is in pressure mode, then builds a "topology" element and a
 * "design_settings" element under a "water" root, in that order. Both use that same mode flag. The
 * topology holds terrain rows per node, material rows per pipe run and crossing rows, all placed
 * by a running stationing built from rounded item lengths. Terrain and material rows share one id
 * counter. Crossings are numbered separately from 1. Each builder logs its own exceptions and
 * returns whatever it built so far.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using System.IO;
using System.Diagnostics;
using sellaTia.TypeLib;
using sellaTia;

namespace sellaTia.Brararex.Voda
{
    internal static class sellaTiaObvebexVXML
    {
        /// <summary>
        /// Sentinel that the attribute getters return for a missing value. Every check in this file
        /// compares against it with exact equality. The optional parameters of the terrain builder
        /// default to it, so a value left at the sentinel produces no element.
        /// </summary>
        private const double NullValue = sellaTiaObvebexAttributes.NULL_VALUE;

        /// <summary>
        /// ListOfUsek must be ordered along the profile. Index 0 is read when bShowPressure is
        /// true, so an empty list throws there, and the catch below logs it. With bShowPressure
        /// false, an empty list yields a topology holding only navigation. Nothing is returned to
        /// the caller, so success and failure look the same to it.
        /// </summary>
        internal static void SaveAndOpenLongProfFile(List<sellaTia.TypeLib.IFeature> ListOfUsek, string strName, bool bShowPressure, string strSelectedDirectory = "", bool OpenAfterSaving = true)
        {
            try
            {
                // The directory returned by CheckDirectoryExists replaces the argument and becomes
                // the base for the file path.
                strSelectedDirectory = unEdObvebexMain.CheckDirectoryExists(strSelectedDirectory);
                // For example, strName "A1" produces "A1.vxml" inside the resolved directory. Any
                // existing file of that name is replaced.
                string strFilePath = Path.Combine(strSelectedDirectory, strName + ".vxml");
                if (strFilePath.Length > 0)
                {
                    // The old file is deleted before the document is built. If a later step
                    // throws, no file is left at the path, and the File.Exists check further down
                    // prevents opening anything.
                    if (File.Exists(strFilePath))
                    {
                        File.Delete(strFilePath);
                    }
                    
                    XmlDocument xmlDoc = new XmlDocument();
                    XmlDeclaration xmldecl = xmlDoc.CreateXmlDeclaration("1.0", string.Empty, string.Empty);
                    // The declaration carries the name of Encoding.Default. XmlDocument.Save to a
                    // path writes using the encoding named in the declaration, so the file's bytes
                    // follow the machine's default encoding.
                    xmldecl.Encoding = Encoding.Default.HeaderName;
                    xmlDoc.AppendChild(xmldecl);
                    XmlElement root = xmlDoc.CreateElement("water");
                    xmlDoc.AppendChild(root);

                    // Effective mode flag. Pressure mode is kept only when the first item's
                    // downstream node has a pressure level, taken from the simulation maximum or
                    // else from the report value. If neither exists, the whole file is written in
                    // plain mode: no pressure, flow or velocity in terrain rows, measure_height
                    // 100, the non-"_0" labels, and no full_flow_velocity band.
                    bool bShowPressure_2 = bShowPressure;
                    if (bShowPressure)
                    {
                        // This is the same node that the topology builder writes as its first
                        // terrain row at stationing 0. Only this one node decides the mode for the
                        // whole profile.
                        sellaTia.TypeLib.IFeature Node = sellaTiaObvebexAttributes.GetPipeDownstreamNode(ListOfUsek[0]);
                        double dLevelMax = sellaTiaObvebexAttributes.GetNodePressureLevel_SimulationMax(Node);
                        if (dLevelMax == NullValue)
                        {
                            dLevelMax = sellaTiaObvebexAttributes.GetNodePressureLevel_Report(Node);
                        }
                        if (dLevelMax == NullValue)
                        {
                            bShowPressure_2 = false;
                        }
                    }
                    // The topology and the design settings receive the same effective flag, so the
                    // data rows and the drawing layout always agree on the mode.
                    XmlElement topology = CreateTopologyElement(xmlDoc, ListOfUsek, bShowPressure_2);
                    root.AppendChild(topology);
                    XmlElement design_settings = CreateDesignSettingsElement(xmlDoc, strName, bShowPressure_2);
                    root.AppendChild(design_settings);
                    // Both builders catch their own errors and return partial elements. The file
                    // can therefore be saved even when one of its sections is incomplete.
                    xmlDoc.Save(strFilePath);
                    //STARTUP PROGRAM FileName can .TXT a other extensions .XML a .VXML
                    if (File.Exists(strFilePath) & OpenAfterSaving)
                    {
                        // Starts the saved path as a process, which relies on a program being
                        // associated with the .vxml extension. If starting fails, the exception is
                        // logged below, and the saved file remains.
                        Process.Start(strFilePath);
                    }
                }
            }
            catch (Exception ex)
            {
                // Every exception in this method is swallowed after logging with the method's
                // name. This includes failures from the path, deletion, pressure lookups, saving
                // and opening.
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexVXML:SaveAndOpenLongProfFile", ex, "");
            }
        }

        /// <summary>
        /// Produces fixed layout values as text. Only the localized "labelt" texts and the values
        /// switched by IsPressureHeight depend on input. Bands are given as start/end pairs that
        /// stack without gaps. Upper bands: bore 2350–2400, parcel 2400–2440, agriculture
        /// 2440–2480, cadaster 2480–2520. Lower bands: dn_mater_lenght 175–215, slope_lenght
        /// 255–295, desg_pipe_top_level 210–350.
        /// </summary>
        private static XmlElement CreateDesignSettingsElement(XmlDocument xmlDoc, string strName, bool IsPressureHeight)
        {
            XmlElement design_settings = xmlDoc.CreateElement("design_settings");
            try
            {
                // Element names are written exactly as spelled here, including "slope_lenght" and
                // "dn_mater_lenght". Changing the spelling changes the file content.
                XmlElement elem = CreateElement(xmlDoc, "usr_plain_use", "0");
                design_settings.AppendChild(elem);
                
                elem = xmlDoc.CreateElement("frame");
                elem.AppendChild(CreateElement(xmlDoc, "on", "1"));
                elem.AppendChild(CreateElement(xmlDoc, "left", "1150"));
                elem.AppendChild(CreateElement(xmlDoc, "top", "2570"));
                elem.AppendChild(CreateElement(xmlDoc, "right", "2100"));
                elem.AppendChild(CreateElement(xmlDoc, "bottom", "400"));
                design_settings.AppendChild(elem);

                elem = xmlDoc.CreateElement("stamp");
                elem.AppendChild(CreateElement(xmlDoc, "on", "0"));
                elem.AppendChild(CreateElement(xmlDoc, "right", "100"));
                elem.AppendChild(CreateElement(xmlDoc, "bottom", "100"));
                elem.AppendChild(CreateElement(xmlDoc, "width", "1800"));
                elem.AppendChild(CreateElement(xmlDoc, "height", "1000"));
                design_settings.AppendChild(elem);

                elem = xmlDoc.CreateElement("arrmarks");
                elem.AppendChild(CreateElement(xmlDoc, "on", "1"));
                elem.AppendChild(CreateElement(xmlDoc, "distance", "2100"));
                design_settings.AppendChild(elem);

                // The font is a single text element rather than a group with an "on" switch.
                elem = CreateElement(xmlDoc, "font", "Arial CE");
                design_settings.AppendChild(elem);

                elem = xmlDoc.CreateElement("cadaster");
                elem.AppendChild(CreateElement(xmlDoc, "on", "1"));
                // Each label is localized at save time through UpdateLanguageOfTextItem. The file
                // therefore carries label text in the language active when it was saved.
                elem.AppendChild(CreateElement(xmlDoc, "labelt", unEdObvebexMain.UpdateLanguageOfTextItem("lp_settings_cadaster")));
                elem.AppendChild(CreateElement(xmlDoc, "label_height", "20"));
                elem.AppendChild(CreateElement(xmlDoc, "description_height", "16"));
                elem.AppendChild(CreateElement(xmlDoc, "start", "2480"));
                elem.AppendChild(CreateElement(xmlDoc, "end", "2520"));
                design_settings.AppendChild(elem);

                elem = xmlDoc.CreateElement("agriculture");
                elem.AppendChild(CreateElement(xmlDoc, "on", "1"));
                elem.AppendChild(CreateElement(xmlDoc, "labelt", unEdObvebexMain.UpdateLanguageOfTextItem("lp_settings_agriculture")));
                elem.AppendChild(CreateElement(xmlDoc, "label_height", "20"));
                elem.AppendChild(CreateElement(xmlDoc, "description_height", "16"));
                elem.AppendChild(CreateElement(xmlDoc, "start", "2440"));
                elem.AppendChild(CreateElement(xmlDoc, "end", "2480"));
                design_settings.AppendChild(elem);

                elem = xmlDoc.CreateElement("parcel");
                elem.AppendChild(CreateElement(xmlDoc, "on", "1"));
                elem.AppendChild(CreateElement(xmlDoc, "labelt", unEdObvebexMain.UpdateLanguageOfTextItem("lp_settings_parcel")));
                elem.AppendChild(CreateElement(xmlDoc, "label_height", "20"));
                elem.AppendChild(CreateElement(xmlDoc, "description_height", "16"));
                elem.AppendChild(CreateElement(xmlDoc, "start", "2400"));
                elem.AppendChild(CreateElement(xmlDoc, "end", "2440"));
                design_settings.AppendChild(elem);

                elem = xmlDoc.CreateElement("bore");
                elem.AppendChild(CreateElement(xmlDoc, "on", "1"));
                elem.AppendChild(CreateElement(xmlDoc, "labelt", unEdObvebexMain.UpdateLanguageOfTextItem("lp_settings_bore")));
                elem.AppendChild(CreateElement(xmlDoc, "label_height", "20"));
                elem.AppendChild(CreateElement(xmlDoc, "description_height", "16"));
                elem.AppendChild(CreateElement(xmlDoc, "start", "2350"));
                elem.AppendChild(CreateElement(xmlDoc, "end", "2400"));
                design_settings.AppendChild(elem);

                // The title has a start but no end, unlike the data bands. Its heights of 40 and
                // 30 are larger than the 20/16 used by the bands.
                elem = xmlDoc.CreateElement("title");
                elem.AppendChild(CreateElement(xmlDoc, "on", "1"));
                elem.AppendChild(CreateElement(xmlDoc, "labelt", unEdObvebexMain.UpdateLanguageOfTextItem("lp_settings_title")));
                elem.AppendChild(CreateElement(xmlDoc, "label_height", "40"));
                elem.AppendChild(CreateElement(xmlDoc, "description_height", "30"));
                elem.AppendChild(CreateElement(xmlDoc, "start", "1760"));
                design_settings.AppendChild(elem);

                elem = CreateElement(xmlDoc, "descr_height", "16");
                design_settings.AppendChild(elem);

                // start_vb equals the bore band's start of 2350, the lowest of the four upper
                // bands.
                elem = CreateElement(xmlDoc, "start_vb", "2350");
                design_settings.AppendChild(elem);

                // Only measure_height depends on the mode: 500 in pressure mode and 100 otherwise.
                // measure_length stays at 1000.
                elem = xmlDoc.CreateElement("measure");
                elem.AppendChild(CreateElement(xmlDoc, "on", "1"));
                elem.AppendChild(CreateElement(xmlDoc, "labelt", unEdObvebexMain.UpdateLanguageOfTextItem("lp_settings_measure")));
                elem.AppendChild(CreateElement(xmlDoc, "measure_length", "1000"));
                if (IsPressureHeight)
                {
                    elem.AppendChild(CreateElement(xmlDoc, "measure_height", "500"));
                }
                else
                {
                    elem.AppendChild(CreateElement(xmlDoc, "measure_height", "100"));
                }
                elem.AppendChild(CreateElement(xmlDoc, "label_height", "30"));
                elem.AppendChild(CreateElement(xmlDoc, "start", "1530"));
                design_settings.AppendChild(elem);

                // This band is written with "on" set to 0, while the neighbouring bands below it
                // are switched on.
                elem = xmlDoc.CreateElement("desg_elev_modif_terr");
                elem.AppendChild(CreateElement(xmlDoc, "on", "0"));
                elem.AppendChild(CreateElement(xmlDoc, "labelt", unEdObvebexMain.UpdateLanguageOfTextItem("lp_settings_desg_elev_modif_terr")));
                elem.AppendChild(CreateElement(xmlDoc, "label_height", "20"));
                elem.AppendChild(CreateElement(xmlDoc, "description_height", "16"));
                elem.AppendChild(CreateElement(xmlDoc, "start", "470"));
                elem.AppendChild(CreateElement(xmlDoc, "end", "600"));
                design_settings.AppendChild(elem);

                elem = xmlDoc.CreateElement("depth_excavation");
                elem.AppendChild(CreateElement(xmlDoc, "on", "1"));
                // In pressure mode this band, desg_pipe_top_level and slope_lenght take the label
                // keys ending in "_0". Each of these keys must exist for the lookup.
                if (IsPressureHeight)
                {
                    elem.AppendChild(CreateElement(xmlDoc, "labelt", unEdObvebexMain.UpdateLanguageOfTextItem("lp_settings_depth_excavation_0")));
                }
                else
                {
                    elem.AppendChild(CreateElement(xmlDoc, "labelt", unEdObvebexMain.UpdateLanguageOfTextItem("lp_settings_depth_excavation")));
                }
                elem.AppendChild(CreateElement(xmlDoc, "label_height", "20"));
                elem.AppendChild(CreateElement(xmlDoc, "description_height", "16"));
                elem.AppendChild(CreateElement(xmlDoc, "start", "370"));
                elem.AppendChild(CreateElement(xmlDoc, "end", "450"));
                design_settings.AppendChild(elem);

                elem = xmlDoc.CreateElement("desg_pipe_top_level");
                elem.AppendChild(CreateElement(xmlDoc, "on", "1"));
                if (IsPressureHeight)
                {
                    elem.AppendChild(CreateElement(xmlDoc, "labelt", unEdObvebexMain.UpdateLanguageOfTextItem("lp_settings_desg_pipe_top_level_0")));
                }
                else
                {
                    elem.AppendChild(CreateElement(xmlDoc, "labelt", unEdObvebexMain.UpdateLanguageOfTextItem("lp_settings_desg_pipe_top_level")));
                }
                elem.AppendChild(CreateElement(xmlDoc, "label_height", "20"));
                elem.AppendChild(CreateElement(xmlDoc, "description_height", "16"));
                elem.AppendChild(CreateElement(xmlDoc, "start", "210"));
                elem.AppendChild(CreateElement(xmlDoc, "end", "350"));
                design_settings.AppendChild(elem);

                elem = xmlDoc.CreateElement("desg_elev_nature_terr");
                elem.AppendChild(CreateElement(xmlDoc, "on", "1"));
                elem.AppendChild(CreateElement(xmlDoc, "labelt", unEdObvebexMain.UpdateLanguageOfTextItem("lp_settings_desg_elev_nature_terr")));
                elem.AppendChild(CreateElement(xmlDoc, "label_height", "20"));
                elem.AppendChild(CreateElement(xmlDoc, "description_height", "16"));
                elem.AppendChild(CreateElement(xmlDoc, "start", "30"));
                elem.AppendChild(CreateElement(xmlDoc, "end", "190"));
                design_settings.AppendChild(elem);

                // reference_plane and desg_stationing carry only a label and heights, with no
                // "on", start or end children.
                elem = xmlDoc.CreateElement("reference_plane");
                elem.AppendChild(CreateElement(xmlDoc, "labelt", unEdObvebexMain.UpdateLanguageOfTextItem("lp_settings_reference_plane")));
                elem.AppendChild(CreateElement(xmlDoc, "label_height", "20"));
                elem.AppendChild(CreateElement(xmlDoc, "description_height", "16"));
                design_settings.AppendChild(elem);

                elem = xmlDoc.CreateElement("desg_stationing");
                elem.AppendChild(CreateElement(xmlDoc, "labelt", unEdObvebexMain.UpdateLanguageOfTextItem("lp_settings_desg_stationing")));
                elem.AppendChild(CreateElement(xmlDoc, "label_height", "20"));
                elem.AppendChild(CreateElement(xmlDoc, "description_height", "16"));
                design_settings.AppendChild(elem);

                elem = xmlDoc.CreateElement("slope_lenght");
                elem.AppendChild(CreateElement(xmlDoc, "on", "1"));
                if (IsPressureHeight)
                {
                    elem.AppendChild(CreateElement(xmlDoc, "labelt", unEdObvebexMain.UpdateLanguageOfTextItem("lp_settings_slope_lenght_0")));
                }
                else
                {
                    elem.AppendChild(CreateElement(xmlDoc, "labelt", unEdObvebexMain.UpdateLanguageOfTextItem("lp_settings_slope_lenght")));
                }
                elem.AppendChild(CreateElement(xmlDoc, "label_height", "20"));
                elem.AppendChild(CreateElement(xmlDoc, "description_height", "16"));
                elem.AppendChild(CreateElement(xmlDoc, "start", "255"));
                elem.AppendChild(CreateElement(xmlDoc, "end", "295"));
                design_settings.AppendChild(elem);

                elem = xmlDoc.CreateElement("dn_mater_lenght");
                elem.AppendChild(CreateElement(xmlDoc, "on", "1"));
                elem.AppendChild(CreateElement(xmlDoc, "labelt", unEdObvebexMain.UpdateLanguageOfTextItem("lp_settings_dn_mater_lenght")));
                elem.AppendChild(CreateElement(xmlDoc, "label_height", "20"));
                elem.AppendChild(CreateElement(xmlDoc, "description_height", "16"));
                elem.AppendChild(CreateElement(xmlDoc, "start", "175"));
                elem.AppendChild(CreateElement(xmlDoc, "end", "215"));
                design_settings.AppendChild(elem);

                // This band exists only in pressure mode. Its range of 215–255 fills exactly the
                // gap between the end of dn_mater_lenght at 215 and the start of slope_lenght at
                // 255.
                if (IsPressureHeight)
                {
                    elem = xmlDoc.CreateElement("full_flow_velocity");
                    elem.AppendChild(CreateElement(xmlDoc, "on", "1"));
                    elem.AppendChild(CreateElement(xmlDoc, "labelt", unEdObvebexMain.UpdateLanguageOfTextItem("lp_settings_full_flow_velocity")));
                    elem.AppendChild(CreateElement(xmlDoc, "label_height", "30"));
                    elem.AppendChild(CreateElement(xmlDoc, "description_height", "20"));
                    elem.AppendChild(CreateElement(xmlDoc, "start", "215"));
                    elem.AppendChild(CreateElement(xmlDoc, "end", "255"));
                    design_settings.AppendChild(elem);
                }

                // These numeric settings are literal strings with a dot as decimal separator, so
                // they do not depend on the current culture.
                elem = CreateElement(xmlDoc, "displ_elevations", "0");
                design_settings.AppendChild(elem);

                elem = CreateElement(xmlDoc, "displ_elevations_min_length", "2.00");
                design_settings.AppendChild(elem);

                elem = CreateElement(xmlDoc, "displ_elevations_min_height", "0.05");
                design_settings.AppendChild(elem);

                // Colours are written as decimal integer strings and copied into the file
                // unchanged.
                elem = xmlDoc.CreateElement("colors");
                elem.AppendChild(CreateElement(xmlDoc, "clr_objects", "0"));
                elem.AppendChild(CreateElement(xmlDoc, "clr_pipe_protect", "8421504"));
                elem.AppendChild(CreateElement(xmlDoc, "clr_mains", "255"));
                if (IsPressureHeight)
                {
                    elem.AppendChild(CreateElement(xmlDoc, "clr_modf_terrain", "255"));
                }
                else
                {
                    elem.AppendChild(CreateElement(xmlDoc, "clr_modf_terrain", "255"));
                }
                elem.AppendChild(CreateElement(xmlDoc, "clr_pipe", "16711680"));
                elem.AppendChild(CreateElement(xmlDoc, "clr_side_run_level", "0"));
                design_settings.AppendChild(elem);

                elem = CreateElement(xmlDoc, "dist_leg", "1100");
                design_settings.AppendChild(elem);

                // The sys_* switches and every thick_* value are fixed at "1".
                elem = CreateElement(xmlDoc, "sys_depth_excav", "1");
                design_settings.AppendChild(elem);

                elem = CreateElement(xmlDoc, "sys_depth_auto", "1");
                design_settings.AppendChild(elem);

                elem = CreateElement(xmlDoc, "thick_base", "1");
                design_settings.AppendChild(elem);

                elem = CreateElement(xmlDoc, "thick_nature_terrain", "1");
                design_settings.AppendChild(elem);

                elem = CreateElement(xmlDoc, "thick_new_terrain", "1");
                design_settings.AppendChild(elem);

                elem = CreateElement(xmlDoc, "thick_tab", "1");
                design_settings.AppendChild(elem);

                elem = CreateElement(xmlDoc, "thick_frame", "1");
                design_settings.AppendChild(elem);

                elem = CreateElement(xmlDoc, "thick_objects", "1");
                design_settings.AppendChild(elem);

                elem = CreateElement(xmlDoc, "thick_mains", "1");
                design_settings.AppendChild(elem);

                elem = CreateElement(xmlDoc, "thick_default", "1");
                design_settings.AppendChild(elem);

                elem = CreateElement(xmlDoc, "thick_side_run", "1");
                design_settings.AppendChild(elem);

                elem = CreateElement(xmlDoc, "thick_pipe", "1");
                design_settings.AppendChild(elem);

            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexVXML:SaveAndOpenLongProfFile", ex, "");
            }
            // The element is returned even after a caught exception, holding only the children
            // appended before the failure.
            return design_settings;
        }

        /// <summary>
        /// Function creates subelements for topology in Long profile xml
        /// </summary>
        private static XmlElement CreateTopologyElement(XmlDocument xmlDoc, List<sellaTia.TypeLib.IFeature> ListOfUsek, bool IsPressureHeight)
        {
            // Children are appended in a fixed order: navigation first, then all terrain rows,
            // then material and crossing rows interleaved per item.
            XmlElement topology = xmlDoc.CreateElement("topology");
            try
            {
                XmlElement navigation = xmlDoc.CreateElement("navigation");
                // The navigation origin is fixed at 0,0 with an angle of 180, independent of the
                // features.
                navigation.AppendChild(CreateElement(xmlDoc, "coordinate_x", "0.00"));
                navigation.AppendChild(CreateElement(xmlDoc, "coordinate_y", "0.00"));
                navigation.AppendChild(CreateElement(xmlDoc, "oriented_angle", "180.00"));
                topology.AppendChild(navigation);

                sellaTia.TypeLib.IFeature Node = null;
                // A single id counter is shared by terrain and material rows. For example, with
                // three pipes whose nodes all exist, terrain rows get ids 0–3 and material rows
                // continue from 4.
                int global_id = 0;
                double stationing = 0;
                double pipe_Length = 0;
                int usek_count = ListOfUsek.Count;
                // First pass: writes terrain rows only. The second pass below recomputes the same
                // lengths for material and crossing rows.
                for (int i1 = 0; i1 < usek_count; i1++)
                {
                    if (i1 == 0)//In the first iteration it processes the beginning node.
                    {
                        // The first item's downstream node becomes the row at stationing 0. If it
                        // is null, the profile starts with the row at the end of the first item.
                        Node = sellaTiaObvebexAttributes.GetPipeDownstreamNode(ListOfUsek[i1]);
                        if (Node != null)
                        {
                            XmlElement terrain1 = CreateTopologyTerrainElement(xmlDoc, stationing, global_id, Node, ListOfUsek[i1], IsPressureHeight);
                            global_id++;
                            topology.AppendChild(terrain1);
                        }
                    }
                    // Each pipe adds one terrain row at its upstream node, after the stationing is
                    // advanced by that pipe's length. With n pipes there are up to n+1 terrain
                    // rows, and a pipe whose upstream node is null adds no row but still
                    // advances the stationing in this loop.
                    Node = sellaTiaObvebexAttributes.GetPipeUpstreamNode(ListOfUsek[i1]);
                    //calculation of pipe length
                    if (string.Equals(ListOfUsek[i1].Parent.Name, "v_potrubi"))
                    {
                        pipe_Length = sellaTiaObvebexAttributes.GetPipeLength(ListOfUsek[i1]);
                    }
                    else
                    {
                        pipe_Length = unEdObvebexMain.LengthOfPolyline(ListOfUsek[i1].GraphicObject.Vertexes);
                    }
                    // The same 10-metre fallback is used in the second pass, so both passes
                    // produce identical stationing values.
                    if (pipe_Length == NullValue)
                    {
                        pipe_Length = 10;
                    }
                    // Rounding before adding makes the stationing a sum of rounded lengths. For
                    // example, lengths 12.346 and 7.004 become 12.35 and 7.00, giving stations
                    // 12.35 and 19.35.
                    pipe_Length = System.Math.Round(pipe_Length, 2);
                    stationing = stationing + pipe_Length;
                    //the other nodes were processed after each iteration
                    if (Node != null)
                    {
                        XmlElement terrain2 = CreateTopologyTerrainElement(xmlDoc, stationing, global_id, Node, ListOfUsek[i1], IsPressureHeight);
                        global_id++;
                        topology.AppendChild(terrain2);
                    }
                }
                #region USEKY
                // Resetting to zero makes the second pass reproduce the terrain stations. Each
                // material and crossing row is therefore tied to the end station of its item.
                stationing = 0;
                bool mergePipes = false;
                // Crossing ids count from 1 across the whole profile and are independent of
                // global_id.
                int index_objekt = 1;
                int nPocetKolizi = 0;
                List<int> CrossingPoints = null;
                for (int i1 = 0; i1 < usek_count; i1++)
                {
                    //calculation of pipe length
                    if (string.Equals(ListOfUsek[i1].Parent.Name, "v_potrubi"))
                    {
                        pipe_Length = sellaTiaObvebexAttributes.GetPipeLength(ListOfUsek[i1]);
                        // A pipe is merged into the next one when that next item is also in
                        // "v_potrubi" and has an equal diameter and equal material string.
                        // Diameters are compared with exact equality, so two missing diameters
                        // also count as equal. The last item never merges.
                        if (i1 < usek_count - 1 && string.Equals(ListOfUsek[i1 + 1].Parent.Name, "v_potrubi"))
                        {//the next pipe is also
                            mergePipes = false;
                            double dDiameter1 = sellaTiaObvebexAttributes.GetPipeDiameter(ListOfUsek[i1]);
                            double dDiameter2 = sellaTiaObvebexAttributes.GetPipeDiameter(ListOfUsek[i1 + 1]);
                            if (dDiameter1 == dDiameter2)
                            {
                                string sMaterial1 = sellaTiaObvebexAttributes.GetPipeMaterial(ListOfUsek[i1]);
                                string sMaterial2 = sellaTiaObvebexAttributes.GetPipeMaterial(ListOfUsek[i1 + 1]);
                                if (sMaterial1.Equals(sMaterial2))
                                {
                                    // A merged pipe writes no material row. The next unmerged row,
                                    // at its own end station, covers the whole run. For example, A
                                    // (50 m) and B (30 m) with the same diameter and material,
                                    // followed by C of another diameter, give rows at 80 and at 80
                                    // plus the length of C.
                                    mergePipes = true;
                                }
                            }
                        }
                        else
                        {
                            mergePipes = false;
                        }
                    }
                    else
                    {
                        pipe_Length = unEdObvebexMain.LengthOfPolyline(ListOfUsek[i1].GraphicObject.Vertexes);
                        // Non-pipe items never merge and always write their own material row.
                        mergePipes = false;
                    }
                    //in the lengths of some pipes, the null value is stored - this is just an error, I simply save a value of 10 metres everywhere
                    if (pipe_Length == NullValue)
                    {
                        pipe_Length = 10;
                    }
                    pipe_Length = System.Math.Round(pipe_Length, 2);
                    stationing = stationing + pipe_Length;

                    if (!mergePipes)
                    {
                        // The material row is placed at the end station of the item, not at its
                        // start.
                        XmlElement material = CreateTopologyMaterialElement(xmlDoc, stationing, global_id, ListOfUsek[i1]);
                        global_id++;
                        topology.AppendChild(material);
                    }

                    // The returned values are indexes into unEdObvebexMain.ListOfCrossingPoints.
                    // Each one becomes a crossing row positioned relative to this item's end
                    // station.
                    CrossingPoints = unEdObvebexMain.GetIndexesOfCrossingPointsOnLine(ListOfUsek[i1]);
                    if (CrossingPoints != null && CrossingPoints.Count > 0)
                    {
                        nPocetKolizi = CrossingPoints.Count;
                        for (int j = 0; j < nPocetKolizi; j++)
                        {
                            XmlElement crossing = CreateTopologyCrossingElement(xmlDoc, index_objekt, stationing, CrossingPoints[j]);
                            topology.AppendChild(crossing);
                            index_objekt = index_objekt + 1;
                        }
                    }
                } 
                #endregion
            }
            catch (Exception ex)
            {
                // On an exception the partial topology is returned, and saving still goes ahead
                // with it.
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexVXML:CreateTopologyElement", ex, "");
            }
            return topology;
        }

        /// <summary>
        /// Converts one node, plus the item it belongs to, into terrain values. Missing terrain
        /// becomes 0. A missing node elevation leaves out the name, the angle and the pipe levels.
        /// In pressure mode, the pressure comes from the node, while flow and velocity come from
        /// the item. The first row uses the first item, and every later row uses the item whose
        /// upstream node it is.
        /// </summary>
        private static XmlElement CreateTopologyTerrainElement(XmlDocument xmlDoc, double stationing, int global_id, sellaTia.TypeLib.IFeature uzel, sellaTia.TypeLib.IFeature usek, bool IsPressureHeight)
        {
            double terrain = sellaTiaObvebexAttributes.GetNodeTerrain(uzel);
            if (terrain == NullValue)
            {
                terrain = 0;
            }
            double dNodeLevel = sellaTiaObvebexAttributes.GetNodeElevation(uzel);
            string nodeName = string.Empty;
            double NodeSlopeAngle = NullValue;
            // Only a node with a known elevation gets its ID as name and the fixed angle of 180.
            if (dNodeLevel != NullValue)
            {
                nodeName = uzel.sellaTiaID;
                NodeSlopeAngle = 180;
            }

            double dPressureLimit = NullValue;
            double dFlow = NullValue;
            double dVelocity = NullValue;
            if (IsPressureHeight)
            {
                //max pressure level in node
                dPressureLimit = sellaTiaObvebexAttributes.GetNodePressureLevel_SimulationMax(uzel);
                // Each of the three pressure-mode values tries the simulation maximum first and
                // falls back to the report value. A value that is still missing stays at the
                // sentinel and is left out of the row.
                if (dPressureLimit == NullValue)
                {
                    dPressureLimit = sellaTiaObvebexAttributes.GetNodePressureLevel_Report(uzel);
                }
                //max flow
                dFlow = sellaTiaObvebexAttributes.GetPipeFlow_SimulationMax(usek);
                if (dFlow == NullValue)
                {
                    dFlow = sellaTiaObvebexAttributes.GetPipeFlow_Report(usek);
                }
                //Maximum velocity inside the pipe
                dVelocity = sellaTiaObvebexAttributes.GetPipeVelocity_SimulationMax(usek);
                if (dVelocity == NullValue)
                {
                    dVelocity = sellaTiaObvebexAttributes.GetPipeVelocity_Report(usek);
                }
            }
            return CreateTopologyTerrainElement(xmlDoc, stationing, global_id, terrain, dNodeLevel, nodeName, NodeSlopeAngle, dFlow, dVelocity, dPressureLimit);
        }

        /// <summary>
        /// Always writes stationing and two terrain elevations. Each other value is written only
        /// when it differs from the sentinel, or for name only when it is non-empty. Numbers pass
        /// through GetSQLFormOfNumber.
        /// </summary>
        private static XmlElement CreateTopologyTerrainElement(XmlDocument xmlDoc, double stationing, int global_id,
            double terrain, double pipe_level = NullValue, string name = "", double angle = NullValue,
            double dFlow = NullValue, double dVelocity = NullValue, double dPressure = NullValue)
        {
            XmlElement element = xmlDoc.CreateElement("terrain");
            element.SetAttribute("id", global_id.ToString());

            element.AppendChild(CreateElement(xmlDoc, "stationing", unEdObvebexMain.GetSQLFormOfNumber(stationing)));
            element.AppendChild(CreateElement(xmlDoc, "elev_nature_terr", unEdObvebexMain.GetSQLFormOfNumber(terrain)));
            // The natural and the modified terrain elevation both receive the same value.
            element.AppendChild(CreateElement(xmlDoc, "elev_modif_terr", unEdObvebexMain.GetSQLFormOfNumber(terrain)));
            if (pipe_level != NullValue)
            {
                // The top and bottom pipe levels both carry the node elevation, and subbase is
                // fixed at 0.00.
                element.AppendChild(CreateElement(xmlDoc, "pipe_top_level", unEdObvebexMain.GetSQLFormOfNumber(pipe_level)));
                element.AppendChild(CreateElement(xmlDoc, "pipe_bott_level", unEdObvebexMain.GetSQLFormOfNumber(pipe_level)));
                element.AppendChild(CreateElement(xmlDoc, "subbase", "0.00"));
            }
            if (dFlow != NullValue)
            {
                element.AppendChild(CreateElement(xmlDoc, "full_flow", unEdObvebexMain.GetSQLFormOfNumber(dFlow)));
            }

            if (dVelocity != NullValue)
            {
                element.AppendChild(CreateElement(xmlDoc, "max_velocity", unEdObvebexMain.GetSQLFormOfNumber(dVelocity)));
            }
            if (dPressure != NullValue)
            {
                element.AppendChild(CreateElement(xmlDoc, "level_pressure", unEdObvebexMain.GetSQLFormOfNumber(dPressure)));
            }
            if (name.Length > 0)
            {
                element.AppendChild(CreateElement(xmlDoc, "name", name));
            }
            if (angle != NullValue)
            {
                element.AppendChild(CreateElement(xmlDoc, "angle", unEdObvebexMain.GetSQLFormOfNumber(angle)));
            }
            return element;
        }

        /// <summary>
        /// Builds a material row. For "v_potrubi" items the diameter attribute is multiplied by
        /// 1000, so 0.15 becomes 150, or 0 when missing. Other items get dn 0, and their name comes
        /// from the node note or, if that is empty, the localized "names." text for their layer.
        /// </summary>
        private static XmlElement CreateTopologyMaterialElement(XmlDocument xmlDoc, double stationing, int global_id, sellaTia.TypeLib.IFeature usek)
        {
            double diameter = 0;
            //DN in mm
            if (string.Equals(usek.Parent.Name, "v_potrubi"))
            {
                diameter = sellaTiaObvebexAttributes.GetPipeDiameter(usek);
                if (diameter == NullValue)
                {
                    diameter = 0;
                }
                else
                {
                    diameter = 1000 * diameter;
                }
            }
            string sMaterial = string.Empty;
            if (string.Equals(usek.Parent.Name, "v_potrubi"))
            {
                sMaterial = sellaTiaObvebexAttributes.GetPipeMaterial(usek);
                // An empty material string is written as "-", so the name element always has text
                // for pipes.
                if (sMaterial.Length < 1)
                {
                    sMaterial = "-";
                }
            }
            else
            {
                sMaterial = sellaTiaObvebexAttributes.GetNodeNote(usek);
                if (sMaterial.Length < 1)
                {
                    sMaterial = unEdObvebexMain.unEdService.GetLanguageCorrectTextOfItem("names." + usek.Parent.Name);
                }
            }
            XmlElement element = xmlDoc.CreateElement("material");
            element.SetAttribute("id", global_id.ToString());
            element.AppendChild(CreateElement(xmlDoc, "stationing", unEdObvebexMain.GetSQLFormOfNumber(stationing)));
            // The diameter is rounded to 3 decimals after scaling, before formatting.
            element.AppendChild(CreateElement(xmlDoc, "dn", unEdObvebexMain.GetSQLFormOfNumber(System.Math.Round(diameter, 3))));
            element.AppendChild(CreateElement(xmlDoc, "name", sMaterial));
            return element;
        }

        /// <summary>
        /// pozice becomes the id attribute, and stationing is the end station of the item that
        /// holds the crossing. cross_point_index must be a valid index into
        /// unEdObvebexMain.ListOfCrossingPoints.
        /// </summary>
        private static XmlElement CreateTopologyCrossingElement(XmlDocument xmlDoc, int pozice, double stationing, int cross_point_index)
        {
            XmlElement element = xmlDoc.CreateElement("object_crossing");
            element.SetAttribute("id", pozice.ToString());//the order number of the object
            //stationing - one end
            XmlElement xml_Subelement = xmlDoc.CreateElement("stationing");
            // The crossing sits back from the item's end by system_feature_distance. For example,
            // end station 80.00 and distance 25.5 give 54.50.
            double dNumberValue = stationing - unEdObvebexMain.ListOfCrossingPoints[cross_point_index].system_feature_distance;
            xml_Subelement.InnerText = unEdObvebexMain.GetSQLFormOfNumber(dNumberValue);
            element.AppendChild(xml_Subelement);
            //IntersectionLvl_Z
            xml_Subelement = xmlDoc.CreateElement("bottom_level");
            dNumberValue = unEdObvebexMain.ListOfCrossingPoints[cross_point_index].point.Z;
            xml_Subelement.InnerText = unEdObvebexMain.GetSQLFormOfNumber(System.Math.Round(dNumberValue, 2));
            element.AppendChild(xml_Subelement);
            //Horizontal profile of the crossing in mm (converts from metres)
            xml_Subelement = xmlDoc.CreateElement("profile");
            dNumberValue = 1000 * unEdObvebexMain.ListOfCrossingPoints[cross_point_index].sirka;
            // The profile is rounded to a whole number and formatted with ToString instead of
            // GetSQLFormOfNumber, unlike the other numbers in the row.
            xml_Subelement.InnerText = System.Math.Round(dNumberValue, 0).ToString();
            element.AppendChild(xml_Subelement);
            //The pipe attribute Name in the crossing
            xml_Subelement = xmlDoc.CreateElement("name");
            xml_Subelement.InnerText = unEdObvebexMain.ListOfCrossingPoints[cross_point_index].description;
            element.AppendChild(xml_Subelement);

            return element;
        }

        /// <summary>
        /// Creates a leaf element holding text. Because InnerText is used, markup characters in the
        /// value are escaped when the document is saved.
        /// </summary>
        private static XmlElement CreateElement(XmlDocument xmlDoc, string sName, string sInnerText)
        {
            XmlElement element = xmlDoc.CreateElement(sName);
            element.InnerText = sInnerText;
            return element;
        }

        /// <summary>
        /// Returns the named attribute's text. It returns an empty string when root is null, when
        /// it has no attributes, or when the name is not among them.
        /// </summary>
        internal static string GetElementAttributeValue(XmlNode root, string strAttributeName)
        {
            if (root != null && root.Attributes.Count > 0)
            {
                XmlNode elm = root.Attributes.GetNamedItem(strAttributeName);
                if (elm != null)
                    return (elm.InnerText);
                else
                {
                    XmlAttribute att = (XmlAttribute)root.Attributes.GetNamedItem(strAttributeName);
                    if (att != null)
                        return (att.Value);
                }
            }
            return string.Empty;
        }
    }
}
