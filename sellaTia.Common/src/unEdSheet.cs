/*
 * Shows tabular report data in a dockable panel built around a SpreadsheetGear workbook view, with
 * menu commands to save the workbook as an .xls file, open a print preview and edit page settings.
 * A caller first names the sheets with AddSheetsToTable and then fills each sheet by name with
 * FillTableByObjectValues. That method computes formula columns row by row, copies the DataTable
 * in, then adds highlighting, borders, captions, number formats and page setup. The handlers and
 * public methods take GetLock on the view before touching its workbook and release it afterwards.
 * Page settings come from the shared unEdCommonMain.dictOfPageSetup, which the page-setup command
 * rewrites and reapplies to every sheet.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using SpreadsheetGear;
using WeifenLuo.WinFormsUI.Docking;

namespace sellaTia.Common
{
    public class unEdSheet : DockContent
    {
        private IContainer components;
        /// <summary>
        /// Designer-created spreadsheet view that holds the report workbook; code here wraps its
        /// ActiveWorkbook access in GetLock and ReleaseLock.
        /// </summary>
        internal SpreadsheetGear.Windows.Forms.WorkbookView dataGrid;
        internal MenuStrip MenuStrip1;
        internal ToolStripMenuItem mnuExportToExcel;
        internal ToolStripMenuItem mnuPrint;
        internal ToolStripMenuItem mnuPageSetup;

        public unEdSheet()
        {
            this.InitializeComponent();
        }

        [System.Diagnostics.DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout: the grid is docked to fill and the menu strip is added after it, and
        /// WinForms docks later-added controls first, so the menu takes the top strip and the grid
        /// fills the rest. The grid's initial workbook state is read from the form's resources.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(unEdSheet));
            this.dataGrid = new SpreadsheetGear.Windows.Forms.WorkbookView();
            this.MenuStrip1 = new MenuStrip();
            this.mnuExportToExcel = new ToolStripMenuItem();
            this.mnuPrint = new ToolStripMenuItem();
            this.mnuPageSetup = new ToolStripMenuItem();
            this.MenuStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // dataGrid
            // 
            this.dataGrid.Dock = DockStyle.Fill;
            this.dataGrid.Location = new Point(0, 24);
            this.dataGrid.Name = "dataGrid";
            this.dataGrid.Size = new Size(704, 417);
            this.dataGrid.TabIndex = 1;
            this.dataGrid.WorkbookSetState = resources.GetString("dataGrid.WorkbookSetState");
            // 
            // MenuStrip1
            // 
            this.MenuStrip1.Items.AddRange(new ToolStripItem[] { this.mnuExportToExcel, this.mnuPrint, this.mnuPageSetup });
            this.MenuStrip1.Location = new Point(0, 0);
            this.MenuStrip1.Name = "MenuStrip1";
            this.MenuStrip1.Size = new Size(704, 24);
            this.MenuStrip1.TabIndex = 2;
            this.MenuStrip1.Text = "MenuStrip1";
            // 
            // mnuExportToExcel
            // 
            this.mnuExportToExcel.Name = "mnuExportToExcel";
            this.mnuExportToExcel.Size = new Size(120, 20);
            this.mnuExportToExcel.Text = "Export do MS Excel";
            this.mnuExportToExcel.Click += new EventHandler(this.mnuExportToExcel_Click);
            // 
            // mnuPrint
            // 
            this.mnuPrint.Name = "mnuPrint";
            this.mnuPrint.Size = new Size(39, 20);
            this.mnuPrint.Text = "Tisk";
            this.mnuPrint.Click += new EventHandler(this.mnuPrint_Click);
            // 
            // mnuPageSetup
            // 
            this.mnuPageSetup.Name = "mnuPageSetup";
            this.mnuPageSetup.Size = new Size(112, 20);
            this.mnuPageSetup.Text = "Nastavení stránky";
            this.mnuPageSetup.Click += new EventHandler(this.mnuPageSetup_Click);
            // 
            // unEdSheet
            // 
            this.ClientSize = new Size(704, 441);
            this.Controls.Add(this.dataGrid);
            this.Controls.Add(this.MenuStrip1);
            this.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, (byte)238);
            this.MainMenuStrip = this.MenuStrip1;
            this.Name = "unEdSheet";
            this.Load += new EventHandler(this.unEdSheet_Load);
            this.MenuStrip1.ResumeLayout(false);
            this.MenuStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private void unEdSheet_Load(object sender, EventArgs e)
        {
            Form f = this;
            // UpdateLanguageOfForm takes a Form by ref, and this cannot be passed by ref, so it is
            // copied into a local first.
            unEdCommonMain.UpdateLanguageOfForm(ref f);
        }

        private void mnuExportToExcel_Click(object sender, EventArgs e)
        {
            try
            {
                // An empty result skips the save, and the cursor is still reset in finally.
                string file_name = unEdCommonMain.ShowSaveFileDialogue(0, "obvebex4_report.xls");
                this.Cursor = Cursors.WaitCursor;
                if (file_name.Length > 0)
                {
                    // Any file already at the chosen path is deleted before SaveAs writes the new
                    // one.
                    if (System.IO.File.Exists(file_name)) System.IO.File.Delete(file_name);
                    this.dataGrid.GetLock();
                    try
                    {
                        // Excel8 is the Excel 97-2003 binary format, matching the .xls default
                        // name.
                        this.dataGrid.ActiveWorkbook.SaveAs(file_name, SpreadsheetGear.FileFormat.Excel8);
                    }
                    finally
                    {
                        this.dataGrid.ReleaseLock();
                    }
                }
            }
            catch (Exception ev)
            {
                unEdCommonMain.GlobalWriteError("unEdSheet:cmbOK_Click", ev);
            }
            finally
            {
                this.Cursor = Cursors.Default;
            }
        }

        private void mnuPrint_Click(object sender, EventArgs e)
        {
            try
            {
                this.dataGrid.GetLock();
                // The preview runs while the view is locked; finally releases the lock and resets
                // the cursor even if the preview throws.
                this.dataGrid.PrintPreview();
            }
            catch (Exception ev)
            {
                unEdCommonMain.GlobalWriteError("unEdSheet:cmdPrint_Click", ev);
            }
            finally
            {
                this.dataGrid.ReleaseLock();
                this.Cursor = Cursors.Default;
            }
        }

        private void mnuPageSetup_Click(object sender, EventArgs e)
        {
            try
            {
                unEdReportPageSetup frm = new unEdReportPageSetup();
                frm.PageSetup = unEdCommonMain.dictOfPageSetup;
                // Only OK stores the edited dictionary back. ApplyPageSetupToSheet reads
                // unEdCommonMain.dictOfPageSetup, so the new settings also apply to sheets filled
                // later, not just the ones reapplied here.
                if (frm.ShowDialog(unEdCommonMain.unEdService.GetMainForm()) == DialogResult.OK)
                {
                    unEdCommonMain.dictOfPageSetup = frm.PageSetup;
                    this.dataGrid.GetLock();
                    IWorksheet worksheet;
                    for (int i = 0, loopTo = this.dataGrid.ActiveWorkbook.Worksheets.Count; i < loopTo; i++)
                    {
                        worksheet = this.dataGrid.ActiveWorkbook.Worksheets[i];
                        // Each sheet's own name is passed as the left-header addition, the same as
                        // when FillTableByObjectValues first fills that sheet.
                        this.ApplyPageSetupToSheet(ref worksheet, this.dataGrid.ActiveWorkbook.Worksheets[i].Name);
                    }
                    this.dataGrid.ReleaseLock();
                }
                // The dialog is closed and disposed whether the user chose OK or not.
                frm.Close();
                frm.Dispose();
            }
            catch (Exception ev)
            {
                unEdCommonMain.GlobalWriteError("unEdSheet:cmdPageSetup_Click", ev);
            }
        }

        /// <summary>
        /// Gives the workbook's sheets the given names in order, reusing existing sheets by
        /// position and adding new ones once they run out; existing sheets beyond names.Length keep
        /// their names. Example: one existing sheet and names {"A","B","C"} renames sheet 0 to A
        /// and adds B and C.
        /// </summary>
        public void AddSheetsToTable(string[] names)
        {
            try
            {
                this.dataGrid.GetLock();
                IWorkbook wb = this.dataGrid.ActiveWorkbook;
                IWorksheets wss = wb.Worksheets;
                IWorksheet ws;
                for (int i = 0, loopTo = names.Length; i < loopTo; i++)
                {
                    if (wss.Count > i)
                    {
                        ws = wss[i];
                    }
                    else
                    {
                        ws = wss.Add();
                    }
                    ws.Name = names[i];
                }

                this.dataGrid.ActiveWorkbook = wb;
                // The last sheet of the workbook becomes active; this is the last name only when
                // no extra sheets were already present.
                this.dataGrid.ActiveWorksheet = wss[wss.Count - 1];
            }
            catch (Exception ev)
            {
                unEdCommonMain.GlobalWriteError("unEdSheet:FillTableByObjectValues", ev);
            }
            finally
            {
                this.dataGrid.ReleaseLock();
                // Update forces any pending repaint of the view once the lock is released.
                this.dataGrid.Update();
            }
        }

        /// <summary>
        /// Fills the sheet called name with table_of_values, captions in row 0 and data in rows 1
        /// to Rows.Count. listOfSpreadsheetSet is read by position, its i-th entry describing the
        /// table's i-th column, so it needs at least as many entries as the table has columns;
        /// otherwise an index exception stops the fill part way and is logged.
        /// </summary>
        internal void FillTableByObjectValues(string name, DataTable table_of_values, List<unEdCommonMain.structSpreadsheetReportSet> listOfSpreadsheetSet, List<unEdCommonMain.structSpreadsheetHighlightRules> listOfSpreadsheetHighlightRules)
        {
            try
            {
                this.dataGrid.GetLock();
                IWorksheet worksheet;
                worksheet = this.dataGrid.ActiveWorkbook.Worksheets[name];
                // With no sheet of that name, the active sheet is renamed and filled instead.
                if (worksheet is null)
                {
                    worksheet = this.dataGrid.ActiveWorksheet;
                    worksheet.Name = name;
                }

                // A computed column is an entry with an empty table_alias and a non-empty formula;
                // finding one is enough to run RecomputeFormulas once over all rows.
                bool bComputed = false;
                int cols = listOfSpreadsheetSet.Count;
                for (int i = 0, loopTo = cols - 1; i <= loopTo; i++)
                {
                    if (listOfSpreadsheetSet[i].table_alias.Length < 1 && listOfSpreadsheetSet[i].formula.Length > 0)
                    {
                        bComputed = true;
                        break;
                    }
                }

                cols = table_of_values.Columns.Count;
                for (int i = 0, loopTo1 = cols - 1; i <= loopTo1; i++)
                {
                    if (table_of_values.Columns[i].DataType == typeof(string))
                    {
                        // String-typed columns get the text number format "@" over the whole
                        // column before any values are copied in.
                        worksheet.Cells[0, i].EntireColumn.NumberFormat = "@";
                    }
                }

                if (bComputed)
                {
                    // Must run before CopyFromDataTable: the results are written into the
                    // DataTable rows, and only the copy below puts them on the sheet.
                    RecomputeFormulas(ref worksheet, ref table_of_values, listOfSpreadsheetSet);
                }
                // With SetDataFlags.None the column headers go to row 0 and data starts at row 1,
                // which is why the ranges and highlight rows below are offset by one.
                worksheet.Cells.CopyFromDataTable(table_of_values, SpreadsheetGear.Data.SetDataFlags.None);
                this.ApplyHighlightRulesSheet(ref worksheet, table_of_values, listOfSpreadsheetHighlightRules);
                cols = table_of_values.Columns.Count;
                // Covers header plus data: 3 rows and 4 columns give cells [0,0] to [3,3], that is
                // A1:D4.
                IRange range = worksheet.Cells[0, 0, table_of_values.Rows.Count, cols - 1];
                this.SetBordersToRange(ref range);
                range = worksheet.Cells[0, 0, 0, cols - 1];
                range.HorizontalAlignment = SpreadsheetGear.HAlign.Center;
                range.VerticalAlignment = SpreadsheetGear.VAlign.Center;
                range.WrapText = true;
                // Row 0 is overwritten with each column's Caption, centred and wrapped.
                var captions = new object[1, cols + 1];
                for (int i = 0, loopTo2 = cols - 1; i <= loopTo2; i++)
                    captions[0, i] = table_of_values.Columns[i].Caption;
                range.Value = captions;
                int rows = table_of_values.Rows.Count;
                for (int i = 0, loopTo3 = cols - 1; i <= loopTo3; i++)
                {
                    // Data rows of column i get the entry's format only when its column_alias
                    // names a non-string column of the table; string columns keep the "@" set
                    // earlier.
                    if ((table_of_values.Columns.Contains(listOfSpreadsheetSet[i].column_alias)) && table_of_values.Columns[listOfSpreadsheetSet[i].column_alias].DataType != typeof(string))
                    {
                        range = worksheet.Cells[1, i, rows, i];
                        range.NumberFormat = listOfSpreadsheetSet[i].format;
                    }
                }

                // The sheet name is appended to the configured left header.
                this.ApplyPageSetupToSheet(ref worksheet, name);

                // Columns are auto-fitted before the invisible ones are hidden.
                worksheet.UsedRange.Columns.AutoFit();
                for (int i = 0, loopTo4 = cols - 1; i <= loopTo4; i++)
                {
                    if (!listOfSpreadsheetSet[i].visible)
                    {
                        worksheet.Cells[0, i].Columns.Hidden = true;
                    }
                }
            }
            catch (Exception ev)
            {
                unEdCommonMain.GlobalWriteError("unEdSheet:FillTableByObjectValues", ev);
            }
            finally
            {
                this.dataGrid.ReleaseLock();
            }
        }

        /// <summary>
        /// For every row, evaluates each computed column's formula with that row's values
        /// substituted and stores the result under column_alias; a null or error-value result
        /// becomes DBNull. The worksheet serves only as the evaluation context. One try covers the
        /// whole loop, so an exception, such as a result the target column cannot hold, stops all
        /// remaining rows.
        /// </summary>
        private void RecomputeFormulas(ref IWorksheet w, ref DataTable table_of_values, List<unEdCommonMain.structSpreadsheetReportSet> listOfSpreadsheetSet)
        {
            try
            {
                // Names are taken in table order, so name j matches value j of each row in
                // ReplaceColumnNamesInFormulaByValues.
                var columns = new string[table_of_values.Columns.Count];
                for (int j = 0, loopTo = table_of_values.Columns.Count - 1; j <= loopTo; j++)
                    columns[j] = table_of_values.Columns[j].ColumnName;

                object result;
                DataRow dRow;
                string formula = string.Empty;
                int rows = table_of_values.Rows.Count;
                result = null;
                dRow = null;
                int cols = listOfSpreadsheetSet.Count;
                for (int i = 0, loopTo1 = rows - 1; i <= loopTo1; i++)
                {
                    dRow = table_of_values.Rows[i];
                    for (int j = 0, loopTo2 = cols - 1; j <= loopTo2; j++)
                    {
                        if (listOfSpreadsheetSet[j].table_alias.Length < 1 && listOfSpreadsheetSet[j].formula.Length > 0)
                        {
                            formula = this.ReplaceColumnNamesInFormulaByValues(listOfSpreadsheetSet[j].formula, columns, dRow, table_of_values.Columns);
                            result = w.EvaluateValue(formula);
                            if (result is null || result is SpreadsheetGear.ValueError)
                            {
                                dRow[listOfSpreadsheetSet[j].column_alias] = DBNull.Value;
                            }
                            else
                            {
                                dRow[listOfSpreadsheetSet[j].column_alias] = result;
                            }
                        }
                    }
                }
            }
            catch (Exception ev)
            {
                unEdCommonMain.GlobalWriteError("unEdSheet:RecomputeFormulas", ev);
            }
        }

        /// <summary>
        /// Replaces each [ColumnName] in formula with that row's value as formula text: strings
        /// become quoted literals with inner quotes doubled, other values use ToString, and DBNull
        /// becomes an empty string for string columns and the word null otherwise. Example: qty = 4
        /// and name = ab"c turn [qty]*2&amp;[name] into 4*2&amp;"ab""c". After an exception, the
        /// formula is returned as far as it had been replaced.
        /// </summary>
        private string ReplaceColumnNamesInFormulaByValues(string formula, string[] column_names, DataRow data_row, DataColumnCollection data_cols)
        {
            try
            {
                // A formula with no bracket skips the scan entirely.
                if (formula.Contains("[") && column_names.Length != 0)
                {
                    string val = string.Empty;
                    int cols = column_names.Length;
                    for (int i = 0, loopTo = cols - 1; i <= loopTo; i++)
                    {
                        if (formula.Contains(string.Format("[{0}]", column_names[i])))
                        {
                            if (data_row[i].GetType() != typeof(System.DBNull))
                            {
                                if (data_row[i].GetType() == typeof(string))
                                {
                                    val = "\"" + data_row[i].ToString().Replace("\"", "\"\"") + "\"";
                                }
                                else
                                {
                                    val = data_row[i].ToString();
                                }
                            }
                            else if (data_cols[column_names[i]].DataType == typeof(string))
                            {
                                val = string.Empty;
                            }
                            else
                            {
                                val = "null";
                            }

                            // Replace swaps every occurrence, so a column used twice in a formula
                            // is filled in at both places.
                            formula = formula.Replace(string.Format("[{0}]", column_names[i]), val);
                        }
                    }
                }
            }
            catch (Exception ev)
            {
                unEdCommonMain.GlobalWriteError("unEdSheet:ReplaceColumnNamesInFormulaByValues", ev);
            }

            return formula;
        }

        /// <summary>
        /// Each rule's formula is a DataTable.Select filter expression; every matching row gets the
        /// rule's true_color and a bold font in the column named by target_quantity. One try covers
        /// all rules, so an exception stops the remaining ones.
        /// </summary>
        private void ApplyHighlightRulesSheet(ref IWorksheet w, DataTable table_of_values, List<unEdCommonMain.structSpreadsheetHighlightRules> listOfSpreadsheetHighlightRules)
        {
            try
            {
                int rule_count = listOfSpreadsheetHighlightRules.Count;
                if (rule_count > 0)
                {
                    int row_index = 0, column_index = 0;
                    DataRow[] rows;
                    for (int i = 0, loopTo = rule_count - 1; i <= loopTo; i++)
                    {
                        rows = table_of_values.Select(listOfSpreadsheetHighlightRules[i].formula);
                        if (rows != null)
                        {
                            if (rows.Length != 0)
                            {
                                column_index = table_of_values.Columns.IndexOf(listOfSpreadsheetHighlightRules[i].target_quantity);
                                for (int j = 0, loopTo1 = rows.Length - 1; j <= loopTo1; j++)
                                {
                                    row_index = table_of_values.Rows.IndexOf(rows[j]);
                                    // Sheet row is table row index plus one because row 0 holds
                                    // the captions: table row 0 is painted on sheet row 1.
                                    w.Cells[row_index + 1, column_index].Font.Color = listOfSpreadsheetHighlightRules[i].true_color;
                                    w.Cells[row_index + 1, column_index].Font.Bold = true;
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ev)
            {
                unEdCommonMain.GlobalWriteError("unEdSheet:ApplyHighlightRulesSheet", ev);
            }
        }

        /// <summary>
        /// Removes inner grid lines and gives the range's four outer edges a medium-weight border.
        /// </summary>
        private void SetBordersToRange(ref IRange range)
        {
            try
            {
                range.Borders[BordersIndex.InsideVertical].LineStyle = LineStyle.None;
                range.Borders[BordersIndex.InsideHorizontal].LineStyle = LineStyle.None;
                range.Borders[BordersIndex.EdgeRight].Weight = BorderWeight.Medium;
                range.Borders[BordersIndex.EdgeLeft].Weight = BorderWeight.Medium;
                range.Borders[BordersIndex.EdgeTop].Weight = BorderWeight.Medium;
                range.Borders[BordersIndex.EdgeBottom].Weight = BorderWeight.Medium;
            }
            catch (Exception ev)
            {
                unEdCommonMain.GlobalWriteError("unEdSheet:SetBordersToRange", ev);
            }
        }

        /// <summary>
        /// Applies the shared page settings to one sheet: row 1 repeats as a print title, headers
        /// and footers come from unEdCommonMain.dictOfPageSetup, and a non-empty left_header_add
        /// follows the left header after a space. An exception, for example from a margin that
        /// int.Parse rejects, stops here and is logged, leaving earlier settings in place.
        /// </summary>
        private void ApplyPageSetupToSheet(ref IWorksheet w, string left_header_add = "")
        {
            try
            {
                IPageSetup ps = w.PageSetup;
                ps.PrintTitleRows = "$1:$1";
                ps.PrintTitleColumns = "";
                ps.PrintArea = "";
                ps.LeftHeader = unEdCommonMain.dictOfPageSetup["left_header"];
                if (left_header_add.Length > 0)
                {
                    ps.LeftHeader = ps.LeftHeader + " " + left_header_add;
                }

                ps.CenterHeader = unEdCommonMain.dictOfPageSetup["center_header"];
                ps.RightHeader = unEdCommonMain.dictOfPageSetup["right_header"];
                ps.LeftFooter = unEdCommonMain.dictOfPageSetup["left_footer"];
                ps.CenterFooter = unEdCommonMain.dictOfPageSetup["center_footer"];
                ps.RightFooter = unEdCommonMain.dictOfPageSetup["right_footer"];
                // Each margin value is multiplied by 72/25.4, the number of points in a
                // millimetre: a value of 10 gives about 28.35.
                double to_mm = 72.0d / 25.4d;
                ps.LeftMargin = to_mm * int.Parse(unEdCommonMain.StringToNumber(unEdCommonMain.dictOfPageSetup["left_margin"]));
                ps.RightMargin = to_mm * int.Parse(unEdCommonMain.StringToNumber(unEdCommonMain.dictOfPageSetup["right_margin"]));
                ps.TopMargin = to_mm * int.Parse(unEdCommonMain.StringToNumber(unEdCommonMain.dictOfPageSetup["top_margin"]));
                ps.BottomMargin = to_mm * int.Parse(unEdCommonMain.StringToNumber(unEdCommonMain.dictOfPageSetup["bottom_margin"]));
                ps.HeaderMargin = to_mm * int.Parse(unEdCommonMain.StringToNumber(unEdCommonMain.dictOfPageSetup["header_margin"]));
                ps.FooterMargin = to_mm * int.Parse(unEdCommonMain.StringToNumber(unEdCommonMain.dictOfPageSetup["footer_margin"]));
                ps.CenterHorizontally = true;
                ps.CenterVertically = false;
                ps.Orientation = PageOrientation.Landscape;
                ps.PaperSize = PaperSize.PaperA4;
                // One page across, up to 100 pages down, printed landscape on A4 and centred
                // horizontally.
                ps.FitToPagesWide = 1;
                ps.FitToPagesTall = 100;
            }
            catch (Exception ev)
            {
                unEdCommonMain.GlobalWriteError("unEdSheet:ApplyPageSetupToSheet", ev);
            }
        }
    }
}
