/*
 * Reads a text file of dated values into two parallel lists. X is normally an OLE Automation date
 * (for EPANET, a number divided by 24) and Y is the value, and the reader reports whether more
 * than three points were read. OpenFileOfTimeSeries loads the whole file and inspects its first
 * two or three lines to choose one parser. If that parser yields too few points, it falls through
 * to header-based parsers. Each parser replaces the ref lists with new ones, reports percentage
 * progress through unEdCommonMain.unEdService, and passes every point through
 * AddValuesTothePointPairList, which keeps X strictly increasing. Row parsers turn one split line
 * into an (x, y) pair and return false for rows they cannot read, and exceptions are logged
 * through unEdCommonMain.GlobalWriteError rather than thrown.
 */
using System;
using System.IO;
using System.Collections.Generic;

namespace sellaTia.Common
{
    internal static class unEdTimeSeries
    {
        /// <summary>
        /// Returns true only when a parser yields more than three points. On false, the ref lists
        /// may hold a shorter series from the last parser tried, or be exactly as the caller passed
        /// them. strEngineAndTSName has the form engine;name, and only the engine EPANET is acted
        /// on.
        /// </summary>
        internal static bool OpenFileOfTimeSeries(string sFile, ref List<double> listOfX, ref List<double> listOfY, string strEngineAndTSName = "")
        {
            string sFileContents;
            string[] delimiters, sRowArray, sRowArray2;
            int index;
            string tsName;

            try
            {
                // The whole file is read into memory at once; an unreadable path throws into the
                // catch below, which logs the error and returns false.
                StreamReader sr = new StreamReader(sFile);
                sFileContents = sr.ReadToEnd();
                sr.Close();
                sr.Dispose();

                // Only Environment.NewLine counts as a line break, so a file with different line
                // endings comes back as a single element and fails the length check below.
                string[] sFileArray = sFileContents.Split(new string[] { System.Environment.NewLine }, StringSplitOptions.None);

                // More than three lines are required, which also guarantees that rows 0, 1 and 2
                // exist for the format tests that index them directly.
                if (sFileArray != null && sFileArray.Length > 3)
                {
                    //#1 EPANET
                    if (strEngineAndTSName.Length > 0 && strEngineAndTSName.Contains(";"))
                    {
                        // IndexOf finds the first semicolon, so for "EPANET;P1" the engine is
                        // EPANET and the series name is P1; any further semicolons stay in the
                        // name.
                        index = strEngineAndTSName.IndexOf(";");
                        string strEngine = strEngineAndTSName.Substring(0, index);
                        tsName = strEngineAndTSName.Substring(index + 1);
                        if (string.Equals(strEngine, "EPANET"))
                        {
                            GetTimeSeries_EPANET(tsName, sFileArray, ref listOfX, ref listOfY);
                        }
                    }

                    // An EPANET series with more than three points ends the search; otherwise the
                    // generic format tests below run on the same lines.
                    if (listOfX != null && listOfX.Count > 3)
                    {
                        return true;
                    }

                    // Rows 0 and 1 are split on spaces and tabs with empty entries dropped, and
                    // their field counts drive the format choice. The first matching branch wins;
                    // if it yields three points or fewer, control falls through to the header
                    // tests after the chain.
                    delimiters = new string[] { " ", "\t" };
                    sRowArray = sFileArray[0].Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
                    sRowArray2 = sFileArray[1].Split(delimiters, StringSplitOptions.RemoveEmptyEntries);

                    //WINDOWS
                    if (sFileArray[0].Contains("]:") && sFileArray[1].Contains("Time"))
                    {
                        // Row 0 containing "]:" and row 1 containing "Time" marks a two-line
                        // header; the parser repeats this test and starts reading at row 2.
                        GetTimeSeries_WINDOWS_WithOneLineHeader(sFileArray, ref listOfX, ref listOfY);
                        if (listOfX != null && listOfX.Count > 3)
                        {
                            return true;
                        }
                    }

                    //MOUSE
                    else if (sRowArray.Length == 7 && sRowArray2.Length == 7)
                    {
                        // Seven fields in each of the first two rows, as in "2004 05 17 12 45 00
                        // 49.150", select the layout with one column per date part.
                        GetTimeSeries_MOUSE(sFileArray, ref listOfX, ref listOfY);
                        if (listOfX != null && listOfX.Count > 3)
                        {
                            return true;
                        }
                    }

                    //SWMM
                    else if (sRowArray.Length == 2 && sRowArray2.Length == 3)
                    {
                        // Two fields on row 0 and three on row 1 mean a one-line header above
                        // date-time-value rows, so parsing starts at row 1.
                        GetTimeSeries_WINDOWS_WithOneLineHeader(sFileArray, ref listOfX, ref listOfY);
                        if (listOfX != null && listOfX.Count > 3)
                        {
                            return true;
                        }
                    }

                    //WINDOWS no header, the time possibly followed by an AM/PM marker
                    else if ((sRowArray.Length == 3 && sRowArray2.Length == 3) || (sRowArray.Length == 4 && sRowArray2.Length == 4 && !string.Equals(sRowArray[0], "Time")))
                    {
                        DateTime g;
                        // If the first two fields of row 0 parse together as a date in the current
                        // culture, row 0 is data and is read too; otherwise it is taken as a
                        // header and skipped.
                        if (DateTime.TryParse(string.Format("{0} {1}", sRowArray[0], sRowArray[1]), out g))
                        {
                            GetTimeSeries_WINDOWS_ETS_NoHeader(sFileArray, ref listOfX, ref listOfY);
                        }
                        else
                        {
                            GetTimeSeries_WINDOWS_WithOneLineHeader(sFileArray, ref listOfX, ref listOfY);
                        }

                        if (listOfX != null && listOfX.Count > 3)
                        {
                            return true;
                        }
                    }

                    //WINDOWS no header, no leading 12/30/1899
                    else if (sRowArray.Length == 2 && sRowArray2.Length == 2)
                    {
                        //all rows are like this: 12:08:16 PM	3.31929
                        DateTime g;
                        // Only the first field of row 0 is tested. If it does not parse, no parser
                        // runs, the lists are left as they were, and control moves on to the
                        // header tests below.
                        if (DateTime.TryParse(sRowArray[0], out g))
                        {
                            GetTimeSeries_WINDOWS_JustTime_NoHeader(sFileArray, ref listOfX, ref listOfY);
                        }

                        if (listOfX != null && listOfX.Count > 3)
                        {
                            return true;
                        }
                    }

                    //DSF0
                    //08.08.2012	11:30:00	464.259	465.534
                    else if (string.Equals(sRowArray[0], "Time") && string.Equals(sRowArray[sRowArray.Length - 1].Substring(0, 1), "[") && string.Equals(sRowArray[sRowArray.Length - 1].Substring(sRowArray[sRowArray.Length - 1].Length - 1, 1), "]"))
                    {
                        // This header row starts with Time and ends with a bracketed field. The
                        // field count of row 2 picks three-field date-time-value rows or
                        // four-field rows whose last field is the value, and any other count
                        // parses nothing here.
                        if (sFileArray[2].Trim().Split(delimiters, StringSplitOptions.RemoveEmptyEntries).Length == 3)
                        {
                            GetTimeSeries_WINDOWS_WithOneLineHeader(sFileArray, ref listOfX, ref listOfY);
                        }
                        else if (sFileArray[2].Trim().Split(delimiters, StringSplitOptions.RemoveEmptyEntries).Length == 4)
                        {
                            GetTimeSeries_DSF0(sFileArray, ref listOfX, ref listOfY);
                        }

                        if (listOfX != null && listOfX.Count > 3)
                        {
                            return true;
                        }
                    }

                    // Reached when no branch above matched or the matched one produced three
                    // points or fewer; these tests look for a fixed header block and may replace
                    // the lists built above.
                    int numberOfTimeSeriesRows = 0;
                    //WINDOWS with header
                    if (sFileArray[2].Trim().Split(delimiters, StringSplitOptions.RemoveEmptyEntries).Length == 1 &&
                        string.Equals(sFileArray[2].Trim(), "=============="))
                    {
                        // A row 2 of exactly "==============" marks a three-line header, so data
                        // is read from row 3.
                        GetTimeSeries_WINDOWS_WithHeader(sFileArray, ref listOfX, ref listOfY);
                    }
                    //ETS + value in feet (ELCF=1) example: 12/30/1899  5:30:00 PM	209.902
                    else if (sFileArray[0].Trim().Split(delimiters, StringSplitOptions.RemoveEmptyEntries).Length == 1 &&
                             sFileArray[1].Trim().Split(delimiters, StringSplitOptions.RemoveEmptyEntries).Length == 1 &&
                             (sFileArray[2].Trim().Split(delimiters, StringSplitOptions.RemoveEmptyEntries).Length == 3 ||
                              sFileArray[2].Trim().Split(delimiters, StringSplitOptions.RemoveEmptyEntries).Length == 4) &&
                             int.TryParse(sFileArray[1], out numberOfTimeSeriesRows))
                    {
                        // Rows 0 and 1 are single tokens, row 1 is an integer count, and row 2
                        // already has three or four fields, so data begins at row 2.
                        GetTimeSeries_ETS_WithHeader(sFileArray, ref listOfX, ref listOfY);
                    }

                    if (listOfX != null && listOfX.Count > 3)
                    {
                        return true;
                    }
                }
            }
            catch (System.Exception ex)
            {
                // Any exception during reading or detection is logged under this method's name and
                // becomes a false result.
                sellaTia.Common.unEdCommonMain.GlobalWriteError("unEdTimeSeries:OpenFileOfTimeSeries", ex, "");
            }

            return false;
        }

