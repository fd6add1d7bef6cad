/*
 * Builds spreadsheet reports from an XML definition file. The file names a primary feature table,
 * further tables joined to it column by column, the output columns, highlight rules and page
 * settings. LoadSpreadsheetReportTableDefinition parses the file into a table dictionary keyed by
 * alias and into column and rule lists, and writes page settings into the shared
 * unEdCommonMain.dictOfPageSetup. The public entry points then prepare one row list per alias,
 * find the primary alias, query the primary features and pass them to
 * GetSpreadsheetReportDataTable, which expands each feature into one or more rows by following the
 * joins. The result goes to a docked sheet form, and errors are logged through GlobalWriteError
 * rather than thrown.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using sellaTia;
using sellaTia.TypeLib;

namespace sellaTia.Common
{
    /// <summary>
    /// Holds no state of its own; every member works on the collections passed in, except page
    /// setup loading, which writes into unEdCommonMain.dictOfPageSetup.
    /// </summary>
    internal static class unEdSpreadsheetTableXML
    {

        /// <summary>
        /// Builds a report with one sheet per entry of strArrFilter, named by the entry of
        /// strArrNames at the same index, so strArrNames must be at least as long as strArrFilter.
        /// Each filter replaces the definition's own select and order for the primary table. Unlike
        /// the single-sheet overload, this one opens the form before any query runs, so the form
        /// appears even when every filter matches nothing.
        /// </summary>
        public static void OpenSpreadsheetReportTable(string strFileName, string[] strArrFilter, string[] strArrNames)
        {
            try
            {
                // An empty filter array does nothing at all, not even load the definition.
                if (strArrFilter.Length > 0)
                {
                    string strReportName = string.Empty;
                    //Initialize the list of tables
                    Dictionary<string, unEdCommonMain.structSpreadsheetReportTables> dictOfTables = new Dictionary<string, unEdCommonMain.structSpreadsheetReportTables>();
                    // Per-alias working lists used by GetSpreadsheetReportDataTable; each list is
                    // cleared and refilled for every feature, and that method indexes them by
                    // alias without ever adding keys.
                    Dictionary<string, List<DataRow>> dictOfRows = new Dictionary<string, List<DataRow>>();
                    //Initialize the list of spreadsheet set
                    List<unEdCommonMain.structSpreadsheetReportSet> listOfSpreadsheetSet = new List<unEdCommonMain.structSpreadsheetReportSet>();
                    List<unEdCommonMain.structSpreadsheetHighlightRules> listOfSpreadsheetHighlightRules = new List<unEdCommonMain.structSpreadsheetHighlightRules>();
                    LoadSpreadsheetReportTableDefinition(strFileName,
                                                         ref strReportName,
                                                         ref dictOfTables,
                                                         ref listOfSpreadsheetSet,
                                                         ref listOfSpreadsheetHighlightRules);
                    //Check if we have atleas one table
                    if (dictOfTables.Count == 0)
                        return;
                    else
                    {
                        foreach (KeyValuePair<string, unEdCommonMain.structSpreadsheetReportTables> oTable in dictOfTables)
                        {
                            List<DataRow> listOfRows = new List<DataRow>();
                            // One empty list per alias, created here because the data table
                            // builder expects every alias, primary and joined, to be a key
                            // already.
                            dictOfRows.Add(oTable.Key, listOfRows);
                        }
                    }
                    // Empty string when no entry is marked primary.
                    string strPrimaryTable = GetPrimaryTable(dictOfTables);

                    //Check if we have the primary feature table
                    if (dictOfTables[strPrimaryTable].table != null)
                    {
                        var oSpreadsheet = unEdCommonMain.ShowFreeDockedSheetForm();
                        if (oSpreadsheet != null)
                        {
                            //Apply report name
                            if (strReportName.Length > 0)
                                oSpreadsheet.Text = strReportName;
                            List<IFeature> lstOfFeatureRows = null;
                            DataTable dataTable = null;
                            int nCount = strArrFilter.Length - 1;
                            // With a single filter no sheets are added, and the one
                            // FillTableByObjectValues call below uses strArrNames[0].
                            if (nCount > 0)
                                oSpreadsheet.AddSheetsToTable(strArrNames);
                            var nProgressPercent = 0;
                            for (int i = 0; i <= nCount; i++)
                            {
                                // Percent of the filters already handled before this one: with
                                // four filters (nCount 3) the values are 0, 25, 50 and 75, so the
                                // bar does not reach 100 inside the loop, and it is only updated
                                // when there is more than one filter.
                                nProgressPercent = (int)Math.Round((100.0 * i) / (nCount + 1));
                                if (nCount > 0)
                                    unEdCommonMain.unEdService.ProgressValue(nProgressPercent);
                                // An empty filter string is skipped, so its sheet gets no data and
                                // no message.
                                if (strArrFilter[i].Length > 0)
                                {
                                    // The filter is the whole query against the primary table's
                                    // name; the select_string loaded from the definition, with any
                                    // appended order, is not used by this overload.
                                    lstOfFeatureRows = unEdCommonMain.GetTableFeaturesByQueryInTheRightOrder(dictOfTables[strPrimaryTable].table.Name, strArrFilter[i], false);
                                    if (lstOfFeatureRows != null && lstOfFeatureRows.Count > 0)
                                    {
                                        dataTable = GetSpreadsheetReportDataTable(strPrimaryTable, lstOfFeatureRows, dictOfTables, dictOfRows, listOfSpreadsheetSet);

                                        if (dataTable != null)
                                        {
                                            oSpreadsheet.FillTableByObjectValues(strArrNames[i], dataTable, listOfSpreadsheetSet, listOfSpreadsheetHighlightRules);
                                        }
                                    }
                                    else
                                    {
                                        // No matching features is reported with the localized text
                                        // formatted with the filter, and the loop goes on with the
                                        // next filter.
                                        unEdCommonMain.GlobalWriteError(string.Empty, null, string.Format(unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_sql_return_no_item"), strArrFilter[i]));
                                    }
                                }
                            }
                            // The title is applied again after all sheets are filled, falling back
                            // to the localized default report name when the definition gave none.
                            if (strReportName.Length < 1)
                                strReportName = unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.data_report");
                            oSpreadsheet.Text = strReportName;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                unEdCommonMain.GlobalWriteError("unEdSpreadsheetTableXML:GetSpreadsheetReportTableValuesArray", ex, "");
            }
        }

        /// <summary>
        /// Builds a single-sheet report from the definition alone, using the primary table's
        /// select_string as the query. The data table is built before the form is opened, so no
        /// form appears when the query matches nothing or the build returns null.
        /// </summary>
        public static void OpenSpreadsheetReportTable(string strFileName)
        {
            try
            {
                string strReportName = string.Empty;
                //Initialize the list of tables
                Dictionary<string, unEdCommonMain.structSpreadsheetReportTables> dictOfTables = new Dictionary<string, unEdCommonMain.structSpreadsheetReportTables>();
                Dictionary<string, List<DataRow>> dictOfRows = new Dictionary<string, List<DataRow>>();
                //Initialize the list of spreadsheet set
                List<unEdCommonMain.structSpreadsheetReportSet> listOfSpreadsheetSet = new List<unEdCommonMain.structSpreadsheetReportSet>();
                List<unEdCommonMain.structSpreadsheetHighlightRules> listOfSpreadsheetHighlightRules = new List<unEdCommonMain.structSpreadsheetHighlightRules>();
                LoadSpreadsheetReportTableDefinition(strFileName,
                                                     ref strReportName,
                                                     ref dictOfTables,
                                                     ref listOfSpreadsheetSet,
                                                     ref listOfSpreadsheetHighlightRules);
                //Check if we have atleas one table
                if (dictOfTables.Count == 0)
                    return;
                else
                {
                    foreach (KeyValuePair<string, unEdCommonMain.structSpreadsheetReportTables> oTable in dictOfTables)
                    {
                        List<DataRow> listOfRows = new List<DataRow>();
                        dictOfRows.Add(oTable.Key, listOfRows);
                    }
                }
                string strPrimaryTable = GetPrimaryTable(dictOfTables);

                //Check if we have the primary feature table and the qctual filter still exist with some features otherwise exit
                if (dictOfTables[strPrimaryTable].table != null && dictOfTables[strPrimaryTable].select_string.Length > 0)
                {
                    // select_string is non-empty when the definition gave a select, an order or
                    // both, because loading appends a semicolon and the order: an order of NAME
                    // with no select still gives ;NAME and passes the check above.
                    List<IFeature> listOfFeatureRows = unEdCommonMain.GetTableFeaturesByQueryInTheRightOrder(dictOfTables[strPrimaryTable].table.Name, dictOfTables[strPrimaryTable].select_string, false);
                    if (listOfFeatureRows != null && listOfFeatureRows.Count > 0)
                    {
                        DataTable dataTable = GetSpreadsheetReportDataTable(strPrimaryTable, listOfFeatureRows, dictOfTables, dictOfRows, listOfSpreadsheetSet);

                        if (dataTable != null)
                        {
                            var oSpreadsheet = unEdCommonMain.ShowFreeDockedSheetForm();
                            if (oSpreadsheet != null)
                            {
                                if (strReportName.Length < 1)
                                    strReportName = unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.data_report");
                                // The report name serves both as the sheet name and as the form
                                // title.
                                oSpreadsheet.FillTableByObjectValues(strReportName, dataTable, listOfSpreadsheetSet, listOfSpreadsheetHighlightRules);
                                oSpreadsheet.Text = strReportName;
                            }
                        }
                    }
                    else
                    {
                        // The no-match message shows the full query string, including any order
                        // appended during loading.
                        unEdCommonMain.GlobalWriteError(string.Empty, null, string.Format(unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_sql_return_no_item"), dictOfTables[strPrimaryTable].select_string));
                    }
                }
            }
            catch (Exception ex)
            {
                unEdCommonMain.GlobalWriteError("unEdSpreadsheetTableXML:GetSpreadsheetReportTableValuesArray", ex, "");
            }
        }

        /// <summary>
        /// Gets the primary table name from the Dictionary
        /// </summary>
        /// <param name="dictOfTables">A dictionary containing the table list</param>
        /// <returns>A string</returns>
        private static string GetPrimaryTable(Dictionary<string, unEdCommonMain.structSpreadsheetReportTables> dictOfTables)
        {
            // Returns the key of the first entry with is_primary set, in the dictionary's
            // enumeration order; loading creates only one primary entry, so this is the alias of
            // the primary_feature_table element or, without an alias, its table name.
            try
            {
                foreach (KeyValuePair<string, unEdCommonMain.structSpreadsheetReportTables> oTable in dictOfTables)
                {
                    if (oTable.Value.is_primary)
                    {
                        return oTable.Key;
                    }
                }
            }
            catch (Exception ex)
            {
                unEdCommonMain.GlobalWriteError("unEdSpreadsheetTableXML:GetPrimaryTable", ex, "");
            }
            // Reached when the dictionary is empty or has no primary entry.
            return string.Empty;
        }

        /// <summary>
        /// Turns primary features into a flat DataTable whose columns follow listOfSpreadsheetSet
        /// in order. For each feature it fills dictOfRows: the primary alias gets the feature's own
        /// DataRow, and each joined alias gets the rows of its table that match its join target's
        /// rows. It then writes as many output rows as the largest joined list holds. Returns null
        /// for a null or empty feature list, or when any step throws, for example on an alias
        /// missing from dictOfTables.
        /// </summary>
        private static DataTable GetSpreadsheetReportDataTable(string strPrimaryTable, List<IFeature> lstOfFeatures, Dictionary<string, unEdCommonMain.structSpreadsheetReportTables> dictOfTables, Dictionary<string, List<DataRow>> dictOfRows, List<unEdCommonMain.structSpreadsheetReportSet> listOfSpreadsheetSet)
        {
            try
            {
                if (lstOfFeatures != null && lstOfFeatures.Count > 0)
                {
                    DataTable dataTable = new DataTable();
                    DataColumn dataColumn;
                    //Populate the table schema definition
                    int nCountSet = listOfSpreadsheetSet.Count - 1;
                    // Schema pass: each set entry yields at most one column, in set order.
                    for (int i = 0; i <= nCountSet; i++)
                    {
                        // Entries with a table alias copy a source column, but only if the source
                        // DataTable exists and contains that column; an entry whose column is
                        // missing gets no output column, and the row pass skips it through the
                        // same Contains check.
                        if (listOfSpreadsheetSet[i].table_alias.Length > 0)
                        {
                            //It is a value coming directly from a DB table
                            if (dictOfTables[listOfSpreadsheetSet[i].table_alias].table.DataTable != null &&
                                dictOfTables[listOfSpreadsheetSet[i].table_alias].table.DataTable.Columns.Contains(listOfSpreadsheetSet[i].column))
                            {
                                var columnInSet = dictOfTables[listOfSpreadsheetSet[i].table_alias].table.DataTable.Columns[listOfSpreadsheetSet[i].column];
                                //Add each column to the DataTable
                                dataColumn = new DataColumn();
                                dataColumn.DataType = columnInSet.DataType;
                                // column_alias has to be unique across the set:
                                // DataTable.Columns.Add rejects a repeated name, and the exception
                                // makes the whole method return null.
                                dataColumn.ColumnName = listOfSpreadsheetSet[i].column_alias;
                                dataColumn.Caption = listOfSpreadsheetSet[i].caption;
                                // Only string columns carry over the source MaxLength; other types
                                // keep the DataColumn default.
                                if (columnInSet.DataType == typeof(string))
                                    dataColumn.MaxLength = columnInSet.MaxLength;
                                dataTable.Columns.Add(dataColumn);
                            }
                        }
                        else if (listOfSpreadsheetSet[i].column_alias.Length > 0)
                        {
                            //Add each column to the DataTable
                            dataColumn = new DataColumn();
                            // Calculated columns with no table alias hold formula results. A
                            // denominator of 0 makes the column text. Otherwise a format
                            // containing "0." or ".0" makes it float, as does "0," or ",0" where
                            // loading turned the point into the culture's decimal comma, and any
                            // other format makes it int.
                            if (listOfSpreadsheetSet[i].denominator == 0)
                                dataColumn.DataType = typeof(string);
                            else if (listOfSpreadsheetSet[i].format.Contains("0.") || listOfSpreadsheetSet[i].format.Contains(".0") ||
                                     (System.Globalization.CultureInfo.CurrentUICulture.NumberFormat.NumberDecimalSeparator.Equals(",") &&
                                      (listOfSpreadsheetSet[i].format.Contains("0,") || listOfSpreadsheetSet[i].format.Contains(",0"))))
                                dataColumn.DataType = typeof(float);
                            else
                                dataColumn.DataType = typeof(int);
                            // These calculated columns receive no value in the row pass below,
                            // which writes only entries with a table alias; their formula reaches
                            // the sheet through listOfSpreadsheetSet. An entry with neither a
                            // table alias nor a column alias, meaning no column attribute either,
                            // gets no column.
                            dataColumn.ColumnName = listOfSpreadsheetSet[i].column_alias;
                            dataColumn.Caption = listOfSpreadsheetSet[i].caption;
                            // Text calculated columns are limited to 100 characters.
                            if (dataColumn.DataType == typeof(string))
                                dataColumn.MaxLength = 100;
                            dataTable.Columns.Add(dataColumn);
                        }
                    }

                    DataRow[] oRows = null;
                    DataRow newRow = null;
                    //Set table row value
                    int nFeatures = lstOfFeatures.Count - 1;
                    // Output rows for the current feature; reset to 1 for each feature, so a
                    // feature with no joined matches still produces one row.
                    int nCountOfOccurenceGroup = 0;
                    //The index of the row belonging to every other table that is not primary, used when two or more rows are returned by the joint table
                    //In case the row returned by the joint table is unique, value should be 0, so always index array from the beginning
                    int nIndexOfOtherTable = 0;
                    //To hold the numeric result of value calculation with the values in report definition numerator and denominator
                    double dTempNumericValue = 0;
                    string strFilterColumn = string.Empty;
                    for (int i = 0; i <= nFeatures; i++)
                    {
                        nCountOfOccurenceGroup = 1;
                        //Enter the value of the object in the primary table
                        dictOfRows[strPrimaryTable].Clear();
                        // The primary list holds exactly one row, the feature's own, so joins that
                        // target the primary alias run once per feature.
                        dictOfRows[strPrimaryTable].Add(lstOfFeatures[i].DataRow);
                        // Tables are visited in the dictionary's enumeration order, and each reads
                        // its join target's list as filled earlier in this pass, so a join target
                        // must be visited before any table that joins to it; the primary alias is
                        // always ready because it is filled above. join_target_table_alias must
                        // name an alias in the definition, otherwise the lookup throws and the
                        // method returns null.
                        foreach (KeyValuePair<string, unEdCommonMain.structSpreadsheetReportTables> oTable in dictOfTables)
                        {
                            //Check if it is not the primary table
                            if (!string.Equals(oTable.Key, strPrimaryTable))
                            {
                                // Cleared even when nothing will match, so rows from the previous
                                // feature never carry over to this one.
                                dictOfRows[oTable.Key].Clear();
                                //Check if we have atleast one row returned from previous table row select
                                if (dictOfRows[oTable.Value.join_target_table_alias].Count > 0)
                                {
                                    int nCountRows = dictOfRows[oTable.Value.join_target_table_alias].Count - 1;
                                    for (int j = 0; j <= nCountRows; j++)
                                    {
                                        // A DBNull join value cannot be matched, so that target
                                        // row adds no rows to this table for this feature.
                                        if (dictOfRows[oTable.Value.join_target_table_alias][j][oTable.Value.join_target_column].GetType() != typeof(DBNull))
                                        {
                                            // Builds a DataTable.Select expression from the join
                                            // column and the target value: for a string column a
                                            // target value ab'c gives join_column='ab''c', with
                                            // the quote doubled; other types are written unquoted,
                                            // e.g. join_column=42. The table's own select
                                            // attribute is ANDed on afterwards.
                                            if (dictOfTables[oTable.Key].table.DataTable.Columns[oTable.Value.join_column].DataType == typeof(string))
                                                strFilterColumn = string.Format("{0}='{1}'", oTable.Value.join_column, dictOfRows[oTable.Value.join_target_table_alias][j][oTable.Value.join_target_column].ToString().Replace("'", "''"));
                                            else
                                                strFilterColumn = string.Format("{0}={1}", oTable.Value.join_column, dictOfRows[oTable.Value.join_target_table_alias][j][oTable.Value.join_target_column]);
                                            if (oTable.Value.select_string.Length > 0)
                                                strFilterColumn = string.Format("{0} AND {1}", strFilterColumn, oTable.Value.select_string);
                                            // Rows found through different target rows are all
                                            // appended, so the list can grow over j, and a row
                                            // appears twice when two target rows carry the same
                                            // join value.
                                            oRows = oTable.Value.table.DataTable.Select(strFilterColumn);
                                            if (oRows.Count() > 0)
                                            {
                                                //Get all the rows for the next table to process along with the value of the joined table
                                                dictOfRows[oTable.Key].AddRange(oRows.ToList());
                                                // The group size becomes the largest joined list
                                                // seen; joined lists of 3 and 1 rows give 3 output
                                                // rows for this feature.
                                                if (dictOfRows[oTable.Key].Count > nCountOfOccurenceGroup)
                                                    nCountOfOccurenceGroup = dictOfRows[oTable.Key].Count;
                                            }
                                            else
                                                continue;
                                        }
                                        else
                                            continue;
                                    }
                                }
                            }
                        }
                        int nCountOccurenceGroup = nCountOfOccurenceGroup - 1;
                        // One output row per group member; all rows of a feature share the primary
                        // values.
                        for (int j = 0; j <= nCountOccurenceGroup; j++)
                        {
                            //Add values to the table
                            newRow = dataTable.NewRow();

                            //The setting ofthe set shoud be followed in the row
                            for (int nSet = 0; nSet <= nCountSet; nSet++)
                            {
                                //Check if we have a column value from the tables
                                if (listOfSpreadsheetSet[nSet].table_alias.Length > 0 &&
                                    dictOfTables[listOfSpreadsheetSet[nSet].table_alias].table.DataTable.Columns.Contains(listOfSpreadsheetSet[nSet].column) && dictOfRows[listOfSpreadsheetSet[nSet].table_alias].Count > 0)
                                {
                                    // Chooses which row of a table feeds output row j: a one-row
                                    // list repeats its row on every output row, a list as long as
                                    // the group gives row j, and any other length falls back to
                                    // row 0. With a group of 3, a table with 3 rows gives rows 0,
                                    // 1, 2 while a table with 2 rows gives row 0 to all three.
                                    if (dictOfRows[listOfSpreadsheetSet[nSet].table_alias].Count == 1)
                                        nIndexOfOtherTable = 0;
                                    else if (dictOfRows[listOfSpreadsheetSet[nSet].table_alias].Count == nCountOfOccurenceGroup)
                                        nIndexOfOtherTable = j;
                                    else
                                        nIndexOfOtherTable = 0;
                                    // A DBNull source value leaves the cell unset, so it stays
                                    // DBNull in the output.
                                    if (dictOfRows[listOfSpreadsheetSet[nSet].table_alias][nIndexOfOtherTable][listOfSpreadsheetSet[nSet].column].GetType() != typeof(DBNull))
                                    {
                                        // Scaling applies only when both numerator and denominator
                                        // are positive: the text of the value is parsed as a
                                        // double, multiplied by the numerator and divided by the
                                        // denominator, so 2500 with numerator 1 and denominator
                                        // 1000 becomes 2.5. A value that does not parse leaves the
                                        // cell empty.
                                        if (listOfSpreadsheetSet[nSet].numerator > 0 && listOfSpreadsheetSet[nSet].denominator > 0)
                                        {
                                            dTempNumericValue = 0.0;
                                            if (Double.TryParse(dictOfRows[listOfSpreadsheetSet[nSet].table_alias][nIndexOfOtherTable][listOfSpreadsheetSet[nSet].column].ToString(), out dTempNumericValue))
                                            {
                                                dTempNumericValue *= listOfSpreadsheetSet[nSet].numerator;
                                                dTempNumericValue /= listOfSpreadsheetSet[nSet].denominator;
                                                newRow[listOfSpreadsheetSet[nSet].column_alias] = dTempNumericValue;
                                            }
                                        }
                                        else
                                            newRow[listOfSpreadsheetSet[nSet].column_alias] = dictOfRows[listOfSpreadsheetSet[nSet].table_alias][nIndexOfOtherTable][listOfSpreadsheetSet[nSet].column];
                                    }
                                }
                            }
                            // Added even when no set entry wrote to it, so every feature appears
                            // at least once in the result.
                            dataTable.Rows.Add(newRow);
                        }
                    }
                    return dataTable;
                }
            }
            catch (Exception ex)
            {
                unEdCommonMain.GlobalWriteError("unEdSpreadsheetTableXML:GetSpreadsheetReportDataTable", ex, "");
            }
            // Reached for a null or empty feature list or after a logged exception.
            return null;
        }

        /// <summary>
        /// Reads the definition file into the four ref outputs. The root element must have the
        /// expected report element name, otherwise a message box names the file and nothing is
        /// loaded. Sections are read in a fixed order: primary table, joined tables, column set
        /// with the report name, highlight rules, page setup. A missing file leaves every output
        /// untouched.
        /// </summary>
        private static void LoadSpreadsheetReportTableDefinition(string strFileName, ref string strReportName, ref Dictionary<string, unEdCommonMain.structSpreadsheetReportTables> dictOfTables, ref List<unEdCommonMain.structSpreadsheetReportSet> listOfSpreadsheetSet, ref List<unEdCommonMain.structSpreadsheetHighlightRules> listOfSpreadsheetHighlightRules)
        {
            try
            {
                if (File.Exists(strFileName))
                {
                    XmlDocument xmlDocument = new XmlDocument();
                    // Without a resolver the parser does not fetch external DTDs or entities
                    // referenced by the file.
                    xmlDocument.XmlResolver = null;
                    xmlDocument.Load(strFileName);
                    XmlNode oRoot = xmlDocument.DocumentElement;
                    if (!string.Equals(oRoot.Name, "obvebex4_spreadsheet_report"))
                    {
                        MessageBox.Show(string.Format(unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_file_not_contain_spreadsheet_report_definition"), strFileName, "\\n"),
                                        unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_error"),
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Error);
                    }
                    else
                    {
                        XmlNode childNode = oRoot.SelectSingleNode("primary_feature_table");
                        if (childNode != null)
                        {
                            // Built with true, unlike the joined entries built with false;
                            // GetPrimaryTable later finds this entry through is_primary.
                            unEdCommonMain.structSpreadsheetReportTables oTable = new unEdCommonMain.structSpreadsheetReportTables(true);
                            // If get_Table yields null for the name attribute, the method returns
                            // at once, so the dictionary stays empty and both callers stop.
                            oTable.table = unEdCommonMain.unEdService.get_Table(GetElementAttributeValue(childNode, "name"));
                            if (oTable.table != null)
                            {
                                string strTempTableAlias = GetElementAttributeValue(childNode, "table_alias");
                                // The alias defaults to the table name, so two entries for the
                                // same table need distinct table_alias values; a repeated alias
                                // makes Add throw and loading ends in the catch.
                                if (strTempTableAlias.Length < 1)
                                    strTempTableAlias = oTable.table.Name;
                                oTable.select_string = GetElementAttributeValue(childNode, "select");
                                //Get the order
                                string strTempOrder = GetElementAttributeValue(childNode, "order");
                                // The order is appended after a semicolon: select TYPE=1 with
                                // order NAME gives TYPE=1;NAME. The single-sheet overload passes
                                // this combined string as its query.
                                if (strTempOrder.Length > 0)
                                    oTable.select_string += ";" + strTempOrder;
                                dictOfTables.Add(strTempTableAlias, oTable);
                            }
                            else
                                return;
                        }
                        childNode = oRoot.SelectSingleNode("joined_feature_tables_list");
                        if (childNode != null && childNode.HasChildNodes)
                        {
                            XmlNodeList nodeChilds = childNode.SelectNodes("item");
                            int nChilds = nodeChilds.Count - 1;
                            for (int i = 0; i <= nChilds; i++)
                            {
                                unEdCommonMain.structSpreadsheetReportTables oTable = new unEdCommonMain.structSpreadsheetReportTables(false);
                                oTable.table = unEdCommonMain.unEdService.get_Table(GetElementAttributeValue(nodeChilds[i], "name"));
                                // An unknown joined table stops loading at that item: earlier
                                // tables stay in the dictionary, but the column set, highlight
                                // rules and page setup are never read, so the report has no
                                // columns.
                                if (oTable.table != null)
                                {
                                    string strTempTableAlias = GetElementAttributeValue(nodeChilds[i], "table_alias");
                                    if (strTempTableAlias.Length < 1)
                                        strTempTableAlias = oTable.table.Name;
                                    oTable.join_column = GetElementAttributeValue(nodeChilds[i], "join_column");
                                    oTable.join_target_table_alias = GetElementAttributeValue(nodeChilds[i], "join_target_table_alias");
                                    oTable.join_target_column = GetElementAttributeValue(nodeChilds[i], "join_target_column");
                                    // Joined entries take no order attribute; their select is only
                                    // ANDed onto the join filter when matching rows are picked.
                                    oTable.select_string = GetElementAttributeValue(nodeChilds[i], "select");

                                    dictOfTables.Add(strTempTableAlias, oTable);
                                }
                                else
                                    return;
                            }
                        }
                        //Pickup the table spreadsheet set
                        childNode = oRoot.SelectSingleNode("spreadsheet_set");
                        if (childNode != null && childNode.HasChildNodes)
                        {
                            // The report name is read only from a spreadsheet_set that has child
                            // nodes; without one the callers fall back to the localized default
                            // title.
                            strReportName = GetElementAttributeValue(childNode, "name");
                            GetFromElement_SpreadsheetReportSet(childNode, ref listOfSpreadsheetSet);
                        }
                        childNode = oRoot.SelectSingleNode("highlight_rules");
                        if (childNode != null && childNode.HasChildNodes)
                        {
                            GetFromElement_SpreadsheetHighlightRules(childNode, ref listOfSpreadsheetHighlightRules);
                        }
                        //Get the page settings
                        childNode = oRoot.SelectSingleNode("page_setup");
                        if (childNode != null && childNode.HasChildNodes)
                        {
                            // Page settings go straight into the shared dictionary, not into any
                            // of the ref outputs.
                            GetFromElement_SpreadsheetPageSetup(childNode);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                unEdCommonMain.GlobalWriteError("unEdSpreadsheetTableXML:LoadSpreadsheetReportTableDefinition", ex, "");
            }
        }

        /// <summary>
        /// Reads each item element of spreadsheet_set into one set entry, in document order, which
        /// becomes the column order of the report. numerator and denominator keep whatever the
        /// struct constructor set when they are missing or not integers.
        /// </summary>
        private static void GetFromElement_SpreadsheetReportSet(XmlNode root, ref List<unEdCommonMain.structSpreadsheetReportSet> listOfSpreadsheetSet)
        {
            try
            {
                XmlNodeList nodeChilds = root.SelectNodes("item");
                int nChilds = nodeChilds.Count - 1;
                int nTemp = 0;
                for (int i = 0; i <= nChilds; i++)
                {
                    unEdCommonMain.structSpreadsheetReportSet oSet = new unEdCommonMain.structSpreadsheetReportSet(0);
                    oSet.table_alias = GetElementAttributeValue(nodeChilds[i], "table_alias");
                    oSet.column = GetElementAttributeValue(nodeChilds[i], "column");
                    oSet.column_alias = GetElementAttributeValue(nodeChilds[i], "column_alias");
                    // A missing column_alias falls back to column, which is also the output column
                    // name.
                    if (oSet.column_alias.Length < 1)
                        oSet.column_alias = oSet.column;
                    oSet.caption = GetElementAttributeValue(nodeChilds[i], "caption");
                    if (int.TryParse(GetElementAttributeValue(nodeChilds[i], "numerator"), out nTemp))
                        oSet.numerator = nTemp;
                    if (int.TryParse(GetElementAttributeValue(nodeChilds[i], "denominator"), out nTemp))
                        oSet.denominator = nTemp;
                    oSet.format = GetElementAttributeValue(nodeChilds[i], "format");
                    // Turns every point into a comma when the UI culture uses a decimal comma, so
                    // 0.00 becomes 0,00; GetSpreadsheetReportDataTable checks for 0, and ,0 in
                    // that culture when it picks a float column.
                    if (oSet.format.Length > 0 && oSet.format.Contains(".") && System.Globalization.CultureInfo.CurrentUICulture.NumberFormat.NumberDecimalSeparator.Equals(","))
                        oSet.format = oSet.format.Replace(".", ",");
                    oSet.formula = GetElementAttributeValue(nodeChilds[i], "formula");
                    if (oSet.formula.Length > 0)
                    {
                        // Single quotes become double quotes, so formula text 'abc' becomes "abc".
                        if (oSet.formula.Contains("'"))
                            oSet.formula = oSet.formula.Replace('\'', '"');
                        // Entities that were escaped twice are left as literal "&gt;" after XML
                        // parsing, so they are decoded here. The rest of the text is taken as it
                        // is.
                        if (oSet.formula.Contains("&gt;"))
                            oSet.formula = oSet.formula.Replace("&gt;", ">");
                        if (oSet.formula.Contains("&lt;"))
                            oSet.formula = oSet.formula.Replace("&lt;", "<");
                    }
                    // bool.TryParse sets the field to false when parsing fails, so it is set back
                    // to true: a missing or unreadable visible attribute means the column is
                    // shown.
                    if (!bool.TryParse(GetElementAttributeValue(nodeChilds[i], "visible"), out oSet.visible))
                        oSet.visible = true;
                    listOfSpreadsheetSet.Add(oSet);
                }
            }
            catch (Exception ex)
            {
                unEdCommonMain.GlobalWriteError("unEdSpreadsheetTableXML:GetFromElement_SpreadsheetReportSet", ex, "");
            }
        }

        /// <summary>
        /// Turns every child node of highlight_rules into one rule, passing the node's name to the
        /// rule's constructor. The formula gets the same entity decoding as column formulas, but no
        /// quote replacement.
        /// </summary>
        private static void GetFromElement_SpreadsheetHighlightRules(XmlNode root, ref List<unEdCommonMain.structSpreadsheetHighlightRules> listOfSpreadsheetHighlightRules)
        {
            try
            {
                string strColValue = string.Empty;
                string[] arrColors = null;
                int nChilds = root.ChildNodes.Count - 1;
                for (int i = 0; i <= nChilds; i++)
                {
                    unEdCommonMain.structSpreadsheetHighlightRules oHighlightRule = new unEdCommonMain.structSpreadsheetHighlightRules(root.ChildNodes[i].Name);
                    oHighlightRule.formula = GetElementAttributeValue(root.ChildNodes[i], "formula");
                    if (oHighlightRule.formula.Length > 0)
                    {
                        if (oHighlightRule.formula.Contains("&gt;"))
                            oHighlightRule.formula = oHighlightRule.formula.Replace("&gt;", ">");
                        if (oHighlightRule.formula.Contains("&lt;"))
                            oHighlightRule.formula = oHighlightRule.formula.Replace("&lt;", "<");
                    }
                    // true_rgb must hold at least three semicolon-separated integers: 255;0;0
                    // gives opaque red, since alpha is always 255. A value that does not parse
                    // throws, and the catch ends the loop, so later rules are not added.
                    strColValue = GetElementAttributeValue(root.ChildNodes[i], "true_rgb");
                    arrColors = strColValue.Split(new char[] { ';' });
                    oHighlightRule.true_color = Color.FromArgb(255, int.Parse(arrColors[0]), int.Parse(arrColors[1]), int.Parse(arrColors[2]));
                    listOfSpreadsheetHighlightRules.Add(oHighlightRule);
                }
            }
            catch (Exception ex)
            {
                unEdCommonMain.GlobalWriteError("unEdSpreadsheetTableXML:GetFromElement_SpreadsheetHighlightRules", ex, "");
            }
        }

        /// <summary>
        /// Copies each child's value attribute into the shared unEdCommonMain.dictOfPageSetup, but
        /// only for element names already present as keys; other names are ignored. The values stay
        /// in that dictionary after the report is shown, so they remain in effect for anything that
        /// reads it later.
        /// </summary>
        private static void GetFromElement_SpreadsheetPageSetup(XmlNode root)
        {
            try
            {
                int nChilds = root.ChildNodes.Count - 1;
                for (int i = 0; i <= nChilds; i++)
                {
                    if (unEdCommonMain.dictOfPageSetup.ContainsKey(root.ChildNodes[i].Name))
                    {
                        unEdCommonMain.dictOfPageSetup[root.ChildNodes[i].Name] = GetElementAttributeValue(root.ChildNodes[i], "value");
                        // Literal &amp; text left in the value after XML parsing is turned back
                        // into a single ampersand.
                        if (unEdCommonMain.dictOfPageSetup[root.ChildNodes[i].Name].Contains("&amp;"))
                            unEdCommonMain.dictOfPageSetup[root.ChildNodes[i].Name] = unEdCommonMain.dictOfPageSetup[root.ChildNodes[i].Name].Replace("&amp;", "&");
                    }
                }
            }
            catch (Exception ex)
            {
                unEdCommonMain.GlobalWriteError("unEdSpreadsheetTableXML:GetFromElement_SpreadsheetPageSetup", ex, "");
            }
        }

        /// <summary>
        /// Returns the display name of a definition without loading its tables: the spreadsheet_set
        /// name attribute, or the file name with its extension, such as report1.xml, when that
        /// attribute is empty. Returns an empty string for a missing file, a different root element
        /// or a spreadsheet_set without children.
        /// </summary>
        internal static string GetJustNameOfSpreadsheetReportTableDefinition(string strFileName)
        {
            try
            {
                if (File.Exists(strFileName))
                {
                    XmlDocument xmlDocument = new XmlDocument();
                    xmlDocument.XmlResolver = null;
                    xmlDocument.Load(strFileName);
                    XmlNode oRoot = xmlDocument.DocumentElement;
                    if (string.Equals(oRoot.Name, "obvebex4_spreadsheet_report"))
                    {
                        XmlNode childNode = oRoot.SelectSingleNode("spreadsheet_set");
                        if (childNode != null && childNode.HasChildNodes)
                        {
                            string strRetValue = GetElementAttributeValue(childNode, "name");
                            if (strRetValue.Length < 1)
                                strRetValue = new FileInfo(strFileName).Name;
                            return strRetValue;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                unEdCommonMain.GlobalWriteError("unEdSpreadsheetTableXML:GetJustNameOfSpreadsheetReportTableDefinition", ex, "");
            }
            return string.Empty;
        }

        /// <summary>
        /// Returns the attribute's text, or an empty string when the node is null, has no
        /// attributes or lacks the named one, so callers can test .Length without a null check.
        /// </summary>
        private static string GetElementAttributeValue(XmlNode root, string strAttributeName)
        {
            try
            {
                if (root != null && root.Attributes.Count > 0)
                {
                    XmlNode childNode = root.Attributes.GetNamedItem(strAttributeName);
                    if (childNode != null)
                        return childNode.InnerText;
                    else
                    {
                        XmlAttribute xAttr = root.Attributes[strAttributeName];
                        if (xAttr != null)
                            return xAttr.Value;
                    }
                }
            }
            catch (Exception ex)
            {
                unEdCommonMain.GlobalWriteError("unEdSpreadsheetTableXML:GetElementAttributeValue", ex, "");
            }
            return string.Empty;
        }
    }
}
