/*
 * Builds direction vectors from one source rain gauge to other gauges, derives ARF values from the
 * ratio of event rainfall depths at the two ends of each vector, lays points at tenth steps of ARF
 * along each vector, joins the points of one level into spline regions, and tags catchments whose
 * centroid falls in a region. Separate helpers find rainfall events in a time series, filter them
 * by duration and total, and pair the events of two series. The methods share data only through
 * tables the service holds under names such as rg_direction_vectors and rg_arf_points. So
 * direction vectors must exist before ARF points are made, and ARF points before regions are drawn
 * or catchments tagged.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using sellaTia.Common;
using sellaTia.TypeLib;

using System.Linq;
using System.Drawing;
using ZedGraph;

namespace sellaTia.Brararex.Hydro
{
    /// <summary>
    /// Has no fields. The table methods exchange data through the service's named tables, while the
    /// time-series methods pass a PointPairList and lists of (begin, end) index points from one
    /// call to the next.
    /// </summary>
    internal static class sellaTiaObvebexARF
    {
        #region interface methods

        /// <summary>
        /// Show, unlike ShowDialog, returns at once; giving the main form as owner keeps the
        /// dialogue above that form.
        /// </summary>
        internal static void OpenAndRunARFDialogue()
        {
            sellaTiaObvebexARFDialogue frmARF = new sellaTiaObvebexARFDialogue();
            frmARF.Show(sellaTiaObvebexMain.sellaTiaService.GetMainForm());
        }

        /// <summary>
        /// Nothing is removed: each record is only marked as disabled. A table name the service
        /// does not hold does nothing. The table is fetched again on every access, and each loop
        /// reads its count once before it starts.
        /// </summary>
        internal static void DeleteAllRecordsInTable(string table_name)
        {
            if (sellaTiaObvebexMain.sellaTiaService.Tables.ContainsKey(table_name))
            {
                List<string> listOfFeatureTables = sellaTiaObvebexMain.sellaTiaService.GetListOfFeatureTableNames();
                // Membership in the feature-table list chooses how records are disabled. A null
                // list falls through to the DataTable branch, which writes to an ENABLED column on
                // every row.
                if (listOfFeatureTables != null && listOfFeatureTables.Contains(table_name))
                {
                    if (sellaTiaObvebexMain.sellaTiaService.get_Table(table_name).Features != null
                        && sellaTiaObvebexMain.sellaTiaService.get_Table(table_name).Features.Count > 0)
                    {
                        int count = sellaTiaObvebexMain.sellaTiaService.get_Table(table_name).Features.Count;
                        for (int i = 0; i < count; i++)
                        {
                            if (sellaTiaObvebexMain.sellaTiaService.get_Table(table_name).Features[i] != null)
                            {
                                sellaTiaObvebexMain.sellaTiaService.get_Table(table_name).Features[i].Enabled = false;
                            }
                        }
                    }
                }
                else
                {
                    if (sellaTiaObvebexMain.sellaTiaService.get_Table(table_name).DataTable.Rows.Count > 0)
                    {
                        int count = sellaTiaObvebexMain.sellaTiaService.get_Table(table_name).DataTable.Rows.Count;
                        for (int i = 0; i < count; i++)
                        {
                            sellaTiaObvebexMain.sellaTiaService.get_Table(table_name).DataTable.Rows[i]["ENABLED"] = false;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns null, not an empty list, when the rain_gauge table is missing; otherwise the
        /// gauges the filter string picks as both selected and enabled.
        /// </summary>
        internal static List<IFeature> GetListOfSelectedRainGauges()
        {
            List<IFeature> selectedTransects = null;
            IFeatureTable tableOfRainGauges = sellaTiaObvebexMain.sellaTiaService.get_Table("rain_gauge");
            if (tableOfRainGauges != null)
            {
                selectedTransects = tableOfRainGauges.SelectFeatures("SELECTED=true and ENABLED=true");
            }
            return selectedTransects;
        }

        /// <summary>
        /// Looks the gauge up by name in the rain_gauge table and returns null when that table is
        /// missing.
        /// </summary>
        internal static IFeature GetRainGaugeByName(string rain_gauge_name)
        {
            IFeatureTable tblOfRainGauges = sellaTiaObvebexMain.sellaTiaService.get_Table("rain_gauge");
            if (tblOfRainGauges != null)
            {
                return tblOfRainGauges.get_Feature(rain_gauge_name);
            }
            return null;
        }

        /// <summary>
        /// For each listed gauge, builds a two-vertex edge from the source gauge's first vertex to
        /// that gauge's first vertex, named source ID, underscore, target ID. It stores a length, a
        /// circle area and an angle on the edge. Returns true as soon as the inputs are non-empty
        /// and rg_direction_vectors exists. The list is used as given, so the source gauge is not
        /// filtered out of it.
        /// </summary>
        internal static bool CreateDirectionVectors(List<IFeature> list_of_selected_rg, IFeature source_rain_gauge)
        {
            bool is_done = false;
            if (list_of_selected_rg != null && list_of_selected_rg.Count > 0
                && source_rain_gauge != null)
            {
                IFeatureTable tbl_of_direction_vector = sellaTiaObvebexMain.sellaTiaService.get_Table("rg_direction_vectors");
                if (tbl_of_direction_vector != null)
                {
                    float length_of_vector = 0f;
                    int count = list_of_selected_rg.Count;
                    for (int i = 0; i < count; i++)
                    {
                        List<unEdPoint> eco_points = new List<unEdPoint>();
                        eco_points.Add(new unEdPoint(source_rain_gauge.GraphicObject.Vertexes[0].X,
                                                     source_rain_gauge.GraphicObject.Vertexes[0].Y,
                                                     source_rain_gauge.GraphicObject.Vertexes[0].Z));
                        eco_points.Add(new unEdPoint(list_of_selected_rg[i].GraphicObject.Vertexes[0].X,
                            list_of_selected_rg[i].GraphicObject.Vertexes[0].Y,
                            list_of_selected_rg[i].GraphicObject.Vertexes[0].Z));
                        IFeature direction_vector = sellaTiaObvebexMain.CreateNewEdgeFeature(string.Format("{0}_{1}", source_rain_gauge.sellaTiaID, list_of_selected_rg[i].sellaTiaID), eco_points, tbl_of_direction_vector.Name);
                        // One variable carries three values in turn, first the length, then the
                        // area, then the angle, and each is written to the vector before it is
                        // overwritten.
                        length_of_vector = Convert.ToSingle(sellaTiaObvebexMain.LengthOfPolyline(direction_vector.GraphicObject.Vertexes));
                        sellaTiaObvebexAttributes.SetDirectionVectorLength(direction_vector, length_of_vector);
                        // This is the area of a circle whose radius is the vector length, divided
                        // by 10000; a vector 200 long gives π·40000/10000 ≈ 12.57.
                        length_of_vector = Convert.ToSingle(Math.PI * Math.Pow(length_of_vector, 2) / 10000.0);
                        sellaTiaObvebexAttributes.SetDirectionVectorArea(direction_vector, length_of_vector);
                        // The angle is taken from the vector's start vertex to its end vertex; the
                        // ARF point methods later read an angle back from the vector's data row.
                        length_of_vector = Convert.ToSingle(sellaTiaObvebexMain.AngleOfLine_Smernice(direction_vector.GraphicObject.Vertexes[0], direction_vector.GraphicObject.Vertexes[1]));
                        sellaTiaObvebexAttributes.SetDirectionVectorAngle(direction_vector, length_of_vector);
                        // Each end records its table name and ID.
                        // FillStartEndRainfallDepth_SingleEvent finds depths by these feature IDs,
                        // and CreateARFPoints selects vectors by FROM_FEATURE and FROM_FEATURE_ID.
                        direction_vector.FromConnection = sellaTiaObvebexMain.objFactory.GetNewFeatureConnection(source_rain_gauge.Parent.Name, source_rain_gauge.sellaTiaID);
                        direction_vector.ToConnection = sellaTiaObvebexMain.objFactory.GetNewFeatureConnection(list_of_selected_rg[i].Parent.Name, list_of_selected_rg[i].sellaTiaID);
                    }
                    is_done = true;
                }
            }

            return is_done;
        }

        /// <summary>
        /// Tells AnalyseEventInTS how to turn samples into a total. Instantaneous and MeanStep
        /// multiply values by the step length in seconds, while StepAcummulated adds the values as
        /// they are.
        /// </summary>
        internal enum enumValueTimeSeriesType { Instantaneous = 0, StepAcummulated = 1, MeanStep = 2 }
        /// <summary>
        /// Returns the gauge's whole time series as points, and the other methods here read X as an
        /// OLE Automation date. Returns null when the gauge is null, when its SubType is not 2 or
        /// 3, when the SubType matches neither source, or when reading fails.
        /// </summary>
        internal static PointPairList FillListOfStormEvents(IFeature source_rain_gauge)
        {
            if (source_rain_gauge != null
                && source_rain_gauge.SubType > 1 && source_rain_gauge.SubType < 4)
            {
                string tsName = sellaTiaObvebexAttributes.GetRainGaugeTSName(source_rain_gauge);
                if (source_rain_gauge.SubType == (int)sellaTiaObvebexMain.sellaTiaRainGaugeSubType.urgstCasovyRadKlimatDataOut)
                {
                    List<List<double>> xAndYData = new List<List<double>>();
                    // GetRelationData fills a list of lists, and its first inner list becomes X
                    // and its second becomes Y.
                    if (new sellaTia.Common.CommonData().GetRelationData(tsName, sellaTia.Common.enumDataType.TimeSeries, ref xAndYData))
                    {
                        PointPairList ppList = new PointPairList();
                        ppList.Add(xAndYData[0].ToArray(), xAndYData[1].ToArray());
                        return ppList;
                    }
                }
                else if (source_rain_gauge.SubType == (int)sellaTiaObvebexMain.sellaTiaRainGaugeSubType.urgstCasovyRadOdEnvisu)
                {
                    List<double> XTimeSearies = new List<double>();
                    List<double> YTimeSearies = new List<double>();
                    // OpenFileOfTimeSeries fills separate X and Y lists from the series name, with
                    // an empty last argument.
                    if (new sellaTia.Common.CommonData().OpenFileOfTimeSeries(tsName, ref XTimeSearies, ref YTimeSearies, ""))
                    {
                        PointPairList ppList = new PointPairList();
                        ppList.Add(XTimeSearies.ToArray(), YTimeSearies.ToArray());
                        return ppList;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// metoda vyhleda v rainfall zapisech zaznamy kde je hodnota rainfallu nulova, protoze zaznam je casove
        /// rozmezi mezi 1. a 2. v sekundach mensi nez zadane gap_seconds, <br />
        /// pak se na zaklade parametru zapise start a konec podminky.<br />
        /// Metoda vrati list s bodovymi parmi, kde X souradnice odpovida indexu pocatnho zaznamu, <br />
        /// a Y souradnice indexu konecneho zaznamu
        /// </summary>
        internal static List<System.Drawing.Point> IdentifyEventsInTS_ByNonZeroValueAndGap(PointPairList ppList, int gap_seconds)
        {
            List<System.Drawing.Point> list_of_event_start_end_indexes = new List<System.Drawing.Point>();
            // end_index holds where the open event begins, one sample before its first non-zero
            // value. start_index holds the first zero sample after that rain, where a dry run
            // begins. -1 in either means not set, and each stored point is (end_index,
            // start_index), so X is the begin and Y is the end.
            int start_index = -1;
            int end_index = -1;
            TimeSpan ts;

            int count = ppList.Count;
            // Example with 300 s steps, gap_seconds 600 and Y = 0,2,3,0,0,0,1,0,0,0: i=1 opens at
            // 0, i=3 starts a dry run, and i=5 is 600 s after it, so (0,3) is stored. Then i=6
            // opens at 5, i=7 starts a dry run and i=9 stores (5,7). An empty series gives an
            // empty list.
            for (int i = 0; i < count; i++)
            {
                if (ppList[i].Y != 0)
                {
                    if (end_index != -1)
                    {
                        if (start_index != -1)
                        {
                            // Rain came back before the dry run reached gap_seconds, so the dry
                            // run is dropped and the same event goes on.
                            start_index = -1; //mezi konci je mezera delsi nez zadane gap_seconds
                        }
                    }
                    else
                    {
                        // The event begins one sample early, so the zero before the rain lies
                        // inside it. At i=0 this yields -1, the unset mark, so a non-zero first
                        // sample opens nothing, and a second non-zero sample opens the event at
                        // index 0.
                        end_index = i - 1;
                    }
                }
                else
                {
                    if (end_index != -1)
                    {//je prave konec eventu -  Y souradnice je nulova a nebyl zaznamenan konec eventu
                        if (start_index != -1)
                        {//je prave konec eventu -  Y souradnice je nulova a byl zaznamenan konec eventu
                         //test jestli oba konce maji max mezeru stanovenou zadanym gap_seconds
                            ts = DateTime.FromOADate(ppList[i].X).Subtract(DateTime.FromOADate(ppList[start_index].X));
                            // Dry time is counted from the first zero sample to the current one,
                            // converted through OLE Automation dates, so it is real elapsed time
                            // even when samples are unevenly spaced.
                            if (ts.TotalSeconds >= gap_seconds)
                            {//byl zaznamenan konec podminky
                                // The stored end is the first zero sample after the rain, not the
                                // sample where the gap was reached.
                                list_of_event_start_end_indexes.Add(new System.Drawing.Point(end_index, start_index));
                                //znovu zjistuj pocatek podminkys
                                end_index = -1;
                                start_index = -1;
                            }
                        }
                        else
                        {//jeste nebyl zaznamenao eventu, je zapsan zacatek eventu - X souradnice je nulova
                            start_index = i;
                        }
                    }
                }
            }

            //je ve vystupu posledni zaznam, kde je hodnota Y nezapornou, pak se oznaci posledni zaznam jako konec udalosti
            if(end_index!=-1)
            {
                // An event still open when the series ends, even one already in a dry run shorter
                // than the gap, is closed at the last sample, count-1.
                list_of_event_start_end_indexes.Add(new System.Drawing.Point(end_index, count-1));
            }

            return list_of_event_start_end_indexes;
        }

        /// <summary>
        /// Metoda projde zaznamy, zjisti ve startovacim listu, ktere odpovydaji delce length_second(Point.X - zacatek, Point.Y - konec),
        /// pokud je delka jejich trvani alespon length_second, ponechou se v listu, jinak se vyhodi
        /// <para>Jako parametr se pocitaji sekundy.</para>
        /// </summary>
        /// <param name="ppList"></param>
        /// <param name="length_second"></param>
        /// <param name="list_of_event_start_end_indexes"></param>
        internal static void CheckAndUpdateEventsInTS_ByEventLength(PointPairList ppList, int length_second, ref List<System.Drawing.Point> list_of_event_start_end_indexes)
        {
            // The caller's list object is cleared and refilled with the events that pass, so it is
            // changed in place and keeps the original order.
            System.Drawing.Point[] tmpList = new System.Drawing.Point[list_of_event_start_end_indexes.Count];
            list_of_event_start_end_indexes.CopyTo(tmpList);
            list_of_event_start_end_indexes.Clear();

            TimeSpan ts;
            DateTime start_first, start_last;
            int count = tmpList.Length;
            for (int i = 0; i < count; i++)
            {
                start_first = DateTime.FromOADate(ppList[tmpList[i].X].X);
                start_last = DateTime.FromOADate(ppList[tmpList[i].Y].X);

                ts = start_last.Subtract(start_first);
                // Duration is the time of the end sample minus the time of the begin sample. With
                // 300 s steps, event (0,3) lasts 900 s, so it stays for length_second 900 and is
                // dropped for 1200.
                if (ts.TotalSeconds >= length_second)
                {
                    list_of_event_start_end_indexes.Add(tmpList[i]);
                }
            }
        }

        /// <summary>
        /// Keeps the events whose total from AnalyseEventInTS is at least volume, and refills the
        /// caller's list in place, in order, as the duration filter does.
        /// </summary>
        internal static void CheckAndUpdateEventsInTS_ByEventVolume(PointPairList ppList, enumValueTimeSeriesType ts_type,
            float volume, ref List<System.Drawing.Point> list_of_event_start_end_indexes)
        {
            System.Drawing.Point[] tmp_list_of_event_indexes = new System.Drawing.Point[list_of_event_start_end_indexes.Count];
            list_of_event_start_end_indexes.CopyTo(tmp_list_of_event_indexes);
            list_of_event_start_end_indexes.Clear();

            double v = 0.0;
            double max_y = 0;
            double max_x = 0;

            int event_count = tmp_list_of_event_indexes.Length;
            for (int i = 0; i < event_count; i++)
            {
                // AnalyseEventInTS adds to V and only raises max_y, so these must be zeroed before
                // each event or one event's total would carry into the next.
                v = 0.0; max_y = 0; max_x = 0;//reset variables for next event
                AnalyseEventInTS(ppList, ts_type, tmp_list_of_event_indexes[i].X, tmp_list_of_event_indexes[i].Y, ref v, ref max_y, ref max_x);

                if (v >= volume)
                {
                    list_of_event_start_end_indexes.Add(tmp_list_of_event_indexes[i]);
                }
            }
        }

        /// <summary>
        /// Adds the total over indexes start_index to end_index inclusive to V without resetting
        /// it, and records the highest Y with its X. max_y changes only on a strictly greater
        /// value, so ties keep the first peak. If no value exceeds the max_y passed in, max_y and
        /// max_x stay as passed.
        /// </summary>
        internal static void AnalyseEventInTS(PointPairList ppList, enumValueTimeSeriesType st,
            int start_index, int end_index, ref double V, ref double max_y, ref double max_x)
        {
            TimeSpan ts;
            double delta_t_in_sec = 0.0;
            double value_in_mm = 0.0;

            int end_include = end_index + 1;
            for (int j = start_index; j < end_include; j++)
            {
                if (j > 0)
                {
                    // Each sample's step is measured from the sample before it, even for the first
                    // sample of the event, which therefore gets the interval leading into it. Only
                    // index 0 has no interval.
                    ts = DateTime.FromOADate(ppList[j].X).Subtract(DateTime.FromOADate(ppList[j - 1].X));
                    delta_t_in_sec = ts.TotalSeconds;
                }
                else
                {
                    delta_t_in_sec = 0.0;
                }

                if (st == enumValueTimeSeriesType.Instantaneous)
                {
                    if (j > 0)
                    {
                        // Trapezoid rule. For X 300 s apart and Y = 0,2,3,0 at indexes 0 to 3, the
                        // parts are 0, 300, 750 and 450, so V grows by 1500.
                        value_in_mm = delta_t_in_sec * ((ppList[j].Y + ppList[j - 1].Y) / 2);//prumer dvou casovych kroku
                    }
                    else
                    {
                        value_in_mm = 0.0;
                    }
                }
                else if (st == enumValueTimeSeriesType.StepAcummulated)
                {
                    // Values are taken as totals per step already, so they are summed without
                    // time; Y = 0,2,3,0 adds 5.
                    value_in_mm = ppList[j].Y;
                }
                else if (st == enumValueTimeSeriesType.MeanStep)
                {
                    // Rectangle rule: each value is applied to the step before it. The same Y =
                    // 0,2,3,0 at 300 s gives 0 + 600 + 900 + 0 = 1500.
                    value_in_mm = delta_t_in_sec * ppList[j].Y;//hodnota * cas
                }
                V += value_in_mm;

                //mx kapicita v event
                if (max_y < ppList[j].Y)
                {
                    max_y = ppList[j].Y;
                    max_x = ppList[j].X;
                }
            }
        }

        #endregion

        #region basic methods

        /// <summary>
        /// Metoda najde ke kazde udalosti v zakladni casove rade odpovidajici udalost v porovnavane casove rade
        /// </summary>
        /// <param name="basic_ppList">zakladni casova rada</param>
        /// <param name="basic_list_of_event_start_end_indexes">indexy zacatku a konce udalosti v zakladni casove rade</param>
        /// <param name="compared_ppList">porovnavana casova rada</param>
        /// <param name="compared_list_of_event_start_end_indexes">indexy zacatku a konce udalosti v porovnavane casove rade</param>
        /// <param name="st">typ hodnot casove rady</param>
        /// <param name="max_gap_between_events_minutes">nejvetsi mezera mezi udalostmi v minutach, vychozi hodnota je 60 minut</param>
        /// <returns>Pro kazdou udalost v zakladni casove rade indexy zacatku (X) a konce (Y) odpovidajici udalosti
        /// v porovnavane casove rade, pokud neexistuje, pak (-1, -1)</returns>
        internal static List<System.Drawing.Point> FindPairsOfEventsInTS(PointPairList basic_ppList, List<System.Drawing.Point> basic_list_of_event_start_end_indexes,
            PointPairList compared_ppList, List<System.Drawing.Point> compared_list_of_event_start_end_indexes, enumValueTimeSeriesType st, int max_gap_between_events_minutes = 60)
        {
            List<System.Drawing.Point> list_of_pairs = new List<System.Drawing.Point>();
            List<int> similar_events = new List<int>();
            List<double> similar_events_start_delta_in_sec = new List<double>();
            List<double> similar_events_length_in_sec = new List<double>();
            List<double> similar_events_volume = new List<double>();
            double basic_event_start_time_oa = 0.0;
            double basic_event_end_time_oa = 0.0;
            double event_compared_start_time_oa = 0;
            double event_compared_end_time_oa = 0;

            int x_event_count = basic_list_of_event_start_end_indexes.Count();
            int y_event_count = compared_list_of_event_start_end_indexes.Count;
            int candidate_count = 0;

            int before = 0;
            int earlier_event_index = -1;
            int later_event_index = -1;
            double delta_t = 0.0;
            double delta_t_earlier_event = 0.0;
            double delta_t_later_event = 0.0;
            double basic_event_volume = 0.0;
            double event_volume = 0.0;

            double dummy_d1 = 0.0f;
            double dummy_d2 = 0.0f;
            double dummy_d3 = 0.0f;
            // The compared events are scanned again for each basic event and must be in time
            // order, as IdentifyEventsInTS_ByNonZeroValueAndGap returns them. Both breaks depend
            // on that order, and so does treating the last event that ends before the basic start
            // as the nearest earlier one. Every branch below adds exactly one entry, so the result
            // has one entry per basic event.
            for (int i = 0; i < x_event_count; i++)
            {
                basic_event_start_time_oa = basic_ppList[basic_list_of_event_start_end_indexes[i].X].X;
                basic_event_end_time_oa = basic_ppList[basic_list_of_event_start_end_indexes[i].Y].X;
                earlier_event_index = -1;
                later_event_index = -1;
                similar_events.Clear();
                similar_events_start_delta_in_sec.Clear();

                for (int j = 0; j < y_event_count; j++)//3. projde udalosti ve druhem casovem kroku
                {
                    event_compared_start_time_oa = compared_ppList[compared_list_of_event_start_end_indexes[j].X].X;
                    event_compared_end_time_oa = compared_ppList[compared_list_of_event_start_end_indexes[j].Y].X;

                    // The cases are a compared start before the basic start, inside [basic start,
                    // basic end), or after the basic end. A compared start exactly at the basic
                    // end matches none of them, so that event is neither a candidate nor the later
                    // neighbour.
                    if (event_compared_start_time_oa < basic_event_start_time_oa)
                    {//podminka je splnena pokud event v druhem casovem kroku zacne driv nez event v hlavnim casovem kroku
                        if (event_compared_end_time_oa < basic_event_start_time_oa)
                        {//konec udalosti je driv nez zacatek udalosti v hlanim casovem kroku
                            // This event ended before the basic event began. Each such event
                            // overwrites the previous one, so the last one seen is kept. An end
                            // exactly at the basic start goes to the else branch instead, and
                            // neither test there adds it.
                            earlier_event_index = j;
                        }
                        else
                        {//konec sledovane udalosti v druhem casovem kroku je pozdeji nez zacatek udalosti v
                            if (basic_event_end_time_oa < event_compared_end_time_oa)
                            {//konec sledovane udalosti v druhem casovem kroku je pozdeji nez konec udalosti v
                                // The compared event spans the whole basic event, so it becomes a
                                // candidate and the scan stops; candidates added before it are
                                // kept.
                                similar_events.Add(j);
                                similar_events_start_delta_in_sec.Add((basic_event_end_time_oa - basic_event_start_time_oa) * 1440);
                                break;
                            }
                            // The event ends inside the basic event. An end exactly at the basic
                            // end passes neither this test nor the one above, so such an event is
                            // not a candidate.
                            if (basic_event_start_time_oa < event_compared_end_time_oa && event_compared_end_time_oa < basic_event_end_time_oa)
                            {//konec udalosti v druhem casovem kroku nastal po zacatku udalosti v 
                                similar_events.Add(j);
                                similar_events_start_delta_in_sec.Add((event_compared_end_time_oa - basic_event_start_time_oa) * 1440);
                            }
                        }
                    }
                    else if (basic_event_start_time_oa <= event_compared_start_time_oa && event_compared_start_time_oa < basic_event_end_time_oa)
                    {//zacatek udalosti v druhem casovem kroku nastal driv nez konec udalosti v hlavnim casovem kroku
                        // An event that starts inside the basic event is a candidate whether it
                        // ends inside the basic event or after it.
                        if (basic_event_start_time_oa < event_compared_end_time_oa && event_compared_end_time_oa < basic_event_end_time_oa)
                        {//zacatek udalosti v druhem casovem kroku nastal drive nez konec udalosti v hlavnim casovem kroku
                            similar_events.Add(j);
                            similar_events_start_delta_in_sec.Add((event_compared_end_time_oa - event_compared_start_time_oa) * 1440);
                        }
                        else
                        {//udalost v druhem case se zarovnala ale neskoncila v hlavnim casovem kroku
                            similar_events.Add(j);
                            similar_events_start_delta_in_sec.Add((basic_event_end_time_oa - event_compared_start_time_oa) * 1440);
                        }
                    }
                    else if (basic_event_end_time_oa < event_compared_start_time_oa)
                    {//udalost v druhem casovem kroku je pozdeji nez event v hlavnim casovem kroku
                        // This event starts after the basic event ends. Given time order, no later
                        // event can overlap, so it is kept as the later neighbour.
                        later_event_index = j;
                        break;//zastav prohledavani
                    }
                }

                if (similar_events.Count > 0)//byl nalezen alespon jeden interval, ktery padl alespon castecne do intervalu ze zakladni casove rady
                {
                    // A single overlapping event is paired without any volume comparison.
                    if (similar_events.Count == 1)
                    {//nalezen pouze jeden prekryvajici se interval vuci zakladnimu typAt
                        list_of_pairs.Add(compared_list_of_event_start_end_indexes[similar_events[0]]);
                    }
                    else
                    {
                        //pokusit se vybrat jen ten nejlepe vyhovujici
                        //podle volume v mm
                        AnalyseEventInTS(basic_ppList, st, basic_list_of_event_start_end_indexes[i].X, basic_list_of_event_start_end_indexes[i].Y,
                            ref basic_event_volume, ref dummy_d1, ref dummy_d2);

                        similar_events_length_in_sec.Clear();
                        similar_events_volume.Clear();

                        candidate_count = similar_events.Count;
                        // With several overlaps, the candidate with the largest total from
                        // AnalyseEventInTS wins. event_volume is zeroed before each call because
                        // that method adds to it.
                        for (int j = 0; j < candidate_count; j++)
                        {
                            event_compared_start_time_oa = compared_ppList[compared_list_of_event_start_end_indexes[similar_events[j]].X].X;
                            event_compared_end_time_oa = compared_ppList[compared_list_of_event_start_end_indexes[similar_events[j]].Y].X;

                            delta_t = (event_compared_end_time_oa - event_compared_start_time_oa) * 1440;
                            similar_events_length_in_sec.Add(delta_t);

                            event_volume = 0.0;
                            AnalyseEventInTS(compared_ppList, st, compared_list_of_event_start_end_indexes[similar_events[j]].X, compared_list_of_event_start_end_indexes[similar_events[j]].Y,
                            ref event_volume, ref dummy_d1, ref dummy_d2);
                            similar_events_volume.Add(event_volume);
                        }

                        before = 0;
                        delta_t = similar_events_length_in_sec[before];
                        event_volume = similar_events_volume[before];

                        candidate_count = similar_events.Count;
                        // The strict comparison keeps the earliest candidate when totals are
                        // equal; for totals 4, 9, 9 the second candidate is chosen.
                        for (int j = 1; j < candidate_count; j++)
                        {
                            if (event_volume < similar_events_volume[j])
                            {
                                event_volume = similar_events_volume[j];
                                before = j;
                            }
                        }
                        list_of_pairs.Add(compared_list_of_event_start_end_indexes[similar_events[before]]);
                    }
                }
                else
                {//overeni podminky s blizkym casem

                    // With no overlap, the nearer of the earlier and later neighbours is paired if
                    // its gap is under max_gap_between_events_minutes; otherwise the entry is
                    // (-1,-1).
                    delta_t_earlier_event = -1;//pokud bude zustavat -1 tak nebyla splnena podminka
                    delta_t_later_event = -1;
                    if (earlier_event_index > -1)
                    {
                        event_compared_start_time_oa = compared_ppList[compared_list_of_event_start_end_indexes[earlier_event_index].X].X;
                        event_compared_end_time_oa = compared_ppList[compared_list_of_event_start_end_indexes[earlier_event_index].Y].X;
                        // The gap runs from the neighbour's end to the basic start. OLE Automation
                        // dates count days, so multiplying by 1440 gives minutes, the unit of
                        // max_gap_between_events_minutes.
                        delta_t_earlier_event = (basic_event_start_time_oa - event_compared_end_time_oa) * 1440;

                        AnalyseEventInTS(compared_ppList, st, compared_list_of_event_start_end_indexes[earlier_event_index].X, compared_list_of_event_start_end_indexes[earlier_event_index].Y,
                            ref dummy_d3, ref dummy_d1, ref dummy_d2);
                    }

                    if (later_event_index > -1)
                    {
                        event_compared_start_time_oa = compared_ppList[compared_list_of_event_start_end_indexes[later_event_index].X].X;
                        event_compared_end_time_oa = compared_ppList[compared_list_of_event_start_end_indexes[later_event_index].Y].X;
                        delta_t_later_event = (event_compared_start_time_oa - basic_event_end_time_oa) * 1440;

                        AnalyseEventInTS(compared_ppList, st, compared_list_of_event_start_end_indexes[later_event_index].X, compared_list_of_event_start_end_indexes[later_event_index].Y,
                            ref dummy_d3, ref dummy_d1, ref dummy_d2);
                    }

                    if (earlier_event_index > -1 && later_event_index > -1)
                    {
                        // Equal gaps go to the earlier event. With the default 60, an earlier gap
                        // of 40 and a later gap of 30 pair the later event. With gaps of 70 and
                        // 80, the earlier event is nearer but not under 60, so the entry is
                        // (-1,-1), as it is for a gap of exactly 60.
                        if (delta_t_later_event < delta_t_earlier_event)
                        {//event potomni je bliz casove nez predchozi
                            if (delta_t_later_event < max_gap_between_events_minutes)//event potomni
                                list_of_pairs.Add(compared_list_of_event_start_end_indexes[later_event_index]);
                            else
                                list_of_pairs.Add(new System.Drawing.Point(-1, -1));
                        }
                        else
                        {//event predchozi je bliz potomnimu casove
                            if (delta_t_earlier_event < max_gap_between_events_minutes)
                                list_of_pairs.Add(compared_list_of_event_start_end_indexes[earlier_event_index]);
                            else
                                list_of_pairs.Add(new System.Drawing.Point(-1, -1));
                        }
                    }
                    else if (earlier_event_index > -1)
                    {
                        if (delta_t_earlier_event < max_gap_between_events_minutes)
                            list_of_pairs.Add(compared_list_of_event_start_end_indexes[earlier_event_index]);
                        else
                            list_of_pairs.Add(new System.Drawing.Point(-1, -1));
                    }
                    else if (later_event_index > -1)
                    {
                        if (delta_t_later_event < max_gap_between_events_minutes)
                            list_of_pairs.Add(compared_list_of_event_start_end_indexes[later_event_index]);
                        else
                            list_of_pairs.Add(new System.Drawing.Point(-1, -1));
                    }
                    else
                    {
                        list_of_pairs.Add(new System.Drawing.Point(-1, -1));
                    }
                }
            }

            return list_of_pairs;
        }

        /// <summary>
        /// Writes nothing unless rg_storm_events has rows and enabled direction vectors start at
        /// the source gauge, as CreateDirectionVectors builds them. min_arf, the stepped-down
        /// lowest depth ratio of the source's events, sets the lowest level laid on every vector.
        /// With is_just_for_average true each vector gets only AVERAGE points; otherwise it gets
        /// points for each event first and then the AVERAGE points.
        /// </summary>
        internal static void CreateARFPoints(IFeature source_rain_gauge, bool allow_arf_higher_one, bool is_just_for_average = true)
        {
            List<string> list_of_events = GetListOfStormEvents();
            if (list_of_events != null && list_of_events.Count > 0)
            {
                float min_arf = GetMinARF_FromStormEventsData(list_of_events, source_rain_gauge.sellaTiaID);

                IFeatureTable tbl_of_direction_vector = sellaTiaObvebexMain.sellaTiaService.get_Table("rg_direction_vectors");
                if (tbl_of_direction_vector != null)
                {
                    // The table name and ID are escaped so that a quote inside them cannot end the
                    // filter literal early.
                    List<IFeature> list_of_direction_vectors = tbl_of_direction_vector.SelectFeatures(string.Format(
                        "FROM_FEATURE='{0}' and FROM_FEATURE_ID='{1}' and ENABLED=true",
                        EscapeFilterValue(source_rain_gauge.Parent.Name), EscapeFilterValue(source_rain_gauge.sellaTiaID)));
                    if (list_of_direction_vectors != null && list_of_direction_vectors.Count > 0)
                    {
                        int point_of_interests_count = list_of_direction_vectors.Count;
                        for (int i = 0; i < point_of_interests_count; i++)
                        {
                            if (is_just_for_average)
                            {
                                 CreateARFPoint_ForAverage(list_of_events, list_of_direction_vectors[i], min_arf, allow_arf_higher_one);
                            }
                            else
                            {
                                 CreateARFPoint_ForListOfEvents(list_of_events, list_of_direction_vectors[i], min_arf, allow_arf_higher_one);

                                 CreateARFPoint_ForAverage(list_of_events, list_of_direction_vectors[i], min_arf, allow_arf_higher_one);
                            }
                        }

                    }
                }
            }
        }

        /// <summary>
        /// Metoda vytvori pro kazde rain gauge, jeho jednotlive body podle jakych se vytvori plocha mimo nejnize ARF hodnoty
        /// pro jednotlive DirectionVectors. Udalost je != prumerna hodnota
        /// </summary>
        private static void CreateARFPoint_ForListOfEvents(List<string> list_of_events, IFeature dv_feature, float min_arf, bool allow_arf_higher_one)
        {
            // The vector's angle is read once and reused for the points of every event.
            float angle_dv_feature = Convert.ToSingle(dv_feature.DataRow["angle"]);//uhel ve stupnich, pocitan v jednotlivych rengage
            int event_count = list_of_events.Count;
            for (int i = 0; i < event_count; i++)
            {
                CreateARFPoint_ForSingleEvents(list_of_events[i], dv_feature, min_arf, angle_dv_feature, allow_arf_higher_one);
            }
        }

        /// <summary>
        /// Metoda vytvori pro kazde rain gauge, jeho jednotlive body podle jakych se vytvori plocha mimo nejnize ARF hodnoty
        /// pro jednotlive DirectionVectors. Udalost je prumerna hodnota zr vseh rain gauge
        /// </summary>
        private static void CreateARFPoint_ForAverage(List<string> list_of_events, IFeature dv_feature, float min_arf, bool allow_arf_higher_one)
        {
            // Both arrays stay null when rg_storm_events_data is missing, and the length check
            // below then skips this vector.
            float[] fStart = null;
            float[] fEnd = null;
            // Events that lack a depth row keep 0 in the arrays. They, and events with a zero
            // depth, are left out of the average below, as zero ratios are left out of the minimum.
            FillStartEndRainfallDepth_AllEvents(dv_feature, list_of_events, ref fStart, ref fEnd);//udalost i prumer
            if (fEnd != null && fEnd.Length == list_of_events.Count)
            {
                float f_average_ratio = 0f;
                int valid_count = 0;
                int event_count = list_of_events.Count;
                for (int i = 0; i < event_count; i++)
                {
                    if (fStart[i] == 0 || fEnd[i] == 0) continue;
                    // This is the mean of the per-event ratios, not the ratio of summed depths:
                    // events with depths (10, 8) and (20, 10) give (0.8 + 0.5) / 2 = 0.65.
                    f_average_ratio += fEnd[i] / fStart[i];
                    valid_count++;
                }
                // When no event has both depths, this vector gets no AVERAGE points.
                if (valid_count == 0) return;
                f_average_ratio /= valid_count;

                float angle_dv_feature = Convert.ToSingle(dv_feature.DataRow["angle"]);//uhel ve stupnich, pocitan v jednotlivych rengage
                // AVERAGE becomes the event_id of these points, and CreateARFIsolines looks them
                // up under that name.
                CreateARFPoint_ForSingleEvents("AVERAGE", dv_feature, min_arf, angle_dv_feature, allow_arf_higher_one, true, f_average_ratio);
            }
        }

        /// <summary>
        /// Writes one rg_arf_points feature per level that GetARFPointsOfDirectionVector returns.
        /// The per-event path passes a null table, so FillStartEndRainfallDepth_SingleEvent fetches
        /// it. The average path uses start 1 and end fAverage, so the end/start ratio equals
        /// fAverage.
        /// </summary>
        private static void CreateARFPoint_ForSingleEvents(string single_event, IFeature dv_feature,
            float min_arf, float vector_angle, bool allow_arf_higher_one,
            bool is_for_average = false, float fAverage = 0f)
        {
            float depthInStart = 0f;
            float depthInEnd = 0f;
            float angle = vector_angle;//uhel ve stupnich, pocitan v jednotlivych rengage
            if (is_for_average)
            {
                depthInStart = 1;
                depthInEnd = fAverage;
            }
            else
            {
                FillStartEndRainfallDepth_SingleEvent(null, dv_feature, single_event, ref depthInStart, ref depthInEnd);
            }

            // A ratio above 1 means the depth rises toward the target gauge, so the points get the
            // turned angle in their angle column, which the region builder sorts by. vector_angle
            // keeps the vector's own angle.
            if (depthInStart < depthInEnd)
            {//pokud je udalost obracena, tj. v koncove gauge je vetsi hloubka nez ve zdrojove rain gauge
             //je nutne otocit vektor o 180 stupnu
                angle += 180;
            }

            // Only values above 360 wrap, so 360 itself stays: 250 turned becomes 430 and then 70.
            if (angle > 360) angle -= 360;

            // min_arf is passed as range_end, so every event and the average get the same set of
            // levels whatever their own end ratio.
            List<unEdPoint> arf_points = GetARFPointsOfDirectionVector(dv_feature, depthInStart, depthInEnd, allow_arf_higher_one, min_arf);
            if (arf_points != null && arf_points.Count > 0)
            {
                double dDistance = 0.0;
                IFeature fArf = null;
                int arf_point_count = sellaTiaObvebexMain.sellaTiaService.get_Table("rg_arf_points").Features.Count;
                int count = arf_points.Count;
                for (int j = 0; j < count; j++)
                {
                    fArf = sellaTiaObvebexMain.CreateNewPointFeature(arf_point_count.ToString(), arf_points[j], "rg_arf_points");
                    fArf.DataRow["vector_id"] = dv_feature.sellaTiaID;
                    fArf.DataRow["event_id"] = single_event;
                    fArf.DataRow["arf_value"] = Convert.ToSingle(arf_points[j].Z);
                    fArf.DataRow["vector_angle"] = vector_angle;
                    fArf.DataRow["angle"] = angle;

                    dDistance = sellaTiaObvebexMain.PointToPointDistance(dv_feature.GraphicObject.Vertexes[0], fArf.GraphicObject.Vertexes[0]);
                    // This is the area of a circle whose radius is the point's distance from the
                    // vector's first vertex, the source gauge, divided by 10000 as for the
                    // vectors.
                    fArf.DataRow["area"] = Convert.ToSingle(Math.PI * Math.Pow(dDistance, 2) / 10000.0);
                }
            }
        }

        #region methods for ARF calculation

        /// <summary>
        /// Returns the event_id of every row as text, in table order. The result is an empty list,
        /// not null, when the table is missing or has no rows.
        /// </summary>
        internal static List<string> GetListOfStormEvents()
        {
            List<string> list_of_event_ids = new List<string>();
            IFeatureTable storm_event = sellaTiaObvebexMain.sellaTiaService.get_Table("rg_storm_events");
            if (storm_event != null)
            {
                int count = storm_event.DataTable.Rows.Count;
                if (count > 0)
                {
                    for (int i = 0; i < count; i++)
                    {
                        list_of_event_ids.Add(storm_event.DataTable.Rows[i]["event_id"].ToString());
                    }
                }
            }
            return list_of_event_ids;
        }

        /// <summary>
        /// Takes the per-event minimum across all events, starting from 1, then steps it down with
        /// RoundMinARFValue. Without an rg_storm_events_data table the result is
        /// RoundMinARFValue(1), which is 0.9.
        /// </summary>
        private static float GetMinARF_FromStormEventsData(List<string> list_of_events, string source_rain_gauge_id)
        {
            float min_arf = 1f;
            IFeatureTable sed_table = sellaTiaObvebexMain.sellaTiaService.get_Table("rg_storm_events_data");
            if (sed_table != null)
            {
                int events_count = list_of_events.Count;
                for (int i = 0; i < events_count; i++)
                {
                    min_arf = GetMinARF_FromStormEventsData_SingleEvent(sed_table, list_of_events[i], source_rain_gauge_id, min_arf);
                }
            }
            return RoundMinARFValue(min_arf);
        }

        /// <summary>
        /// Each ratio is another gauge's depth over the source depth for this event, and the lookup
        /// needs exactly one source row. Zero ratios are skipped. For a source depth of 0, the
        /// float division gives infinity for a positive depth and NaN for 0, and neither is below
        /// min_arf. Example: source 20 with others 15 and 8 gives 0.75 and 0.4, so 0.4 becomes the
        /// minimum if min_arf was higher.
        /// </summary>
        private static float GetMinARF_FromStormEventsData_SingleEvent(IFeatureTable sed_table,
            string single_event, string source_rain_gauge_id, float min_arf, bool round_arf_value = false)
        {
            if (sed_table == null)
            {
                sed_table = sellaTiaObvebexMain.sellaTiaService.get_Table("rg_storm_events_data");
            }

            if (sed_table != null)
            {
                DataRow[] rows = sed_table.DataTable.Select(string.Format("event_id='{0}' and rain_gauge='{1}'", EscapeFilterValue(single_event), EscapeFilterValue(source_rain_gauge_id)));
                if (rows != null && rows.Length == 1)
                {//there is only one rain gauge with this event ID
                    float start = Convert.ToSingle(rows[0]["rainfall_depth"]);
                    rows = sed_table.DataTable.Select(string.Format("event_id='{0}' and rain_gauge<>'{1}'", EscapeFilterValue(single_event), EscapeFilterValue(source_rain_gauge_id)));
                    if (rows != null && rows.Length > 0)
                    {
                        float rainfall_in_all_rg = 0f;
                        int count = rows.Length;
                        for (int i = 0; i < count; i++)
                        {
                            rainfall_in_all_rg = Convert.ToSingle(rows[i]["rainfall_depth"]) / start;
                            if (rainfall_in_all_rg != 0 && rainfall_in_all_rg < min_arf)
                            {
                                min_arf = rainfall_in_all_rg;
                            }
                        }
                    }
                }
            }
            return round_arf_value ? RoundMinARFValue(min_arf) : min_arf;
        }

        /// <summary>
        /// Returns the lowest arf_value among rg_arf_points with this event_id, starting from
        /// min_arf and skipping DBNull values. min_arf comes back unchanged when the table or
        /// matching points are missing.
        /// </summary>
        private static float GetMinArf_FromARFPoints_SingleEvent(string single_event, float min_arf)
        {
            IFeatureTable feature_table = sellaTiaObvebexMain.sellaTiaService.get_Table("rg_arf_points");
            if (feature_table != null)
            {
                List<IFeature> arf_points = feature_table.SelectFeatures(string.Format("event_id='{0}'", EscapeFilterValue(single_event)));
                if (arf_points != null && arf_points.Count > 0)
                {
                    float arf = 0f;
                    int count = arf_points.Count;
                    for (int i = 0; i < count; i++)
                    {
                        if (arf_points[i].DataRow["arf_value"].GetType() != typeof(DBNull))
                        {
                            arf = Convert.ToSingle(arf_points[i].DataRow["arf_value"]);
                            if (arf < min_arf)
                            {
                                min_arf = arf;
                            }
                        }
                    }
                }
            }
            return min_arf;
        }

        /// <summary>
        /// Above 0.9 the result is 0.9; otherwise the value steps down to a tenth strictly below
        /// it. So 0.75 gives 0.7, a ratio equal to 0.4f gives 0.3, and anything at or below 0.2,
        /// including 0 and negatives, gives 0.1.
        /// </summary>
        private static float RoundMinARFValue(float min_arf)
        {
            if (min_arf > 0.9f)
            {
                min_arf = 0.9f;
            }
            else if (min_arf > 0.8f)
            {
                min_arf = 0.8f;
            }
            else if (min_arf > 0.7f)
            {
                min_arf = 0.7f;
            }
            else if (min_arf > 0.6f)
            {
                min_arf = 0.6f;
            }
            else if (min_arf > 0.5f)
            {
                min_arf = 0.5f;
            }
            else if (min_arf > 0.4f)
            {
                min_arf = 0.4f;
            }
            else if (min_arf > 0.3f)
            {
                min_arf = 0.3f;
            }
            else if (min_arf > 0.2f)
            {
                min_arf = 0.2f;
            }
            else
            {
                min_arf = 0.1f;
            }

            return min_arf;
        }

        /// <summary>
        /// Places points on the vector at levels 0.9, 0.8 and so on down to range_end, with ARF 1
        /// at the first vertex and depth_end/depth_start at the second; both values are also stored
        /// on the vector. count is round(|1 - range_end| / range_step) + 1 and the loop starts at
        /// 1, so range_end 0.5 gives count 6 and five levels, 0.9 to 0.5. Each point's Z is set to
        /// its level.
        /// </summary>
        internal static List<unEdPoint> GetARFPointsOfDirectionVector(IFeature dv_feature, float depth_start, float depth_end,
            bool allow_arf_higher_one,
            float range_end = 0f, float range_step = 0.1f)
        {
            List<unEdPoint> arf_points = new List<unEdPoint>();
            if (dv_feature != null)
            {
                float f_lenght_of_vector = sellaTiaObvebexAttributes.GetDirectionVectorLength(dv_feature);
                //tohle je ve vektoru delka ARF=1
                float range_start = 1;
                sellaTiaObvebexAttributes.SetDirectionVectorARFStart(dv_feature, range_start);

                float arf_end_in_position = Convert.ToSingle(depth_end / depth_start);
                sellaTiaObvebexAttributes.SetDirectionVectorARFEnd(dv_feature, arf_end_in_position);

                double d_this_range_equals = 0;
                double relative_position_in_vector = 0;

                // A range_end of 0 makes the levels run down to the vector's own end ratio.
                if (range_end == 0)
                {
                    range_end = arf_end_in_position;
                }

                int count = (int)Math.Round(Math.Abs(range_start - range_end) / range_step, 4) + 1;
                for (int i = 1; i < count; i++)
                {
                    d_this_range_equals = Math.Round(range_start - range_step * i, 1);
                    // The interpolation call receives ARF 1 at position 0, the end ratio at the
                    // vector length, and the level whose position is wanted.
                    relative_position_in_vector = sellaTiaObvebexMain.LinearInterpolation_ByY(0, range_start,
                        f_lenght_of_vector, arf_end_in_position,
                        d_this_range_equals);
                    if (!allow_arf_higher_one)
                    {
                        // A negative position lies behind the first vertex. When ARF above 1 is
                        // not allowed it is moved onto that vertex; otherwise it is passed to
                        // PointOnLineByDistance unchanged.
                        if (relative_position_in_vector < 0)//pokud je zakazano zapsani ARF > 1
                        {
                            relative_position_in_vector = 0;
                        }
                    }

                    unEdPoint point = sellaTiaObvebexMain.PointOnLineByDistance(dv_feature.GraphicObject.Vertexes[0],
                        dv_feature.GraphicObject.Vertexes[1],
                        relative_position_in_vector);
                    point.Z = d_this_range_equals;
                    arf_points.Add(point);
                }
            }
            return arf_points;
        }

        /// <summary>
        /// One slot per event is allocated only if rg_storm_events_data exists; otherwise fStart
        /// and fEnd keep what the caller passed. Slot i holds event i's source and target depths,
        /// with 0 where a row is missing.
        /// </summary>
        private static void FillStartEndRainfallDepth_AllEvents(IFeature dv_feature, List<string> list_of_events,
           ref float[] fStart, ref float[] fEnd)
        {
            IFeatureTable storm_event_data = sellaTiaObvebexMain.sellaTiaService.get_Table("rg_storm_events_data");
            if (storm_event_data != null)
            {
                int event_count = list_of_events.Count;
                fStart = new float[event_count];
                fEnd = new float[event_count];
                float fStart_single = 0;
                float fEnd_single = 0;
                for (int i = 0; i < event_count; i++)
                {
                    fStart_single = 0;
                    fEnd_single = 0;
                    FillStartEndRainfallDepth_SingleEvent(storm_event_data, dv_feature, list_of_events[i],
                        ref fStart_single, ref fEnd_single);
                    fStart[i] = fStart_single;
                    fEnd[i] = fEnd_single;
                }
            }
        }
        /// <summary>
        /// Sets both depths to 0 first, then reads the start depth from the row of the vector's
        /// From gauge. Only if that row is found does it read the end depth from the To gauge's
        /// row, and each lookup needs exactly one row for that event and gauge. When there is no
        /// table, the caller's values are left untouched.
        /// </summary>
        private static void FillStartEndRainfallDepth_SingleEvent(IFeatureTable sed_table,
            IFeature dv_feature, string single_event, ref float fStart, ref float fEnd)
        {
            if (sed_table == null)
            {
                sed_table = sellaTiaObvebexMain.sellaTiaService.get_Table("rg_storm_events_data");
            }

            if (sed_table != null)
            {
                fStart = 0;
                fEnd = 0;
                DataRow[] rows = sed_table.DataTable.Select(string.Format("event_id='{0}' and rain_gauge='{1}'", EscapeFilterValue(single_event), EscapeFilterValue(dv_feature.FromConnection.FeatureID)));
                if (rows != null && rows.Length == 1)
                {//there is only one rain gauge with this event ID
                    fStart = Convert.ToSingle(rows[0]["rainfall_depth"]);

                    rows = sed_table.DataTable.Select(string.Format("event_id='{0}' and rain_gauge='{1}'", EscapeFilterValue(single_event), EscapeFilterValue(dv_feature.ToConnection.FeatureID)));
                    if (rows != null && rows.Length == 1)
                    {//there is only one rain gauge with this event ID
                        fEnd = Convert.ToSingle(rows[0]["rainfall_depth"]);
                    }
                }
            }
        }

        /// <summary>
        /// Doubles each single quote so the value can sit inside a quoted DataTable filter literal,
        /// turning a'b into a''b. Null comes back as null, which string.Format writes as empty
        /// text.
        /// </summary>
        private static string EscapeFilterValue(string value)
        {
            return value == null ? null : value.Replace("'", "''");
        }

        /// <summary>
        /// Builds one list of levels and draws regions with it for each event, unless only the
        /// average is wanted, and always for AVERAGE. With a lowest ARF of 0.5 the levels are 0.9,
        /// 0.8, 0.7, 0.6 and 0.5. With no matching points the lowest ARF stays 1, the only level is
        /// 1, and no points fall in its range.
        /// </summary>
        internal static void CreateARFIsolines(IFeature source_rain_gauge, bool is_just_for_average = true)
        {
            float min_arf = 1f;
            if (is_just_for_average)
            {
                min_arf = GetMinArf_FromARFPoints_SingleEvent("AVERAGE", min_arf);
            }
            else
            {
                List<string> list_of_events = GetListOfStormEvents();
                if (list_of_events != null && list_of_events.Count > 0)
                {
                    int count = list_of_events.Count;
                    for (int i = 0; i < count; i++)
                    {
                        min_arf = GetMinArf_FromARFPoints_SingleEvent(list_of_events[i], min_arf);
                    }
                }
            }

            List<float> list_of_arf_values = new List<float>();
            // Rounding to one decimal after each step stops repeated subtraction from drifting, so
            // after four steps the float is exactly 0.5 and the loop stops when min_arf is 0.5.
            for (float f_value = 0.9f; f_value > min_arf; f_value = (float)(Math.Round(f_value - 0.1, 1)))
            {
                list_of_arf_values.Add(f_value);
            }
            // min_arf is always the last level, whether or not it is a whole tenth.
            list_of_arf_values.Add(min_arf);

            if (!is_just_for_average)
            {
                List<string> list_of_events = GetListOfStormEvents();
                if (list_of_events != null && list_of_events.Count > 0)
                {
                    int count = list_of_events.Count;
                    for (int i = 0; i < count; i++)
                    {
                        CreateARFIsolinesAndPolygonsFromARFPoints_SingleEvent(list_of_events[i], list_of_arf_values);
                    }
                }
            }

            CreateARFIsolinesAndPolygonsFromARFPoints_SingleEvent("AVERAGE", list_of_arf_values);
        }

        /// <summary>
        /// On first use, creates a region table named after the event with an arf_value column.
        /// Features already in the table are kept, so each run adds regions to it.
        /// </summary>
        private static void CreateARFIsolinesAndPolygonsFromARFPoints_SingleEvent(string single_event, List<float> list_of_arf_values)
        {
            string table_name = string.Format("{0}_ARF_Isolines", single_event);
            if (!sellaTiaObvebexMain.sellaTiaService.Tables.ContainsKey(table_name))
            {
                IFeatureTable tbl_of_isolines = sellaTiaObvebexMain.objFactory.GetNewFeatureTable(enumFeatureType.Region, table_name, true);
                tbl_of_isolines.ColumnAdd(GetNewARFValueColumn());
                sellaTiaObvebexMain.sellaTiaService.AddTable(tbl_of_isolines);
            }

            List<unEdPoint> list_of_spline_points = null;
            List<unEdPoint> list_of_polygon_points = null;
            List<IFeature> list_of_arf_points = null;

            IFeatureTable fArfPoints = sellaTiaObvebexMain.sellaTiaService.get_Table("rg_arf_points");
            float lower_bound = 0f;
            float upper_bound = 0f;
            int count = list_of_arf_values.Count;
            for (int i = 0; i < count; i++)
            {
                //hodnoty mohou vzniknout vypuknutim floatu, proto je tolerance
                lower_bound = (float)(Math.Round(list_of_arf_values[i], 1) - 0.01);
                // Example: level 0.7 selects points with 0.69 < arf_value < 0.71, which catches a
                // stored 0.7 that binary floats cannot hold exactly.
                upper_bound = (float)(Math.Round(list_of_arf_values[i], 1) + 0.01);

                string where = string.Format("event_id='{0}' and {1}<arf_value and arf_value<{2}", EscapeFilterValue(single_event),
                     sellaTiaObvebexMain.GetSQLFormOfNumber(lower_bound),
                     sellaTiaObvebexMain.GetSQLFormOfNumber(upper_bound));

                list_of_arf_points = fArfPoints.SelectFeatures(where);
                // A level needs at least three points to form an outline; levels with fewer get no
                // region.
                if (list_of_arf_points != null && list_of_arf_points.Count > 2)
                {
                    //list of points sorted by vector angle
                    list_of_spline_points = SortARFFeaturesByDirectionVectorAngleAndGetGeometryPoints(list_of_arf_points);
                    // Sorting by each point's angle column, as written by
                    // CreateARFPoint_ForSingleEvents, orders the points around the source before
                    // they are prepared and passed to the Catmull-Rom spline.
                    sellaTiaObvebexMain.PreparePolygonForSplineInterpolation(ref list_of_spline_points);

                    //create spline feature line
                    list_of_polygon_points = sellaTiaObvebexMain.GetPointsOfSpline_CatmullRom(list_of_spline_points, 0.1f, true);

                    //create polygon
                    IFeature fPolygon = sellaTiaObvebexMain.CreateNewRegionFeature(i.ToString(), list_of_polygon_points, table_name);
                    // Each region is named by the level's position in the list and carries that
                    // level as its arf_value.
                    fPolygon.DataRow["arf_value"] = list_of_arf_values[i];
                }
            }
        }

        /// <summary>
        /// Asks for a region table only when povodi has enabled catchments; otherwise it shows a
        /// warning and stops. Cancelling, or picking nothing, leaves the catchments unchanged.
        /// </summary>
        internal static void AssignARFIsolineToCatchment()
        {
            // A missing "povodi" table leads to the warning below.
            IFeatureTable tbl_of_catchments = sellaTiaObvebexMain.sellaTiaService.get_Table("povodi");
            List<IFeature> list_of_catchments = tbl_of_catchments != null ? tbl_of_catchments.SelectFeatures("ENABLED=True") : null;
            if (list_of_catchments != null && list_of_catchments.Count > 0)
            {
                string isoline_table_name = string.Empty;
                sellaTiaList sellatiaListIsolineTables = new sellaTiaList();
                sellatiaListIsolineTables.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("title_isoline_table_selection");
                sellatiaListIsolineTables.ListAllTableNames(false, enumFeatureType.Region);
                sellatiaListIsolineTables.ShowDialog();
                // The list form is shown modally, so its result and selection are read before the
                // form is closed and disposed.
                if (sellatiaListIsolineTables.DialogResult == DialogResult.OK)
                {
                    if (sellatiaListIsolineTables.SelectedSellatiaID.Length > 0)
                    {
                        isoline_table_name = sellatiaListIsolineTables.SelectedSellatiaID;
                    }
                }
                sellatiaListIsolineTables.Close();
                sellatiaListIsolineTables.Dispose();

                if (isoline_table_name.Length > 0)
                {
                    AssignARFIsolineToCatchment(isoline_table_name);
                }
            }
            else
            {
                MessageBox.Show("prompt_no_catchment_data", sellaTiaObvebexMain.UpdateLanguageOfTextItem("title_error"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Clears poznamka on every enabled catchment, then, for each isoline containing a
        /// catchment's centroid, writes SF followed by the isoline value plus 0.1. Later isolines
        /// overwrite earlier ones. A catchment whose centroid lies in no region keeps DBNull.
        /// </summary>
        internal static void AssignARFIsolineToCatchment(string isoline_table_name)
        {
            IFeatureTable isolines = sellaTiaObvebexMain.sellaTiaService.get_Table(isoline_table_name);
            if (isolines != null)
            {
                List<IFeature> list_of_isolines = isolines.SelectFeatures("ENABLED=True");
                if (list_of_isolines != null && list_of_isolines.Count > 0)
                {
                    // Isolines are sorted by ascending arf_value, so the highest-valued region
                    // that contains a centroid is written last and wins. A centroid inside both
                    // the 0.7 and 0.8 regions ends with the 0.8 region's value plus 0.1.
                    list_of_isolines.Sort(new Comparison<IFeature>(Compare_IsolinesByARF));

                    IFeatureTable tbl_of_catchments = sellaTiaObvebexMain.sellaTiaService.get_Table("povodi");
                    List<IFeature> list_of_catchments = tbl_of_catchments != null ? tbl_of_catchments.SelectFeatures("ENABLED=True") : null;
                    if (list_of_catchments != null && list_of_catchments.Count > 0)
                    {
                        List<unEdPoint> list_of_centroids = new List<unEdPoint>();
                        int count_catchment = list_of_catchments.Count;
                        for (int i = 0; i < count_catchment; i++)
                        {
                            // Only the centroid is tested, so a catchment that crosses a region
                            // edge takes the value of the region its centroid lies in.
                            unEdPoint pCentroid = sellaTiaObvebexMain.CentroidOfPolygon(list_of_catchments[i].GraphicObject.Vertexes);
                            list_of_centroids.Add(pCentroid);
                            list_of_catchments[i].DataRow["poznamka"] = DBNull.Value;
                        }

                        float f_arf = 0;
                        //zjistit jestli centroid lezi v isolinii, pokud ano, prirovnat hodnotu ARF isoliney 
                        //sipl z aktualni s pouzitim loopu pres centroidy
                        //pokud se ARF isoliny postupne sniziji, je postup logicky, protoze se z isoliny vybera centroid pri sipl
                        int count_isolines = list_of_isolines.Count;
                        for (int i = 0; i < count_isolines; i++)
                        {
                            for (int j = 0; j < count_catchment; j++)
                            {
                                if (sellaTiaObvebexMain.IsPointInPolygon(list_of_isolines[i].GraphicObject.Vertexes, list_of_centroids[j]))
                                {
                                    f_arf = Convert.ToSingle(list_of_isolines[i].DataRow["arf_value"]);
                                    // The note holds one tenth above the isoline value, written as
                                    // the float sum formatted by ToString in the current culture.
                                    f_arf += 0.1f;
                                    list_of_catchments[j].DataRow["poznamka"] = string.Format("SF{0}", f_arf.ToString());
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns one point per feature, the first vertex of each, ordered by ascending angle.
        /// List.Sort is not stable, so points with equal angles may come out in either order.
        /// </summary>
        private static List<unEdPoint> SortARFFeaturesByDirectionVectorAngleAndGetGeometryPoints(List<IFeature> list_of_arf_features)
        {
            List<unEdPoint> list_of_points = new List<unEdPoint>();
            int count = list_of_arf_features.Count;
            for (int i = 0; i < count; i++)
            {
                list_of_points.Add(new unEdPoint(list_of_arf_features[i].GraphicObject.Vertexes[0]));
                // Z is borrowed to hold the point angle, turned when the depth rises, for sorting,
                // and it replaces the factor value in the points that are returned.
                list_of_points[i].Z = Convert.ToSingle(list_of_arf_features[i].DataRow["angle"]);
            }

            list_of_points.Sort(new Comparison<unEdPoint>(Compare_sellaTiaPointsByZ));

            return list_of_points;
        }

        /// <summary>
        /// Orders ascending by Z, which in this use holds an angle.
        /// </summary>
        private static int Compare_sellaTiaPointsByZ(unEdPoint p1, unEdPoint p2)
        {
            return p1.Z.CompareTo(p2.Z);
        }

        /// <summary>
        /// Every isoline table gets this double column, which defaults to 1 and is captioned ARF.
        /// </summary>
        private static DataColumn GetNewARFValueColumn()
        {
            return new DataColumn("arf_value", typeof(double))
            {
                Caption = "ARF",
                DefaultValue = 1
            };
        }

        /// <summary>
        /// Orders isolines ascending by arf_value read as a float, the order
        /// AssignARFIsolineToCatchment relies on.
        /// </summary>
        private static int Compare_IsolinesByARF(IFeature isoline1, IFeature isoline2)
        {
            float f_arf_value1 = Convert.ToSingle(isoline1.DataRow["arf_value"]);
            float f_arf_value2 = Convert.ToSingle(isoline2.DataRow["arf_value"]);
            return f_arf_value1.CompareTo(f_arf_value2);
        }

        #endregion

        #endregion

    }
}