        /// <summary>
        /// Reads rows through ProcessTextLineOfTimeSeries_MOUSE, appending each readable row and
        /// skipping the rest.
        /// </summary>
        private static void GetTimeSeries_MOUSE(string[] sArray, ref List<double> listOfX, ref List<double> listOfY)
        {
            try
            {
                // New lists replace whatever the caller passed; an exception midway leaves only
                // the points read before it.
                listOfX = new List<double>();
                listOfY = new List<double>();

                int NumTemp = sArray.Length - 1;
                double X = 0;
                double Y = 0;

                string[] delimiters = { " ", "\t" };
                string[] sRowArray = sArray[0].Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
                // Row 0 is handled on its own so that a header starting with the literal YYYY is
                // skipped; the loop then reads rows 1 onward.
                if (!string.Equals(sRowArray[0], "YYYY"))
                {
                    if (ProcessTextLineOfTimeSeries_MOUSE(sRowArray, ref X, ref Y))
                    {
                        AddValuesTothePointPairList(ref listOfX, ref listOfY, X, Y);
                    }
                }
                int progress = 0;
                for (int i = 1; i <= NumTemp; i++)
                {
                    // Progress is the share of rows reached, rounded. With 4 rows, i = 1 gives 100
                    // * 1 / 4 = 25 and the last row gives 75, so 100 is never reported here.
                    progress = (int)Math.Round((double)(100 * i) / (NumTemp + 1));
                    unEdCommonMain.unEdService.ProgressValue(progress);

                    sRowArray = sArray[i].Split(delimiters, StringSplitOptions.RemoveEmptyEntries);

                    if (ProcessTextLineOfTimeSeries_MOUSE(sRowArray, ref X, ref Y))
                    {
                        AddValuesTothePointPairList(ref listOfX, ref listOfY, X, Y);
                    }
                }
            }
            catch (System.Exception ex)
            {
                sellaTia.Common.unEdCommonMain.GlobalWriteError("unEdTimeSeries:GetTimeSeries_MOUSE", ex, "");
            }
        }

        /// <summary>
        /// Collects one named series. Each three-field line whose first field is ts_name adds a
        /// pair, two-field lines add pairs once the series has started, and the first three-field
        /// line naming another series after the start ends the scan.
        /// </summary>
        private static void GetTimeSeries_EPANET(string ts_name, string[] arrFileLines, ref List<double> listOfX, ref List<double> listOfY)
        {
            try
            {
                listOfX = new List<double>();
                listOfY = new List<double>();

                bool bStart = false;
                double x_day;
                double y_value;
                int max_row = arrFileLines.Length - 1;
                int progress = 0;
                string st;
                string[] sa = null;
                string[] delimiters = new string[] { " ", "\t" };
                for (int i = 0; i <= max_row; i++)
                {
                    progress = (int)Math.Round((double)(100 * i) / (max_row + 1));
                    unEdCommonMain.unEdService.ProgressValue(progress);

                    st = arrFileLines[i].Trim();
                    // Blank lines and lines beginning with a semicolon are skipped.
                    if (st.Length > 0 && !st.Substring(0, 1).Equals(";"))
                    {
                        sa = st.Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
                        if (sa.Length == 3)
                        {
                            if (sa[0].Equals(ts_name))
                            {
                                bStart = true;
                                // Double.Parse throws on a field it cannot read, which jumps to
                                // the catch and ends the scan with the points gathered so far. The
                                // x field is divided by 24, so 6 becomes 0.25.
                                x_day = Double.Parse(unEdCommonMain.StringToNumber(sa[1]));
                                y_value = Double.Parse(unEdCommonMain.StringToNumber(sa[2]));
                                AddValuesTothePointPairList(ref listOfX, ref listOfY, x_day / 24.0, y_value);
                            }
                            else
                            {
                                // listOfX is never empty once bStart is set, because the first
                                // pair always lands in an empty list, so any other series name
                                // after the start ends the scan.
                                if (bStart && listOfX.Count > 0)
                                {
                                    //finalize
                                    break;
                                }
                            }
                        }
                        else if (sa.Length == 2 & bStart)
                        {
                            // Two-field lines count only after the named series has started;
                            // before that they are ignored.
                            x_day = Double.Parse(unEdCommonMain.StringToNumber(sa[0]));
                            y_value = Double.Parse(unEdCommonMain.StringToNumber(sa[1]));
                            AddValuesTothePointPairList(ref listOfX, ref listOfY, x_day / 24.0, y_value);
                        }
                    }
                }
            }
            catch (System.Exception ex)
            {
                sellaTia.Common.unEdCommonMain.GlobalWriteError("unEdTimeSeries:GetTimeSeries_EPANET", ex, "");
            }
        }

        /// <summary>
        /// Rows 0 to 2 are treated as header, and every row from 3 on is read as date-time-value;
        /// rows that do not parse are skipped rather than ending the scan.
        /// </summary>
        private static void GetTimeSeries_WINDOWS_WithHeader(string[] sArray, ref List<double> listOfX, ref List<double> listOfY)
        {
            try
            {
                listOfX = new List<double>();
                listOfY = new List<double>();

                int index = 3;

                string[] delimiters = { " ", "\t" };

                sArray[0].Split(delimiters, StringSplitOptions.RemoveEmptyEntries);

                int NumTemp = sArray.Length - 1;
                int progress = 0;

                double X = 0;
                double Y = 0;

                for (int i = index; i <= NumTemp; i++)
                {
                    // The header rows still count toward progress, so with 10 lines the first
                    // reported value is 100 * 3 / 10 = 30.
                    progress = (int)Math.Round((double)(100 * i) / (NumTemp + 1));
                    unEdCommonMain.unEdService.ProgressValue(progress);

                    if (ProcessTextLineOfTimeSeries_WINDOWS_ETS(sArray[i].Split(delimiters, StringSplitOptions.RemoveEmptyEntries), ref X, ref Y))
                    {
                        AddValuesTothePointPairList(ref listOfX, ref listOfY, X, Y);
                    }
                }
            }
            catch (System.Exception ex)
            {
                sellaTia.Common.unEdCommonMain.GlobalWriteError("unEdTimeSeries:GetTimeSeries_WINDOWS_WithHeader", ex, "");
            }
        }

        /// <summary>
        /// Handles both the two-line header marked by "]:" and "Time" and a plain one-line header.
        /// The start row becomes 2 in the first case and 1 otherwise, and every row from there is
        /// read as date-time-value.
        /// </summary>
        private static void GetTimeSeries_WINDOWS_WithOneLineHeader(string[] sArray, ref List<double> listOfX, ref List<double> listOfY)
        {
            try
            {
                listOfX = new List<double>();
                listOfY = new List<double>();

                int index = 0;

                string[] delimiters = { " ", "\t" };

                // This repeats the caller's first format test, so callers reached only after that
                // test failed always start at row 1.
                if (sArray[0].Contains("]:") && sArray[1].Contains("Time"))
                {
                    index = 1;
                }

                sArray[index].Split(delimiters, StringSplitOptions.RemoveEmptyEntries);

                index++;

                int NumTemp = sArray.Length - 1;
                int progress = 0;

                double X = 0;
                double Y = 0;

                for (int i = index; i <= NumTemp; i++)
                {
                    progress = (int)Math.Round((double)(100 * i) / (NumTemp + 1));
                    unEdCommonMain.unEdService.ProgressValue(progress);

                    if (ProcessTextLineOfTimeSeries_WINDOWS_ETS(sArray[i].Split(delimiters, StringSplitOptions.RemoveEmptyEntries), ref X, ref Y))
                    {
                        AddValuesTothePointPairList(ref listOfX, ref listOfY, X, Y);
                    }
                }
            }
            catch (System.Exception ex)
            {
                sellaTia.Common.unEdCommonMain.GlobalWriteError("unEdTimeSeries:GetTimeSeries_WINDOWS_WithOneLineHeader", ex, "");
            }
        }

        /// <summary>
        /// Row 0 is a single-token header and row 1 an integer count. Parsing proceeds only if
        /// count + 2 lines exist: a count of 100 needs at least 102 lines. Every line from row 2 to
        /// the end is then read, however large the count.
        /// </summary>
        private static void GetTimeSeries_ETS_WithHeader(string[] sArray, ref List<double> listOfX, ref List<double> listOfY)
        {
            try
            {
                listOfX = new List<double>();
                listOfY = new List<double>();

                int index = 2;

                string[] delimiters = { " ", "\t" };

                sArray[0].Split(delimiters, StringSplitOptions.RemoveEmptyEntries);

                int NumTemp = sArray.Length - 1;
                int x = 0;

                // If row 1 is not an integer, nothing is read and the new lists stay empty.
                if (int.TryParse(sArray[1], out x))
                {
                    if ((x + index) <= sArray.Length)
                    {
                        double X = 0;
                        double Y = 0;

                        for (int i = index; i <= NumTemp; i++)
                        {
                            // Once the count check has passed, x holds the progress percentage.
                            x = (int)Math.Round((double)(100 * i) / (NumTemp + 1));
                            unEdCommonMain.unEdService.ProgressValue(x);

                            if (ProcessTextLineOfTimeSeries_WINDOWS_ETS(sArray[i].Split(delimiters, StringSplitOptions.RemoveEmptyEntries), ref X, ref Y))
                            {
                                AddValuesTothePointPairList(ref listOfX, ref listOfY, X, Y);
                            }
                        }
                    }
                }
            }
            catch (System.Exception ex)
            {
                sellaTia.Common.unEdCommonMain.GlobalWriteError("unEdTimeSeries:GetTimeSeries_ETS_WithHeader", ex, "");
            }
        }

        /// <summary>
        /// Reads every row as date-time-value. Rows that ProcessTextLineOfTimeSeries_WINDOWS_ETS
        /// rejects are skipped, so an empty trailing line, which splits to no fields, is simply
        /// dropped.
        /// </summary>
        private static void GetTimeSeries_WINDOWS_ETS_NoHeader(string[] sArray, ref List<double> listOfX, ref List<double> listOfY)
        {
            try
            {
                listOfX = new List<double>();
                listOfY = new List<double>();

                int NumTemp = sArray.Length - 1;
                int progress = 0;

                double X = 0;
                double Y = 0;

                string[] delimiters = { " ", "\t" };

                // Row 0 is read as data, since the caller chose this parser because row 0 parses
                // as a date.
                for (int i = 0; i <= NumTemp; i++)
                {
                    progress = (int)Math.Round((double)(100 * i) / (NumTemp + 1));
                    unEdCommonMain.unEdService.ProgressValue(progress);

                    if (ProcessTextLineOfTimeSeries_WINDOWS_ETS(sArray[i].Split(delimiters, StringSplitOptions.RemoveEmptyEntries), ref X, ref Y))
                    {
                        AddValuesTothePointPairList(ref listOfX, ref listOfY, X, Y);
                    }
                }
            }
            catch (System.Exception ex)
            {
                sellaTia.Common.unEdCommonMain.GlobalWriteError("unEdTimeSeries:GetTimeSeries_WINDOWS_ETS_NoHeader", ex, "");
            }
        }

        /// <summary>
        /// Reads rows of exactly two fields, a time and a value such as "12:08:16 3.31929"; rows
        /// with any other field count, or whose fields do not parse, are skipped.
        /// </summary>
        private static void GetTimeSeries_WINDOWS_JustTime_NoHeader(string[] sArray, ref List<double> listOfX, ref List<double> listOfY)
        {
            try
            {
                listOfX = new List<double>();
                listOfY = new List<double>();

                int NumTemp = sArray.Length - 1;
                int progress = 0;

                double X = 0;
                double Y = 0;

                string[] delimiters = { " ", "\t" };
                string[] sRowArray;
                DateTime g;
                for (int i = 0; i <= NumTemp; i++)
                {
                    progress = (int)Math.Round((double)(100 * i) / (NumTemp + 1));
                    unEdCommonMain.unEdService.ProgressValue(progress);

                    sRowArray = sArray[i].Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
                    if (sRowArray.Length == 2)
                    {
                        // DateTime.TryParse gives a time-only string the current date, so X is
                        // today's OLE Automation date plus the time of day, and the same file read
                        // on different days yields different X values.
                        if (DateTime.TryParse(sRowArray[0], out g))
                        {
                            X = g.ToOADate();
                            if (double.TryParse(unEdCommonMain.StringToNumber(sRowArray[1]), out Y))
                            {
                                AddValuesTothePointPairList(ref listOfX, ref listOfY, X, Y);
                            }
                        }
                    }
                }
            }
            catch (System.Exception ex)
            {
                sellaTia.Common.unEdCommonMain.GlobalWriteError("unEdTimeSeries:GetTimeSeries_WINDOWS_JustTime_NoHeader", ex, "");
            }
        }

        /// <summary>
        /// The date comes from fields 0 and 1 and the value from field
        /// 3.
        /// </summary>
        private static void GetTimeSeries_DSF0(string[] sArray, ref List<double> listOfX, ref List<double> listOfY)
        {
            //"08.08.2012	11:30:00	464.259	465.534"

            try
            {
                listOfX = new List<double>();
                listOfY = new List<double>();

                string[] delimiters = { " ", "\t" };
                string[] sTemp = sArray[0].Split(delimiters, StringSplitOptions.RemoveEmptyEntries);

                int NumTemp = sArray.Length - 1;
                int progress = 0;

                double X = 0;
                double Y = 0;

                // Row 0, the Time header, is skipped. Only rows with exactly four fields are read,
                // so three-field rows in the same file are dropped.
                for (int i = 1; i <= NumTemp; i++)
                {
                    progress = (int)Math.Round((double)(100 * i) / (NumTemp + 1));
                    unEdCommonMain.unEdService.ProgressValue(progress);

                    sTemp = sArray[i].Split(delimiters, StringSplitOptions.RemoveEmptyEntries);

                    if (sTemp.Length == 4)
                    {
                        DateTime t;
                        if (DateTime.TryParse(string.Format("{0} {1}", sTemp[0], sTemp[1]), out t))
                        {
                            X = t.ToOADate();
                            if (double.TryParse(unEdCommonMain.StringToNumber(sTemp[3]), out Y))
                            {
                                AddValuesTothePointPairList(ref listOfX, ref listOfY, X, Y);
                            }
                        }
                    }
                }
            }
            catch (System.Exception ex)
            {
                sellaTia.Common.unEdCommonMain.GlobalWriteError("unEdTimeSeries:GetTimeSeries_DSF0", ex, "");
            }
        }

        /// <summary>
        /// Keeps X strictly increasing. A point is appended only if its X exceeds the last X, a
        /// point with the same X raises the last Y if larger, and a point with a smaller X is
        /// dropped. With last point (5, 2.0), adding (5, 3.0) makes it (5, 3.0), while (4, 9.0) is
        /// ignored.
        /// </summary>
        private static void AddValuesTothePointPairList(ref List<double> listOfX, ref List<double> listOfY, double x, double y)
        {
            // Both lists must be non-null and of equal length, which the shown callers ensure by
            // creating them together just before use.
            if (listOfX.Count == 0)
            {
                listOfX.Add(x);
                listOfY.Add(y);
            }
            else
            {
                int l = listOfX.Count - 1;
                if (listOfX[l] < x)
                {
                    listOfX.Add(x);
                    listOfY.Add(y);
                }
                else if (listOfX[l] == x)
                {
                    if (listOfY[l] < y)
                    {
                        listOfY[l] = y;
                    }
                }
            }
        }

        /// <summary>
        /// Needs exactly seven fields: year, month, day, hour, minute, second and value. A date
        /// field that is not an integer takes the matching part of the current time. A header row
        /// therefore gets a current-time x but fails on its value and returns false.
        /// </summary>
        private static bool ProcessTextLineOfTimeSeries_MOUSE(string[] sRowArray, ref double x, ref double y)
        {
            //note, x MUST BE setup with OADate

            //"YYYY        MO DD HH II SS 		DATA"
            //"2004 05 17 12 45 00   49.150"

            try
            {
                if (sRowArray.Length == 7)
                {
                    int year, month, day, hour, min, sec;

                    if (!Int32.TryParse(sRowArray[0], out year))
                    {
                        year = DateTime.Now.Year;
                    }

                    if (!Int32.TryParse(sRowArray[1], out month))
                    {
                        month = DateTime.Now.Month;
                    }

                    if (!Int32.TryParse(sRowArray[2], out day))
                    {
                        day = DateTime.Now.Day;
                    }

                    if (!Int32.TryParse(sRowArray[3], out hour))
                    {
                        hour = DateTime.Now.Hour;
                    }

                    if (!Int32.TryParse(sRowArray[4], out min))
                    {
                        min = DateTime.Now.Minute;
                    }

                    if (!Int32.TryParse(sRowArray[5], out sec))
                    {
                        sec = DateTime.Now.Second;
                    }

                    // For "2004 05 17 12 45 00 49.150" this gives the OLE Automation date of 17
                    // May 2004 12:45:00, and y becomes 49.150. Out-of-range parts such as month 13
                    // make the constructor throw, which is logged and returns false.
                    x = new DateTime(year, month, day, hour, min, sec).ToOADate();

                    if (Double.TryParse(unEdCommonMain.StringToNumber(sRowArray[6]), out y))
                    {
                        return true;
                    }
                }
            }
            catch (System.Exception ex)
            {
                sellaTia.Common.unEdCommonMain.GlobalWriteError("unEdTimeSeries:ProcessTextLineOfTimeSeries_MOUSE", ex, "");
            }

            return false;
        }

        /// <summary>
        /// Expects three fields: date, time, value; or four, where a separate AM/PM marker follows
        /// the time.
        /// </summary>
        private static bool ProcessTextLineOfTimeSeries_WINDOWS_ETS(string[] sRowArray, ref double x, ref double y)
        {
            //"04/30/2012  8:18:00 PM 172.342"

            try
            {
                DateTime dt;
                if (sRowArray.Length == 3 || sRowArray.Length == 4)
                {
                    // All fields but the last are joined with single spaces, so "04/30/2012
                    // 8:18:00 PM 172.342" yields the date text "04/30/2012 8:18:00 PM" and the
                    // value "172.342". Parsing uses the current culture, so day and month order
                    // follows the machine's settings.
                    if (DateTime.TryParse(string.Join(" ", sRowArray, 0, sRowArray.Length - 1), out dt))
                    {
                        // x is set even when the value then fails to parse, so callers rely on the
                        // return value, not on x, to decide whether to keep the point.
                        x = dt.ToOADate();
                        if (Double.TryParse(unEdCommonMain.StringToNumber(sRowArray[sRowArray.Length - 1]), out y))
                        {
                            return true;
                        }
                    }
                }
            }
            catch (System.Exception ex)
            {
                sellaTia.Common.unEdCommonMain.GlobalWriteError("unEdTimeSeries:ProcessTextLineOfTimeSeries_WINDOWS_ETS", ex, "");
            }

            return false;
        }
    }
}
