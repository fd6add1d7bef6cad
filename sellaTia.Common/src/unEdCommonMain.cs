/*
 * Shared static helpers that all work through one service instance. The instance is created by
 * reflection and then supplies tables, settings paths, language texts, dialog start folders and
 * the error log. Feature attributes are looked up through lists of alternative column names, with
 * NULL_VALUE standing for a missing number, and pipe levels and depths fall back from pipe columns
 * to the connected nodes. Relation curves and profile shapes are packed into well-known-binary
 * byte arrays, stored in DataRow cells of the c_data and c_profil_nazev tables and unpacked by the
 * mirror readers. Edge features are chained by their connections, and form texts are replaced by
 * walking the controls recursively.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using sellaTia.TypeLib;
using System.Windows.Forms;
using System.Xml;
using SpreadsheetGear;
using System.Runtime.InteropServices;
using System.Drawing;
using System.Globalization;
using System.ComponentModel;
using System.Linq.Expressions;
using System.Drawing.Printing;

namespace sellaTia.Common
{
    /// <summary>
    /// No member keeps per-instance state; unEdService and dictOfPageSetup are the only shared
    /// fields. Most methods catch every exception, pass it to GlobalWriteError and then return a
    /// neutral value such as 0.0, null, false, an empty string or NULL_VALUE. Callers therefore see
    /// a failure only through that value.
    /// </summary>
    internal static class unEdCommonMain
    {
        // HODNOTY DULEŽITÁ PRO PROJEKTÚ
        internal const int NULL_VALUE = -9999;

        // ROZHRANÍ
        internal static unEdServis unEdService = null;

        /// <summary>
        /// Finds the unEdServis type by name in the sellaTia assembly and creates it once. Every other
        /// helper here dereferences unEdService, so this must run first. A load failure is shown
        /// in a message box, because logging needs the service.
        /// </summary>
        public static void CreateInstanceOfUnEdService()
        {
            try
            {
                // The instance is created on the first call only; later calls keep the existing
                // one, so every helper shares a single service for the life of the process.
                if (unEdService == null)
                {
                    // ziskam referenci na aktivní knihovnu(assembly)
                    Assembly assembly = Assembly.Load("sellaTia");
                    if (assembly != null)
                    {
                        // The match is on the simple type name, so the first type called
                        // unEdServis in any namespace of the assembly is taken. The cast throws
                        // InvalidCastException if that type cannot be assigned to unEdServis, and
                        // the exception lands in the catch below.
                        Type[] types = assembly.GetTypes();
                        foreach (Type type in types)
                        {
                            if (string.Equals(type.Name, "unEdServis"))
                            {
                                unEdService = (unEdServis)Activator.CreateInstance(type);
                                break;
                            }
                        }
                        assembly = null;
                    }
                    else
                    {
                        //nová verze je jiný projekt
                        MessageBox.Show("unEd.unEdServis not available", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }
            }
            catch (System.Exception ex)
            {
                // When an instance already existed before the exception, no box is shown and the
                // error goes only to the service's log. With no instance, GlobalWriteError does
                // nothing, so the box is then the only report.
                if (unEdService == null)
                    MessageBox.Show(ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error);
                unEdCommonMain.GlobalWriteError("unEdObvebexMain:CreateInstanceOfUnEdService", ex, "");
            }
        }

        /// <summary>
        /// Reads unEdCommon.xml from the service's application data folder. Each child of the root
        /// element is one setting: its element name picks one of six static properties of
        /// unEdCalcTrench, and its value attribute holds the number. Unknown names, empty values
        /// and texts that do not parse are skipped. A missing file leaves every property as it was.
        /// unEdService must be set first.
        /// </summary>
        internal static void LoadApplicationSettings()
        {
            try
            {
                string fileName = Path.Combine(unEdService.GetDirectoryName_SpecialFolderApplicationData(), "unEdCommon.xml");
                if (File.Exists(fileName))
                {
                    // Create the XML Document
                    XmlDocument xml_document = new XmlDocument();
                    // Load the Xml file
                    xml_document.Load(fileName);

                    XmlNode xml_node = xml_document.DocumentElement;
                    double setting_value = 0.0;
                    // Loop through the XmlNodeList
                    int i = 0, iend = xml_node.ChildNodes.Count;
                    for (i = 0; i < iend; i++)
                    {
                        // A child without a value attribute, or a node with no attributes at all,
                        // throws here. The catch then ends the loop, so the settings after it keep
                        // their previous values.
                        if (xml_node.ChildNodes.Item(i).Attributes["value"].Value.Length > 0)
                        {
                            switch (xml_node.ChildNodes.Item(i).Name)
                            {
                                case "TrenchSupportWidth":
                                    {
                                        // The text goes through StringToNumber before both the
                                        // test and the conversion, so a file written with either
                                        // separator loads in any culture. Example: value "0.6"
                                        // under a culture with a comma separator becomes "0,6",
                                        // passes TryParse and sets 0.6. Value "abc" fails and
                                        // leaves the property unchanged.
                                        if (double.TryParse(unEdCommonMain.StringToNumber(xml_node.ChildNodes.Item(i).Attributes["value"].Value), out setting_value))
                                        {
                                            unEdCalcTrench.TrenchSupportWidth = Convert.ToDouble(unEdCommonMain.StringToNumber(xml_node.ChildNodes.Item(i).Attributes["value"].Value));
                                        }
                                        break;
                                    }
                                case "ManholeWallThickness":
                                    {
                                        if (double.TryParse(unEdCommonMain.StringToNumber(xml_node.ChildNodes.Item(i).Attributes["value"].Value), out setting_value))
                                        {
                                            unEdCalcTrench.ManholeWallThickness = Convert.ToDouble(unEdCommonMain.StringToNumber(xml_node.ChildNodes.Item(i).Attributes["value"].Value));
                                        }
                                        break;
                                    }
                                case "TrenchManholeWallsDistance":
                                    {
                                        if (double.TryParse(unEdCommonMain.StringToNumber(xml_node.ChildNodes.Item(i).Attributes["value"].Value), out setting_value))
                                        {
                                            unEdCalcTrench.TrenchManholeWallsDistance = Convert.ToDouble(unEdCommonMain.StringToNumber(xml_node.ChildNodes.Item(i).Attributes["value"].Value));
                                        }
                                        break;
                                    }
                                case "ManholeBedThickness":
                                    {
                                        if (double.TryParse(unEdCommonMain.StringToNumber(xml_node.ChildNodes.Item(i).Attributes["value"].Value), out setting_value))
                                        {
                                            unEdCalcTrench.ManholeBedThickness = Convert.ToDouble(unEdCommonMain.StringToNumber(xml_node.ChildNodes.Item(i).Attributes["value"].Value));
                                        }
                                        break;
                                    }
                                case "ManholeTrenchFoundationConcrete":
                                    {
                                        if (double.TryParse(unEdCommonMain.StringToNumber(xml_node.ChildNodes.Item(i).Attributes["value"].Value), out setting_value))
                                        {
                                            unEdCalcTrench.ManholeTrenchFoundationConcrete = Convert.ToDouble(unEdCommonMain.StringToNumber(xml_node.ChildNodes.Item(i).Attributes["value"].Value));
                                        }
                                        break;
                                    }
                                case "ManholeTrenchBedding":
                                    {
                                        if (double.TryParse(unEdCommonMain.StringToNumber(xml_node.ChildNodes.Item(i).Attributes["value"].Value), out setting_value))
                                        {
                                            unEdCalcTrench.ManholeTrenchBedding = Convert.ToDouble(unEdCommonMain.StringToNumber(xml_node.ChildNodes.Item(i).Attributes["value"].Value));
                                        }
                                        break;
                                    }
                            }
                        }
                    }          
                }
            }
            catch (System.Exception ex)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:LoadApplicationSettings", ex, "");
            }
        }

        /// <summary>
        /// Turns a value into text with "." as the decimal separator. The value's ToString result
        /// is tested with double.TryParse in the current culture, and the culture's separator is
        /// replaced only if it parses. Example under a comma culture: 1.5 gives "1,5" and then
        /// "1.5". Non-numeric text comes back unchanged. A null argument throws inside the try, is
        /// logged and yields an empty string.
        /// </summary>
        internal static string GetSQLFormOfNumber(object obj)
        {
            string str = string.Empty;
            try
            {
                str = obj.ToString();
                double number = 0.0;
                if (double.TryParse(str, out number))
                {
                    string decimal_separator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
                    // Where the culture's separator already is ".", the text passes through
                    // unchanged.
                    if (str.Contains(decimal_separator))
                    {
                        str = str.Replace(decimal_separator, ".");
                    }
                }
            }
            catch (System.Exception ex)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:GetSQLFormOfNumber", ex, "");
            }
            return str;
        }

        /// <summary>
        /// Tries the text as a number in the current culture, without thousands separators (so "0,5"
        /// under en-US is not 5). On failure it replaces ".", "," and then "#" in turn with the
        /// current separator, stopping at the first form that parses. Example: "2.5" under a comma
        /// culture becomes "2,5". Text that never parses is returned after all three replacements.
        /// </summary>
        internal static string StringToNumber(string strText)
        {
            string CurrentSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
            string[] NumberSeparators = { ".", ",", "#" };
            double number = 0.0;
            if (!double.TryParse(strText, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.CurrentCulture, out number))
            {
                int i = 0, iend = NumberSeparators.Length;
                for (i = 0; i < iend; i++)
                {
                    // Each replacement works on the output of the one before. Example under a
                    // comma culture: "2.5" parses after the first pass and returns "2,5". "1.2.3"
                    // becomes "1,2,3", still fails, and is returned in that form.
                    strText = strText.Replace(NumberSeparators[i], CurrentSeparator);
                    if (double.TryParse(strText, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.CurrentCulture, out number))
                    {
                        break;
                    }
                }
            }
            return strText;
        }

        /// <summary>
        /// Forwards an error to the service's log under the fixed module tag unEd.Common; without a
        /// service the report is dropped silently. The consistency warnings further down pass a
        /// null exception and put their message in AddInfo, so ex can be null.
        /// </summary>
        internal static void GlobalWriteError(string ProcedureName, Exception ex, string AddInfo = "")
        {
            if (unEdService != null)
            {
                unEdService.ReportError("unEd.Common", ProcedureName, ex, AddInfo);
            }
        }

        /// <summary>
        /// Doubles each single quote so a name can sit inside a quoted literal of a
        /// DataTable.Select filter. Example: it's becomes it''s, which the filter reads back as
        /// it's. Null passes through, and string.Format then renders it as nothing between the
        /// quotes.
        /// </summary>
        private static string GetFilterTextValue(string value)
        {
            if (value == null) { return value; }
            return value.Replace("'", "''");
        }

        /// <summary>
        /// Plane Euclidean distance from X and Y only. Example: (0,0) to (3,4) gives sqrt(9 + 16) =
        /// 5. A null point throws, is logged and gives 0.0.
        /// </summary>
        internal static double PointToPointDistance(unEdPoint p1, unEdPoint p2)
        {
            try
            {
                return Math.Sqrt( Math.Pow((p1.X - p2.X), 2.0) + Math.Pow((p1.Y - p2.Y), 2.0) );
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:PointToPointDistance", exception, "");
            }
            return 0.0;
        }

        /// <summary>
        /// Measures the whole polyline by passing the first and last indexes to the ranged
        /// overload. A null list gives 0.0, and so does a list with fewer than two points, through
        /// the overload's guard.
        /// </summary>
        internal static double LengthOfPolyline(List<unEdPoint> ListOfPoints)
        {
            try
            {
                if (ListOfPoints != null)
                {
                    return unEdCommonMain.LengthOfPolyline(ListOfPoints, 0, (ListOfPoints.Count - 1));
                }
            }
            catch (Exception ex)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:LengthOfPolyline", ex, "");
            }
            return 0.0;
        }

        /// <summary>
        /// Sums the segment lengths from vertex start_index to vertex end_index, both included. It
        /// needs 0 &lt;= start_index &lt; end_index &lt; Count; any other range returns 0.0, the
        /// same as a polyline of zero length. Example: points (0,0), (3,4), (3,10) with range 0..2
        /// give 5 + 6 = 11.
        /// </summary>
        internal static double LengthOfPolyline(List<unEdPoint> ListOfPoints, int start_index, int end_index)
        {
            try
            {
                if ((ListOfPoints != null) && (ListOfPoints.Count > 1) && (start_index < end_index) && ((start_index > -1) && (end_index < ListOfPoints.Count)))
                {
                    double distance = 0.0;
                    double sum_Distance = 0.0;
                    for (int index = start_index; index < end_index; index++)
                    {
                        // PointToPointDistance logs its own errors and returns 0.0, so a bad
                        // vertex shortens the total instead of stopping the sum.
                        distance = unEdCommonMain.PointToPointDistance(ListOfPoints[index], ListOfPoints[index + 1]);
                        sum_Distance += distance;
                    }
                    return sum_Distance;
                }
            }
            catch (Exception ex)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:LengthOfPolyline", ex, "");
            }
            return 0.0;
        }

        /// <summary>
        /// Evaluates the straight line through (x1,y1) and (x2,y2) at dx, extrapolating when dx
        /// lies outside x1..x2. Example: (0,2) and (10,4) at dx = 5 give 0.2 * 5 + 2 = 3. When x1
        /// equals x2 the slope is undefined, and the mean of y1 and y2 is returned instead.
        /// </summary>
        internal static double LinearInterpolation(double x1, double y1, double x2, double y2, double dx)
        {
            if ((x2 - x1) != 0.0)
            {
                return ((((y2 - y1) / (x2 - x1)) * (dx - x1)) + y1);
            }
            return ((y1 + y2) / 2.0);
        }


        /// <summary>
        /// Puts the selected cells on the clipboard as text, with columns separated by tabs in the
        /// grid's default clipboard format. With nothing to copy, GetClipboardContent returns null
        /// and the clipboard is left alone. There is no catch here, so clipboard exceptions reach
        /// the caller.
        /// </summary>
        internal static void DataGridViewCopyData(DataGridView DataGrid)
        {
            DataObject content = DataGrid.GetClipboardContent();
            if (content == null) { return; }
            Clipboard.SetText(content.GetText());
        }

        /// <summary>
        /// Pastes clipboard text into the grid: one text line per grid row and tab-separated fields
        /// per column. Pasting starts at the topmost row and leftmost column among the selected
        /// cells. Read-only cells and cells past the last column are skipped, as are lines past the
        /// last row unless rows may be added. Any exception stops the paste and is logged, and
        /// cells already written stay changed.
        /// </summary>
        internal static void DataGridViewPasteData(ref DataGridView DataGrid, bool boolAddRowsIfNeeded = false)
        {
            try
            {
                //https://social.technet.microsoft.com/Forums/windows/en-US/f1dc9f44-c24d-41d9-92f4-6e857b19083d/paste-clipboard-data-into-datagridviewtable?forum=aspvbugs
                string[] pasteData = Clipboard.GetText().Split(Environment.NewLine.ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                // The text was split on CR and LF as separate characters with empty entries
                // removed. CRLF therefore yields no blank rows, but blank lines inside the text
                // vanish too and later rows move up. An empty clipboard stops here.
                if (pasteData.Length < 1) { return; }
                // A trailing line of only spaces or tabs is dropped, so a copy ending in
                // whitespace does not write an extra row.
                if (pasteData[pasteData.Length - 1].Trim().Length < 1)
                {
                    List<string> ListOfStrings = pasteData.ToList();
                    ListOfStrings.RemoveAt(ListOfStrings.Count - 1);
                    pasteData = ListOfStrings.ToArray();
                }
                if (pasteData.Length < 1) { return; }

                // With no cell selected, Min throws InvalidOperationException; the catch logs it
                // and nothing is pasted.
                int startRow = (from data in DataGrid.SelectedCells.Cast<DataGridViewCell>().ToList<DataGridViewCell>()
                                select data.RowIndex).ToList<int>().Min();
                int startCol = (from data in DataGrid.SelectedCells.Cast<DataGridViewCell>().ToList<DataGridViewCell>()
                                select data.ColumnIndex).ToList<int>().Min();

                DataGridViewCell pasteCell = null;

                // RowCount here is the number of grid rows from the start row down. Example: 10
                // rows, start row 8 and 5 text lines give 2 < 5. With boolAddRowsIfNeeded the grid
                // grows by 3 to 13 rows; without it only two lines are pasted.
                int RowCount = DataGrid.RowCount - startRow;
                int PasteDataRowCount = pasteData.Length;
                if ((RowCount < PasteDataRowCount) && (boolAddRowsIfNeeded))
                {
                    DataGrid.RowCount = DataGrid.RowCount + (PasteDataRowCount - RowCount);
                }

                foreach (string row in pasteData)
                {
                    // startRow advances only for lines that are written, so it points at the next
                    // grid row to fill.
                    if ((startRow < DataGrid.RowCount) && (row.Length > 0))
                    {
                        string[] columns = row.Split('\t');
                        int i = 0, iend = columns.Length;
                        for (i = 0; i < iend; i++)
                        {
                            if (startCol + i < DataGrid.ColumnCount)
                            {
                                pasteCell = DataGrid[startCol + i, startRow];
                                if (!pasteCell.ReadOnly)
                                {
                                    // A cell is assigned only when its current value, as text,
                                    // differs from the pasted field, so unchanged cells are left
                                    // untouched.
                                    if ((pasteCell.Value == null) || (!string.Equals(pasteCell.Value.ToString(), columns[i])))
                                    {
                                        // The field is converted to the cell's value type in the
                                        // current culture. A field that does not convert, such as
                                        // letters pasted into a numeric column, throws and ends
                                        // the whole paste.
                                        pasteCell.Value = Convert.ChangeType(columns[i], pasteCell.ValueType);
                                    }
                                }
                            }
                        }
                        startRow++;
                    }
                }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdObvebexMain:DataGridViewPasteData", exception, "");
            }
        }

        /// <summary>
        /// The byte writers below share one rule: the value goes at position, and position moves
        /// past it. On failure the error is logged and position stays where it was, so the next
        /// write lands at the same offset.
        /// </summary>
        private static void SetByteToByteArray(byte value, ref int position, ref Byte[] byte_array)
        {
            try
            {
                byte_array[position] = value;
                position = position + 1;
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdObvebexMain:SetByteToByteArray", exception, "");
            }
        }

        /// <summary>
        /// Marshals the int through a four-byte unmanaged buffer so the bytes come out in the
        /// machine's native order, then copies them into byte_array at position. The buffer is
        /// freed in finally even when the copy fails, for example when fewer than four bytes
        /// remain.
        /// </summary>
        private static void SetIntegerToByteArray(int value, ref int position, ref Byte[] byte_array)
        {
            IntPtr ptr = Marshal.AllocHGlobal(sizeof(int));
            try
            {
                Marshal.StructureToPtr(value, ptr, false);
                Marshal.Copy(ptr, byte_array, position, sizeof(int));
                position += sizeof(int);
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdObvebexMain:SetIntegerToByteArray", exception, "");
            }
            finally
            {
                Marshal.FreeHGlobal(ptr);
            }
        }

        /// <summary>
        /// Works like the int writer with an eight-byte buffer for the double, again in native byte
        /// order.
        /// </summary>
        private static void SetDoubleToByteArray(double value, ref int position, ref Byte[] byte_array)
        {
            IntPtr ptr = Marshal.AllocHGlobal(sizeof(double));
            try
            {
                Marshal.StructureToPtr(value, ptr, false);
                Marshal.Copy(ptr, byte_array, position, sizeof(double));
                position += sizeof(double);
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdObvebexMain:SetDoubleToByteArray", exception, "");
            }
            finally
            {
                Marshal.FreeHGlobal(ptr);
            }
        }

        /// <summary>
        /// A point is X then Y, sixteen bytes.
        /// </summary>
        private static void SetPointToByteArray(double x, double y, ref int position, ref Byte[] byte_array)
        {
            try
            {
                unEdCommonMain.SetDoubleToByteArray(x, ref position, ref byte_array);
                unEdCommonMain.SetDoubleToByteArray(y, ref position, ref byte_array);
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdObvebexMain:SetPointToByteArray", exception, "");
            }
        }

        /// <summary>
        /// Writes a four-byte vertex count taken from x.Length, then that many X,Y pairs; y needs
        /// at least as many entries as x. Example: three vertices take 4 + 3 * 16 = 52 bytes.
        /// </summary>
        private static void SetLinearRingToByteArray(double[] x, double[] y, ref int position, ref Byte[] byte_array)
        {
            try
            {
                int length = x.Length;
                unEdCommonMain.SetIntegerToByteArray(length, ref position, ref byte_array);
                for (int i = 0; i < length; i++)
                {
                    unEdCommonMain.SetPointToByteArray(x[i], y[i], ref position, ref byte_array);
                }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdObvebexMain:SetLinearRingToByteArray", exception, "");
            }
        }

        /// <summary>
        /// Writes a point record: the byte 1, which in well-known binary marks little-endian order,
        /// then the type code, X and Y, 21 bytes in all. The values themselves come out in native
        /// order, which agrees with that flag on little-endian machines.
        /// </summary>
        private static void SetWKBPointToByteArray(double x, double y, ref int position, ref Byte[] byte_array)
        {
            try
            {
                unEdCommonMain.SetByteToByteArray(1, ref position, ref byte_array);
                unEdCommonMain.SetIntegerToByteArray((int)enumWKBGeometry.WKBPoint, ref position, ref byte_array);
                unEdCommonMain.SetDoubleToByteArray(x, ref position, ref byte_array);
                unEdCommonMain.SetDoubleToByteArray(y, ref position, ref byte_array);
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdObvebexMain:SetWKBPointToByteArray", exception, "");
            }
        }

        public static void SetWKBLineStringToByteArray(double[] x, double[] y, ref int position, ref Byte[] byte_array, bool boolRedimArray = true)
        {
            try
            {
                if (boolRedimArray)
                {
                    // Size = 1 order byte + 4 type bytes + 4 count bytes + 16 per vertex. Example:
                    // three vertices give 9 + 48 = 57 bytes. With boolRedimArray false, the
                    // caller's array must already have that much room from position.
                    int length_of_byte_array = 1 + 4 + 4 + x.Length * 8 * 2;
                    byte_array = new Byte[length_of_byte_array];
                }
                unEdCommonMain.SetByteToByteArray(1, ref position, ref byte_array);
                unEdCommonMain.SetIntegerToByteArray((int)enumWKBGeometry.WKBLineString, ref position, ref byte_array);
                unEdCommonMain.SetLinearRingToByteArray(x, y, ref position, ref byte_array);
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdObvebexMain:SetWKBLineStringToByteArray", exception, "");
            }
        }

        /// <summary>
        /// A polygon record holds exactly one ring, so its size adds a four-byte ring count to the
        /// line string size. Example: five vertices give 13 + 80 = 93 bytes.
        /// </summary>
        private static void SetWKBPolygonToByteArray(double[] x, double[] y, ref int position, ref Byte[] byte_array, bool boolRedimArray = true)
        {
            try
            {
                if (boolRedimArray)
                {
                    int length_of_byte_array = 1 + 4 + 4 + 4 + x.Length * 8 * 2;
                    byte_array = new Byte[length_of_byte_array];
                }
                unEdCommonMain.SetByteToByteArray(1, ref position, ref byte_array);
                unEdCommonMain.SetIntegerToByteArray((int)enumWKBGeometry.WKBPolygon, ref position, ref byte_array);
                // The ring count is always written as 1, and only the single ring given by x and y
                // is stored.
                unEdCommonMain.SetIntegerToByteArray(1, ref position, ref byte_array);
                unEdCommonMain.SetLinearRingToByteArray(x, y, ref position, ref byte_array);
            }
            catch(Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdObvebexMain:SetWKBPolygonToByteArray", exception, "");
            }
        }

        /// <summary>
        /// The readers mirror the writers: they read at position and move past the bytes read. An
        /// out-of-range read is logged and returns 0 without moving position.
        /// </summary>
        private static byte GetByteFromByteArray(ref int position, Byte[] byte_array)
        {
            byte number = 0;
            try
            {
                number = byte_array[position];
                position = position + 1;
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdObvebexMain:GetByteFromByteArray", exception, "");
            }
            return number;
        }

        /// <summary>
        /// Copies four bytes into unmanaged memory and reads them back as an int in native order,
        /// the inverse of SetIntegerToByteArray.
        /// </summary>
        private static int GetIntegerFromByteArray(ref int position, Byte[] byte_array)
        {
            IntPtr ptr = Marshal.AllocHGlobal(sizeof(int));
            int number = 0;
            try
            {
                Marshal.Copy(byte_array, position, ptr, sizeof(int));
                position = position + sizeof(int);
                number = (int)Marshal.PtrToStructure(ptr, typeof(int));
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdObvebexMain:GetIntegerFromByteArray", exception, "");
            }
            finally
            {
                Marshal.FreeHGlobal(ptr);
            }
            return number;
        }

        private static double GetDoubleFromByteArray(ref int position, Byte[] byte_array)
        {
            IntPtr ptr = Marshal.AllocHGlobal(sizeof(Double));
            double number = 0;
            try
            {
                Marshal.Copy(byte_array, position, ptr, sizeof(Double));
                position = position + sizeof(Double);
                number = (double)Marshal.PtrToStructure(ptr, typeof(Double));
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdObvebexMain:GetDoubleFromByteArray", exception, "");
            }
            finally
            {
                Marshal.FreeHGlobal(ptr);
            }
            return number;
        }

        private static void GetPointFromByteArray(ref double x, ref double y, ref int position, Byte[] byte_array)
        {
            try
            {
                x = unEdCommonMain.GetDoubleFromByteArray(ref position, byte_array);
                y = unEdCommonMain.GetDoubleFromByteArray(ref position, byte_array);
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdObvebexMain:GetPointFromByteArray", exception, "");
            }
        }

        /// <summary>
        /// Reads the vertex count and then that many X,Y pairs into fresh arrays, replacing
        /// whatever arrays the caller passed in. The count is returned so callers can test for an
        /// empty ring.
        /// </summary>
        private static int GetLinearRingFromByteArray(ref double[] x, ref double[] y, ref int position, Byte[] byte_array)
        {
            int length = 0;
            try
            {
                length = unEdCommonMain.GetIntegerFromByteArray(ref position, byte_array);
                x = new double[length];
                y = new double[length];
                for (int i = 0; i < length; i++)
                {
                    unEdCommonMain.GetPointFromByteArray(ref x[i], ref y[i], ref position, byte_array);
                }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdObvebexMain:GetLinearRingFromByteArray", exception, "");
            }
            return length;
        }

        /// <summary>
        /// Decodes a record written by the writers above, always starting at offset 0. The order
        /// byte is read and ignored, so the bytes are taken in native order. A point gives
        /// one-element arrays, a line string gives its vertices, and a polygon gives its first
        /// ring. Any other type code is returned with x and y untouched. A failure midway returns
        /// the type already read.
        /// </summary>
        internal static enumWKBGeometry GetWKBObjectFromByteArray(ref double[] x, ref double[] y, Byte[] byte_array)
        {
            enumWKBGeometry WKBType = enumWKBGeometry.WKBNotSet;
            try
            {
                int length;
                int position = 0;

                unEdCommonMain.GetByteFromByteArray(ref position, byte_array);
                WKBType = (enumWKBGeometry)unEdCommonMain.GetIntegerFromByteArray(ref position, byte_array);

                switch (WKBType)
                {
                    case enumWKBGeometry.WKBPoint:
                        length = 1;
                        x = new double[1];
                        y = new double[1];
                        unEdCommonMain.GetPointFromByteArray(ref x[0], ref y[0], ref position, byte_array);
                        break;
                    case enumWKBGeometry.WKBLineString:
                        length = unEdCommonMain.GetLinearRingFromByteArray(ref x, ref y, ref position, byte_array);
                        break;
                    case enumWKBGeometry.WKBPolygon:
                        // The ring count is skipped; only the first ring is read, whatever count
                        // is stored.
                        unEdCommonMain.GetIntegerFromByteArray(ref position, byte_array);
                        length = unEdCommonMain.GetLinearRingFromByteArray(ref x, ref y, ref position, byte_array);
                        if (length > 0)
                        {
                            // An open ring is closed by appending a copy of its first vertex.
                            // Example: (0,0), (1,0), (1,1) becomes four vertices ending again at
                            // (0,0). A ring that already ends on its start is left as read.
                            if ((x[0] != x[length - 1]) || (y[0] != y[length - 1]))
                            {
                                length++;
                                Array.Resize(ref x, length);
                                Array.Resize(ref y, length);
                                x[length - 1] = x[0];
                                y[length - 1] = y[0];
                            }
                        }
                        break;
                }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdObvebexMain:GetWKBObjectFromByteArray", exception, "");
            }
            return WKBType;
        }

        /// <summary>
        /// The attribute getters share one lookup: column names are tried in order, and the first
        /// one that exists in the row's table and is not DBNull is converted and returned. Example
        /// with dno, invert, bottom: no dno column and invert = 2.5 give 2.5 even if bottom is also
        /// set. When nothing matches, NULL_VALUE is returned. A value that fails to convert throws,
        /// is logged and also returns NULL_VALUE without trying the later names.
        /// </summary>
        private static int GetFeatureAttribute_Int32(IFeature feature, string[] column_names)
        {
            try
            {
                int i = 0, iend = column_names.Length;
                for (i = 0; i < iend; i++)
                {
                    if ((feature.DataRow.Table.Columns.Contains(column_names[i])) && (feature.DataRow[column_names[i]].GetType() != typeof(DBNull)))
                    {
                        return Convert.ToInt32(feature.DataRow[column_names[i]]);
                    }
                }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:GetFeatureAttribute_Int32", exception, "");
            }
            return unEdCommonMain.NULL_VALUE;
        }

        /// <summary>
        /// Same lookup as the Int32 getter, converting to Int64.
        /// </summary>
        private static Int64 GetFeatureAttribute_Int64(IFeature feature, string[] column_names)
        {
            try
            {
                int i = 0, iend = column_names.Length;
                for (i = 0; i < iend; i++)
                {
                    if ((feature.DataRow.Table.Columns.Contains(column_names[i])) && (feature.DataRow[column_names[i]].GetType() != typeof(DBNull)))
                    {
                        return Convert.ToInt64(feature.DataRow[column_names[i]]);
                    }
                }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:GetFeatureAttribute_Int64", exception, "");
            }
            return unEdCommonMain.NULL_VALUE;
        }

        /// <summary>
        /// Same lookup, converting to float; NULL_VALUE comes back as -9999f.
        /// </summary>
        private static float GetFeatureAttribute_Float(IFeature feature, string[] column_names)
        {
            try
            {
                int i = 0, iend = column_names.Length;
                for (i = 0; i < iend; i++)
                {
                    if ((feature.DataRow.Table.Columns.Contains(column_names[i])) && (feature.DataRow[column_names[i]].GetType() != typeof(DBNull)))
                    {
                        return Convert.ToSingle(feature.DataRow[column_names[i]]);
                    }
                }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:GetFeatureAttribute_Float", exception, "");
            }
            return unEdCommonMain.NULL_VALUE;
        }

        /// <summary>
        /// Same lookup, converting to double.
        /// </summary>
        private static double GetFeatureAttribute_Double(IFeature feature, string[] column_names)
        {
            try
            {
                int i = 0, iend = column_names.Length;
                for (i = 0; i < iend; i++)
                {
                    if ((feature.DataRow.Table.Columns.Contains(column_names[i])) && (feature.DataRow[column_names[i]].GetType() != typeof(DBNull)))
                    {
                        return Convert.ToDouble(feature.DataRow[column_names[i]]);
                    }
                }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:GetFeatureAttribute_Double", exception, "");
            }
            return unEdCommonMain.NULL_VALUE;
        }

        /// <summary>
        /// Same lookup, converting to text; here a missing value is an empty string rather than
        /// NULL_VALUE.
        /// </summary>
        private static string GetFeatureAttribute_String(IFeature feature, string[] column_names)
        {
            try
            {
                int i = 0, iend = column_names.Length;
                for (i = 0; i < iend; i++)
                {
                    if ((feature.DataRow.Table.Columns.Contains(column_names[i])) && (feature.DataRow[column_names[i]].GetType() != typeof(DBNull)))
                    {
                        return Convert.ToString(feature.DataRow[column_names[i]]);
                    }
                }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:GetFeatureAttribute_String", exception, "");
            }
            return string.Empty;
        }


        #region Node functions
        internal static double GetNodeInvertLevel(IFeature uzel)
        {
            // Column names are tried in this order, so a node carrying several of them reports the
            // first one that is filled.
            string[] column_names = { "dno", "invert", "bottom" };
            return unEdCommonMain.GetFeatureAttribute_Double(uzel, column_names);
        }

        internal static double GetNodeTerrainLevel(IFeature uzel)
        {
            string[] column_names = { "teren", "terrain", "top" };
            return unEdCommonMain.GetFeatureAttribute_Double(uzel, column_names);
        }

        /// <summary>
        /// Depth is terrain level minus invert level, returned as float. Example: terrain 250.40
        /// and invert 247.90 give 2.50. When either level is missing, the result is NULL_VALUE.
        /// </summary>
        internal static float GetNodeDepth(IFeature uzel)
        {
            double TerrainLevel = unEdCommonMain.GetNodeTerrainLevel(uzel);
            double InvertLevel = unEdCommonMain.GetNodeInvertLevel(uzel);
            if ((TerrainLevel != unEdCommonMain.NULL_VALUE) && (InvertLevel != unEdCommonMain.NULL_VALUE))
            {
                return Convert.ToSingle(TerrainLevel - InvertLevel);
            }
            return unEdCommonMain.NULL_VALUE;
        }

        internal static float GetNodeLength(IFeature uzel)
        {
            string[] column_names = { "delka", "length" };
            return unEdCommonMain.GetFeatureAttribute_Float(uzel, column_names);
        }

        internal static float GetNodeWidth(IFeature uzel)
        {
            // The width columns are tried before the diameter columns, so a node with both reports
            // its width column.
            string[] column_names = { "sirka", "width", "prumer", "diameter", "diam" };
            return unEdCommonMain.GetFeatureAttribute_Float(uzel, column_names);
        }
        #endregion

        #region Pipe Functions
        /// <summary>
        /// Follows the pipe's FromConnection to its table and feature ID through the service. A
        /// null or invalid connection gives null, and so does a lookup error, which is logged.
        /// </summary>
        internal static IFeature GetPipeUpstreamNode(IFeature usek)
        {
            try
            {
                if ((usek.FromConnection != null) && (usek.FromConnection.IsValid))
                {
                    IFeatureTable MyTable = unEdCommonMain.unEdService.get_Table(usek.FromConnection.FeatureTable);
                    return MyTable.get_Feature(usek.FromConnection.FeatureID);
                }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:GetPipeUpstreamNode", exception, "");
            }
            return null;
        }

        /// <summary>
        /// Mirror of GetPipeUpstreamNode, following ToConnection.
        /// </summary>
        internal static IFeature GetPipeDownstreamNode(IFeature usek)
        {
            try
            {
                if ((usek.ToConnection != null) && (usek.ToConnection.IsValid))
                {
                    IFeatureTable MyTable = unEdCommonMain.unEdService.get_Table(usek.ToConnection.FeatureTable);
                    return MyTable.get_Feature(usek.ToConnection.FeatureID);
                }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:GetPipeDownstreamNode", exception, "");
            }
            return null;
        }

        /// <summary>
        /// The pipe's own column is read first. Only when it is missing and direct_value is false
        /// does the level fall back to the invert of the upstream node. Because invert is in both
        /// this list and the downstream list, a pipe with only an invert column reports that one
        /// value for both ends.
        /// </summary>
        internal static double GetPipeUpstreamLevel(IFeature usek, bool direct_value = false)
        {
            double InflowLevel = unEdCommonMain.NULL_VALUE;
            try
            {
                string[] column_names = { "vtok", "inflow", "invert" };
                InflowLevel = unEdCommonMain.GetFeatureAttribute_Double(usek, column_names);
                if ((InflowLevel == unEdCommonMain.NULL_VALUE) && (!direct_value))
                {
                    IFeature uzel = unEdCommonMain.GetPipeUpstreamNode(usek);
                    if (uzel != null)
                    {
                        InflowLevel = unEdCommonMain.GetNodeInvertLevel(uzel);
                    }
                }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:GetPipeUpstreamLevel", exception, "");
            }
            return InflowLevel;
        }

        internal static double GetPipeDownstreamLevel(IFeature usek, bool direct_value = false)
        {
            double OutflowLevel = unEdCommonMain.NULL_VALUE;
            try
            {
                string[] column_names = { "vytok", "outflow", "invert" };
                OutflowLevel = unEdCommonMain.GetFeatureAttribute_Double(usek, column_names);
                if ((OutflowLevel == unEdCommonMain.NULL_VALUE) && (!direct_value))
                {
                    IFeature uzel = unEdCommonMain.GetPipeDownstreamNode(usek);
                    if (uzel != null)
                    {
                        OutflowLevel = unEdCommonMain.GetNodeInvertLevel(uzel);
                    }
                }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:GetPipeDownstreamLevel", exception, "");
            }
            return OutflowLevel;
        }

        internal static float GetPipeWidth(IFeature usek)
        {
            string[] column_names = { "sirka", "width", "prumer", "diameter", "diam" };
            return unEdCommonMain.GetFeatureAttribute_Float(usek, column_names);
        }

        /// <summary>
        /// A stored length column wins; it is read through the float getter and widened to double.
        /// When it is missing and direct_value is false, the length of the pipe's graphic vertices
        /// is used instead. That length is 0.0 for fewer than two vertices, not NULL_VALUE.
        /// </summary>
        internal static double GetPipeLength(IFeature usek, bool direct_value = false)
        {
            double length = unEdCommonMain.NULL_VALUE;
            try
            {
                string[] column_names = { "delka", "length" };
                length = unEdCommonMain.GetFeatureAttribute_Float(usek, column_names);
                if ((length == unEdCommonMain.NULL_VALUE) && (!direct_value))
                {
                    length = unEdCommonMain.LengthOfPolyline(usek.GraphicObject.Vertexes);
                }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:GetPipeLength", exception, "");
            }
            return length;
        }

        /// <summary>
        /// Depth at each end is node terrain minus pipe level. Both nodes, both terrain levels and
        /// both pipe levels must be present, or NULL_VALUE is returned. The pipe levels may
        /// themselves come from node inverts through the fallback in the level getters.
        /// AddressLengthPercentage picks the point: NULL_VALUE for the deeper end, 0 for upstream,
        /// 100 for downstream, and any other value for a point along the length.
        /// </summary>
        internal static float GetPipeDepth(IFeature usek, double AddressLengthPercentage = unEdCommonMain.NULL_VALUE)
        {
            IFeature uzel = unEdCommonMain.GetPipeUpstreamNode(usek);
            if (uzel != null)
            {
                double TerrainLevel = unEdCommonMain.GetNodeTerrainLevel(uzel);
                if (TerrainLevel != unEdCommonMain.NULL_VALUE)
                {
                    double InflowLevel = unEdCommonMain.GetPipeUpstreamLevel(usek);
                    if (InflowLevel != unEdCommonMain.NULL_VALUE)
                    {
                        uzel = unEdCommonMain.GetPipeDownstreamNode(usek);
                        if (uzel != null)
                        {
                            double TerrainLevel2 = unEdCommonMain.GetNodeTerrainLevel(uzel);
                            if (TerrainLevel2 != unEdCommonMain.NULL_VALUE)
                            {
                                double OutflowLevel = unEdCommonMain.GetPipeDownstreamLevel(usek);
                                if (OutflowLevel != unEdCommonMain.NULL_VALUE)
                                {
                                    float UpstreamDepth = Convert.ToSingle(TerrainLevel - InflowLevel);
                                    float DownstreamDepth = Convert.ToSingle(TerrainLevel2 - OutflowLevel);
                                    // Example without a percentage: upstream depth 2.0 and
                                    // downstream depth 3.0 return 3.0.
                                    if (AddressLengthPercentage == unEdCommonMain.NULL_VALUE)
                                    {
                                        //vracim hloubku na vyssim konci stoky
                                        if (UpstreamDepth > DownstreamDepth)
                                        {
                                            return UpstreamDepth;
                                        }
                                        return DownstreamDepth;
                                    }
                                    else if (AddressLengthPercentage == 0.0)
                                    {
                                        //hloubka vzdusnice na vtoku
                                        return UpstreamDepth;
                                    }
                                    else if (AddressLengthPercentage == 100.0)
                                    {
                                        //hloubka vzdusnice na vytoku
                                        return DownstreamDepth;
                                    }
                                    else
                                    {
                                        // hloubka v libovolnem miste
                                        double length = unEdCommonMain.GetPipeLength(usek);
                                        if (length != unEdCommonMain.NULL_VALUE)
                                        {
                                            // Interpolates between the end depths over the pipe
                                            // length. Example: depths 2.0 and 3.0, length 40 and
                                            // 25 percent give x = 10 and 2.0 + (1/40) * 10 = 2.25.
                                            // Percentages outside 0 to 100 extrapolate, and a
                                            // length of 0.0 gives the mean of the two depths.
                                            TerrainLevel = unEdCommonMain.LinearInterpolation(0.0, UpstreamDepth, length, DownstreamDepth, length * AddressLengthPercentage / 100);
                                            return Convert.ToSingle(TerrainLevel);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return unEdCommonMain.NULL_VALUE;
        }

        /// <summary>
        /// Reads the trench code; an empty string means the pipe has none.
        /// </summary>
        internal static string GetPipeTrench(IFeature usek)
        {
            string[] column_names = { "c_trench" };
            return unEdCommonMain.GetFeatureAttribute_String(usek, column_names);
        }
        #endregion





        #region Back End Table Functions
        /// <summary>
        /// Builds default relation data for a new record as two lists: list 0 holds the X values
        /// and list 1 the Y values. dHQ spreads eight X points from 0 to twice data_height with a
        /// stepped falling flow. HQ draws a two-point line from data_invert to data_invert +
        /// data_height. TimeSeries and Pattern rise over time. Any other data type returns an empty
        /// list.
        /// </summary>
        internal static List<List<double>> CreateNewRelationData(enumDataType data_type, double data_height, double data_invert, double data_flow = 0.0)
        {
            List<List<double>> data_list = new List<List<double>>();
            switch (data_type)
            {
                case enumDataType.dHQ:
                    {
                        // Example: data_height 2 and data_flow 0 give X 0, 0.6, 0.8, 1.2, 1.4,
                        // 1.8, 2, 4 and Y 0.01, 0.01, 0.005, 0.005, 0.001, 0.001, 0, 0. A
                        // data_flow above zero replaces the 0.01.
                        double [] row_X = { 0.0, 3.0 * data_height / 10.0, 4.0 * data_height / 10.0, 6.0 * data_height / 10.0, 7.0 * data_height / 10.0, 9.0 * data_height / 10.0, data_height, 2 * data_height };
                        data_list.Add(row_X.ToList());

                        double flow = 0.01;
                        if (data_flow > 0.0) { flow = data_flow; }
                        double[] row_Y = { flow, flow, flow/2.0, flow/2.0, flow/10.0, flow/10.0, 0.0, 0.0 };
                        data_list.Add(row_Y.ToList());
                    }
                    break;
                case enumDataType.HQ:
                    {
                        // Example: invert 100, height 2 and no flow give X 100, 102 and Y 0, 1.
                        double[] row_X = { data_invert, data_invert + data_height };
                        data_list.Add(row_X.ToList());

                        double flow = 1.0;
                        if (data_flow > 0.0) { flow = data_flow; }
                        double[] row_Y = { 0.0, flow };
                        data_list.Add(row_Y.ToList());
                    }
                    break;
                case enumDataType.TimeSeries:
                    {
                        // The X values are OLE Automation date numbers for now, one hour later and
                        // two hours later on the local clock. Y climbs from data_invert in steps
                        // of half of data_height.
                        DateTime start_date_time = DateTime.Now;
                        DateTime end_date_time = start_date_time.AddHours(1.0);
                        DateTime end_date_time2 = start_date_time.AddHours(2.0);
                        double[] row_X = { start_date_time.ToOADate(), 
                                           end_date_time.ToOADate(),
                                           end_date_time2.ToOADate()
                                         };
                        data_list.Add(row_X.ToList());

                        double[] row_Y = { data_invert, data_invert + data_height/2.0, data_invert + data_height };
                        data_list.Add(row_Y.ToList());
                    }
                    break;
                case enumDataType.Pattern:
                    {
                        // X is in days: 60/24/60 is 1/24 of a day, so the four points sit at 0, 1,
                        // 2 and 3 hours. Y holds at data_invert for the first hour, jumps to
                        // data_invert + data_height, then drops back by half of data_height.
                        double[] row_X = { 0.0, 60.0/24.0/60.0, 120.0/24.0/60.0, 180.0/24.0/60.0 };
                        data_list.Add(row_X.ToList());

                        double[] row_Y = { data_invert, data_invert, data_invert + data_height, data_invert + data_height/2.0 };
                        data_list.Add(row_Y.ToList());
                    }
                    break;
            }
            return data_list;
        }

        /// <summary>
        /// Builds a default level table for a storage object as rows of equal length. Row 0 holds
        /// absolute levels, and the rows after it depend on the project's model type, read from the
        /// service. The step heights above the invert are chosen by data_height, so deeper objects
        /// get more points. For model types other than the three handled, only the level row is
        /// returned.
        /// </summary>
        internal static List<List<double>> CreateNewObjectGeometryData(
            double data_height, 
            double invert_level, 
            double object_width, 
            double object_length)
        {
            List<List<double>> data_list = new List<List<double>>();
            double[] h_steps;
            // Example: data_height 1.2 selects steps 0, 0.1, 0.5, 1.2, and with invert 300 row 0
            // becomes 300, 300.1, 300.5, 301.2.
            if (data_height <= 0.5)
            {
                h_steps = new double[] { 0.0, 0.1, data_height};
            }
            else if (data_height <= 2.5)
            {
                h_steps = new double[] { 0.0, 0.1, 0.5, data_height};
            }
            else
            {
                h_steps = new double[] { 0.0, 0.1, 0.5, 2.5, data_height};

            }

            int iend = h_steps.Length;
            double[] h = new double[iend];

            for (int i = 0; i < iend; i++)
            {
                h[i] = invert_level + h_steps[i];
            }
            data_list.Add(h.ToList());

            // For mike1d and mike1dmike2d two rows follow: width times step height, then a
            // constant width times length at every level. Example: width 2 and length 3 with the
            // steps above give 0, 0.2, 1.0, 2.4 and four times 6.
            if ((unEdCommonMain.unEdService.GetProjectModelType() == (int)enumModelType.mike1d) || (unEdCommonMain.unEdService.GetProjectModelType() == (int)enumModelType.mike1dmike2d))
            {
                double[] top_W = new double[iend];
                double[] top_area = new double[iend];
                for (int i = 0; i < iend; i++)
                {
                    top_W[i] = object_width * h_steps[i];
                    top_area[i] = object_width * object_length;// S
                }
                data_list.Add(top_W.ToList());
                data_list.Add(top_area.ToList());
            }
            else if (unEdCommonMain.unEdService.GetProjectModelType() == (int)enumModelType.mikeUrban)
            {
                // For mikeUrban one row follows: width times length times step height. Example:
                // width 2, length 3 and the steps above give 0, 0.6, 3.0, 7.2.
                double[] top_area = new double[iend];
                for (int i = 0; i < iend; i++)
                {
                    top_area[i] = object_width * object_length * h_steps[i];
                }
                data_list.Add(top_area.ToList());
            }

            // I would expect the column formats to be: Elevation (h), Optional Wide (W), Surface Area or Volume (S, V)
            return data_list;
        }

        /// <summary>
        /// Loads the named relation of the given type from the c_data table into data_list and
        /// returns true on success. The first matching row is used, and its h1, h2 or h3 cell is
        /// decoded as a line string. Rows are swapped back the way SetRelationData stored them, so
        /// a list written there reads back in the same row order. data_list is replaced only once
        /// the first cell decodes.
        /// </summary>
        internal static bool GetRelationData(string data_name, enumDataType data_type, ref List<List<double>> data_list)
        {
            if (unEdCommonMain.unEdService.get_Table("c_data") != null)
            {
                //będę hledat c_data záznam v tabulce z nazvem data_name a typem data_type
                //když najdu, pak vracím x a y sloupce z tabulky
                DataRow[] foundRows = unEdCommonMain.unEdService.get_Table("c_data").DataTable.Select(string.Format("nazev='{0}' and typ={1}", unEdCommonMain.GetFilterTextValue(data_name), (int)data_type));
                if (foundRows.Length > 0)
                {
                    double[] x = new double[0];
                    double[] y = new double[0];

                    switch (data_type)
                    {
                        case enumDataType.enumObjectGeometry:
                            {
                                if ((unEdCommonMain.unEdService.GetProjectModelType() == (int)enumModelType.mike1d) || (unEdCommonMain.unEdService.GetProjectModelType() == (int)enumModelType.mike1dmike2d))
                                {
                                    if (unEdCommonMain.GetRelationDataFromDataRowCell(foundRows[0]["h1"], ref x, ref y))
                                    {
                                        if (data_list == null)
                                            data_list = new List<List<double>>();
                                        else
                                            data_list.Clear();

                                        // h1 was stored with list row 1 as X and row 0 as Y, so Y
                                        // is added first to restore row 0.
                                        data_list.Add(y.ToList());
                                        data_list.Add(x.ToList());

                                        // If h1 decodes but h2 does not, data_list keeps the two
                                        // rows already added and the method still returns false.
                                        if (unEdCommonMain.GetRelationDataFromDataRowCell(foundRows[0]["h2"], ref x, ref y))
                                        {
                                            data_list.Add(x.ToList());
                                            return true;
                                        }
                                    }
                                }
                                else if (unEdCommonMain.unEdService.GetProjectModelType() == (int)enumModelType.mikeUrban)
                                {
                                    if (unEdCommonMain.GetRelationDataFromDataRowCell(foundRows[0]["h3"], ref x, ref y))
                                    {
                                        if (data_list == null)
                                            data_list = new List<List<double>>();
                                        else
                                            data_list.Clear();

                                        data_list.Add(y.ToList());
                                        data_list.Add(x.ToList());
                                        return true;
                                    }
                                }
                            }
                            break;
                        case enumDataType.dHQ:
                        case enumDataType.HQ:
                            if (unEdCommonMain.GetRelationDataFromDataRowCell(foundRows[0]["h1"], ref x, ref y))
                            {
                                if (data_list == null)
                                    data_list = new List<List<double>>();
                                else
                                    data_list.Clear();
                                
                                // HQ and dHQ are stored swapped in the same way, so Y comes first
                                // here too.
                                data_list.Add(y.ToList());
                                data_list.Add(x.ToList());
                                return true;
                            }
                            break;
                        case enumDataType.Pattern:
                        case enumDataType.TimeSeries:
                            if (unEdCommonMain.GetRelationDataFromDataRowCell(foundRows[0]["h1"], ref x, ref y))
                            {
                                if (data_list == null)
                                    data_list = new List<List<double>>();
                                else
                                    data_list.Clear();

                                // Patterns and time series are stored unswapped, with row 0 as X.
                                data_list.Add(x.ToList());
                                data_list.Add(y.ToList());
                                return true;
                            }
                            break;
                    }
                }                
            }
            return false;
        }

        /// <summary>
        /// Writes data_list into the c_data row for the name and type, creating the row when it is
        /// missing, and hands the table back to the service. The list must match the type. Object
        /// geometry under mike1d or mike1dmike2d needs three rows; everything else needs two; each
        /// row needs at least two values, all of equal length. Data that fails these checks, or a
        /// type or model not handled, instead clears h1 to h5 of the row, erasing a stored
        /// relation.
        /// </summary>
        internal static void SetRelationData(string data_name, enumDataType data_type, List<List<double>> data_list)
        {
            IFeatureTable table_of_data = unEdCommonMain.unEdService.get_Table("c_data");
            if (table_of_data == null) { return; }

            DataRow[] foundRows = table_of_data.DataTable.Select(string.Format("nazev='{0}' and typ={1}", unEdCommonMain.GetFilterTextValue(data_name), (int)data_type));
            if (foundRows.Length < 1)
            {
                DataRow dataRowNew = table_of_data.DataTable.NewRow();
                // The new OBJECTID is the table's largest plus one, read before the row is added.
                dataRowNew["OBJECTID"] = GetNextObjectIdOfDataTable();
                dataRowNew["ENABLED"] = true;
                dataRowNew["nazev"] = data_name;
                dataRowNew["typ"] = (int)data_type;
                table_of_data.DataTable.Rows.Add(dataRowNew);
                // Selecting again returns the new row, so foundRows[0] is valid below.
                foundRows = table_of_data.DataTable.Select(string.Format("nazev='{0}' and typ={1}", unEdCommonMain.GetFilterTextValue(data_name), (int)data_type));
            }

            Boolean boolSetRelationData = false;
            double[] x = new double[0];
            double[] y = new double[0];
            switch (data_type)
            {
                case enumDataType.enumObjectGeometry:
                    {
                        if ((unEdCommonMain.unEdService.GetProjectModelType() == (int)enumModelType.mike1d) || (unEdCommonMain.unEdService.GetProjectModelType() == (int)enumModelType.mike1dmike2d))
                        {
                            if (data_list.Count == 3)
                            {
                                if ((data_list[0].Count > 1) && (data_list[0].Count == data_list[1].Count) && (data_list[0].Count == data_list[2].Count))
                                {
                                    x = data_list[0].ToArray();
                                    y = data_list[1].ToArray();
                                    object cell = foundRows[0]["h1"];
                                    // For geometry, h1 pairs row 1 with row 0 and h2 pairs row 2
                                    // with row 0; in both stored line strings row 0 supplies the Y
                                    // values.
                                    unEdCommonMain.SetRelationDataToDataRowCell(ref cell, y, x);
                                    foundRows[0]["h1"] = cell;

                                    y = data_list[2].ToArray();
                                    cell = foundRows[0]["h2"];
                                    unEdCommonMain.SetRelationDataToDataRowCell(ref cell, y, x);
                                    foundRows[0]["h2"] = cell;
                                    boolSetRelationData = true;
                                }
                            }
                        }
                        else if (unEdCommonMain.unEdService.GetProjectModelType() == (int)enumModelType.mikeUrban)
                        {
                            if (data_list.Count == 2)
                            {
                                if ((data_list[0].Count > 1) && (data_list[0].Count == data_list[1].Count))
                                {
                                    x = data_list[0].ToArray();
                                    y = data_list[1].ToArray();
                                    object cell = foundRows[0]["h3"];
                                    unEdCommonMain.SetRelationDataToDataRowCell(ref cell, y, x);
                                    foundRows[0]["h3"] = cell;
                                    boolSetRelationData = true;
                                }
                            }
                        }
                    }
                    break;
                case enumDataType.dHQ:
                case enumDataType.HQ:
                    if (data_list.Count == 2)
                    {
                        if ((data_list[0].Count > 1) && (data_list[0].Count == data_list[1].Count))
                        {
                            x = data_list[0].ToArray();
                            y = data_list[1].ToArray();
                            object cell = foundRows[0]["h1"];
                            // Stored with list row 1 as X and row 0 as Y. Example: HQ X 100, 102
                            // and Y 0, 1 become the vertices (0,100) and (1,102), 9 + 2 * 16 = 41
                            // bytes.
                            unEdCommonMain.SetRelationDataToDataRowCell(ref cell, y, x);
                            foundRows[0]["h1"] = cell;
                            boolSetRelationData = true;
                        }
                    }
                    break;
                case enumDataType.TimeSeries:
                case enumDataType.Pattern:
                    if (data_list.Count == 2)
                    {
                        if ((data_list[0].Count > 1) && (data_list[0].Count == data_list[1].Count))
                        {
                            x = data_list[0].ToArray();
                            y = data_list[1].ToArray();
                            object cell = foundRows[0]["h1"];
                            // Patterns and time series are stored in list order, with row 0 as X.
                            unEdCommonMain.SetRelationDataToDataRowCell(ref cell, x, y);
                            foundRows[0]["h1"] = cell;
                            boolSetRelationData = true;
                        }
                    }
                    break;
            }
            // Reached when no branch accepted data_list; the row, possibly just created, is left
            // with empty relation cells.
            if (!boolSetRelationData)
            {
                foundRows[0]["h1"] = DBNull.Value;
                foundRows[0]["h2"] = DBNull.Value;
                foundRows[0]["h3"] = DBNull.Value;
                foundRows[0]["h4"] = DBNull.Value;
                foundRows[0]["h5"] = DBNull.Value;
            }

            unEdCommonMain.unEdService.set_Table("c_data", table_of_data);
        }

        /// <summary>
        /// Only a line string counts as success. A point or polygon cell returns false, although
        /// the decode may already have replaced x and y.
        /// </summary>
        private static bool GetRelationDataFromDataRowCell(object cell, ref double[] x, ref double[] y)
        {
            if (cell.GetType() != typeof(DBNull))
            {
                Byte[] byte_array = (byte[])cell;
                if (unEdCommonMain.GetWKBObjectFromByteArray(ref x, ref y, byte_array) == enumWKBGeometry.WKBLineString)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Stores x and y as a line string record. An empty x gives DBNull, so an empty curve
        /// clears the cell.
        /// </summary>
        private static void SetRelationDataToDataRowCell(ref object cell, double[] x, double[] y)
        {
            if (x.Length != 0)
            {
                int position = 0;
                Byte[] byte_array = new Byte[0];
                unEdCommonMain.SetWKBLineStringToByteArray(x, y, ref position, ref byte_array, true);
                if (byte_array.Length != 0)
                {
                    cell = byte_array;
                }
                else
                {
                    cell = DBNull.Value;
                }
            }
            else
            {
                cell = DBNull.Value;
            }
        }

        /// <summary>
        /// Returns the largest OBJECTID in c_data plus one. Example: a highest id of 41 gives 42.
        /// An empty table makes Compute return DBNull and a missing table skips the lookup; both
        /// give 1.
        /// </summary>
        internal static int GetNextObjectIdOfDataTable()
        {
            if (unEdCommonMain.unEdService.get_Table("c_data") != null)
            { 
                object obj_x = unEdCommonMain.unEdService.get_Table("c_data").DataTable.Compute("Max(OBJECTID)", "");
                if (obj_x != null)
                { 
                    if (obj_x.GetType() != typeof(DBNull))
                    {
                        return Convert.ToInt32(obj_x) + 1;
                    }
                }
            }
            return 1;
        }

        /// <summary>
        /// True when at least one c_data row has this name and type; a missing table gives false.
        /// </summary>
        internal static bool IsRelationDataDefined(string data_name, enumDataType data_type)
        {
            if (unEdCommonMain.unEdService.get_Table("c_data") != null)
            {
                //budu hledat v tabulce záznam s daným jménem a typem
                //pokud najdu, pak vrátím true
                DataRow[] foundRows = unEdCommonMain.unEdService.get_Table("c_data").DataTable.Select(string.Format("nazev='{0}' and typ={1}", unEdCommonMain.GetFilterTextValue(data_name), (int)data_type));
                if ((foundRows != null) && (foundRows.Length > 0))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Every row with the old name and type gets the new name, and true is returned when at
        /// least one matched. Rows of other types with the same name keep it.
        /// </summary>
        internal static bool RenameRelationData(string old_data_name, string new_data_name, enumDataType data_type)
        {
            if (unEdCommonMain.unEdService.get_Table("c_data") != null)
            {
                DataRow[] foundRows = unEdCommonMain.unEdService.get_Table("c_data").DataTable.Select(string.Format("nazev='{0}' and typ={1}", unEdCommonMain.GetFilterTextValue(old_data_name), (int)data_type));
                if ((foundRows != null) && (foundRows.Length > 0))
                {
                    int i = 0, iend = foundRows.Length;
                    for (i = 0; i < iend; i++)
                    {
                        foundRows[i]["nazev"] = new_data_name;                        
                    }
                    return true;
                }
            }
            return false;
        }
        #endregion




        #region back end table supporting functions
        /// <summary>
        /// Finds the c_profil_nazev row by OBJECTID, returns its name and description through the
        /// ref arguments and fills the rest through the name overload. Exactly one matching row is
        /// required. An empty name returns false after setting the empty strings, and the other
        /// outputs are then left as passed.
        /// </summary>
        internal static bool GetProfileParameters(int object_id, ref string nazev, ref string popis, ref double sirka, ref double vyska, ref enumWKBGeometry wkbType, ref double[] x, ref double[] y)
        {
            bool boolGet = false;
            try
            {
                IFeatureTable MyTable = unEdCommonMain.unEdService.get_Table("c_profil_nazev");
                DataRow[] foundRows = MyTable.DataTable.Select(string.Format("OBJECTID={0}", object_id));
                if (foundRows.Length == 1)
                {
                    if (foundRows[0]["nazev"].GetType() != typeof(DBNull))
                    {
                        nazev = foundRows[0]["nazev"].ToString();
                    }
                    else { nazev = string.Empty; }
                    if (foundRows[0]["popis"].GetType() != typeof(DBNull))
                    {
                        popis = foundRows[0]["popis"].ToString();
                    }
                    else { popis = string.Empty; }
                    if (nazev.Length > 0)
                    {
                        boolGet = unEdCommonMain.GetProfileParameters(nazev, ref sirka, ref vyska, ref wkbType, ref x, ref y);
                    }
                }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:GetProfileParameters", exception, "");
            }
            return boolGet;
        }

        /// <summary>
        /// Reads the width, height and shape of the first profile row with this name. Each missing
        /// field sets the result to false, but the fields that are present are still written to the
        /// ref arguments.
        /// </summary>
        internal static bool GetProfileParameters(string c_profil_nazev, ref double sirka, ref double vyska, ref enumWKBGeometry wkbType, ref double[] x, ref double[] y)
        {
            bool boolGet = true;
            try
            {
                IFeatureTable MyTable = unEdCommonMain.unEdService.get_Table("c_profil_nazev");
                DataRow[] foundRows = MyTable.DataTable.Select(string.Format("nazev='{0}'", unEdCommonMain.GetFilterTextValue(c_profil_nazev)));
                if (foundRows.Length != 0)
                {
                    if (foundRows[0]["sirka"].GetType() != typeof(DBNull))
                    {
                        sirka = Convert.ToDouble(foundRows[0]["sirka"]);
                    }
                    else { boolGet = false; }
                    if (foundRows[0]["vyska"].GetType() != typeof(DBNull))
                    {
                        vyska = Convert.ToDouble(foundRows[0]["vyska"]);
                    }
                    else { boolGet = false; }
                    if (foundRows[0]["SHAPE"].GetType() != typeof(DBNull))
                    {
                        Byte[] byte_array = (byte[])foundRows[0]["SHAPE"];
                        wkbType = unEdCommonMain.GetWKBObjectFromByteArray(ref x, ref y, byte_array);
                        if ((wkbType != enumWKBGeometry.WKBLineString) && (wkbType != enumWKBGeometry.WKBPolygon) && (x.Length > 2)) { boolGet = false; }
                        else
                        {
                            if (wkbType == enumWKBGeometry.WKBLineString)
                            {
                                // A stored line string holds widths against heights.
                                // ConvertProfileData_From_WZ_To_XY turns it into a closed outline,
                                // and the type is then reported as polygon, so callers get a
                                // polygon for both stored forms.
                                unEdCommonMain.ConvertProfileData_From_WZ_To_XY(ref x, ref y);
                                wkbType = enumWKBGeometry.WKBPolygon;
                            }
                        }
                    }
                    else { boolGet = false; }
                }
                else { boolGet = false; }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:GetProfileParameters", exception, "");
            }
            return boolGet;
        }

        /// <summary>
        /// Writes the name, description, shape, width and height into the profile row with the
        /// given OBJECTID and hands the table back to the service. The name may be changed to keep
        /// it unique, and nazev returns the name actually stored. old_nazev receives the previous
        /// name, or keeps its input when the row had none. A missing row throws at foundRows[0] and
        /// is logged with nothing written.
        /// </summary>
        internal static void SetProfileParameters(string object_id, ref string nazev, string popis, enumWKBGeometry wkbType, double[] x, double[] y, ref string old_nazev, ref double w, ref double h)
        {
            try
            {
                IFeatureTable MyTable = unEdCommonMain.unEdService.get_Table("c_profil_nazev");
                DataTable MyDataTable = MyTable.DataTable;

                DataRow[] foundRows = MyDataTable.Select(string.Format("OBJECTID={0}", object_id));
                // The uniqueness check runs only when the name changes. If another row already
                // uses the new name, fourteen digits of the local time, from year to second, are
                // appended. The check goes through Select, whose string matching follows the
                // table's CaseSensitive setting.
                if ((foundRows[0]["nazev"].GetType() == typeof(DBNull)) || (!string.Equals(foundRows[0]["nazev"].ToString(), nazev)))
                {
                    if (MyDataTable.Select(string.Format("nazev='{0}'", unEdCommonMain.GetFilterTextValue(nazev))).Length > 0)
                    {
                        nazev = nazev + System.DateTime.Now.ToString("yyyyMMddHHmmss");
                    }
                }
                if (foundRows[0]["nazev"].GetType() != typeof(DBNull))
                {
                    old_nazev = foundRows[0]["nazev"].ToString();
                }
                if (nazev.Length > 0)
                {
                    foundRows[0]["nazev"] = nazev;
                }
                else { foundRows[0]["nazev"] = DBNull.Value; }

                if (popis.Length > 0)
                {
                    foundRows[0]["popis"] = popis;
                }
                else { foundRows[0]["popis"] = DBNull.Value; }

                int position = 0;
                Byte[] byte_array = new Byte[0];

                // Types other than polygon and line string leave the byte array empty, which
                // stores DBNull in SHAPE below.
                if (wkbType == enumWKBGeometry.WKBPolygon)
                {
                    unEdCommonMain.SetWKBPolygonToByteArray(x, y, ref position, ref byte_array);
                }
                else if (wkbType == enumWKBGeometry.WKBLineString)
                {
                    unEdCommonMain.SetWKBLineStringToByteArray(x, y, ref position, ref byte_array);
                }

                // With an empty x the size routine leaves w and h as passed in, so callers that
                // want DBNull for an empty shape pass NULL_VALUE.
                unEdCommonMain.GetProfileShapeWidthAndHeight(x, y, wkbType, ref w, ref h);
                if (w != NULL_VALUE)
                {
                    foundRows[0]["sirka"] = w;
                }
                else { foundRows[0]["sirka"] = DBNull.Value; }

                if (h != NULL_VALUE)
                {
                    foundRows[0]["vyska"] = h;
                }
                else { foundRows[0]["vyska"] = DBNull.Value; }

                if (byte_array.Length != 0)
                {
                    foundRows[0]["SHAPE"] = byte_array;
                }
                else { foundRows[0]["SHAPE"] = DBNull.Value; }
               
                unEdCommonMain.unEdService.set_Table("c_profil_nazev", MyTable);
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:SetProfileParameters", exception, "");
            }
        }

        /// <summary>
        /// Turns a profile given as full widths x at heights y into a closed outline symmetric
        /// about x = 0. The right half runs through the input at +width/2, the left half comes back
        /// in reverse at -width/2, and the first point is repeated to close the outline. End points
        /// with zero width are not mirrored, so a pointed top or bottom is not doubled. Example: x
        /// 0, 1, 1 and y 0, 0.5, 1 give (0,0), (0.5,0.5), (0.5,1), (-0.5,1), (-0.5,0.5), (0,0).
        /// </summary>
        internal static void ConvertProfileData_From_WZ_To_XY(ref double[] x, ref double[] y)
        {
            /** 
                     *    Zde je metoda pro převoz profilových dat ve forme přístupné WinMen (šířka,ráz,y) kt. je možno ukládat do .dat souboru
                     *    na formát x, y použitý v databázi (první a poslední vrchol se společnou souřednici x).
                     * 
                     * **/
            try
            {
                // The count comes from y, so x needs at least as many entries. Empty input throws
                // at XList[0]; the error is logged and x and y stay as they were.
                int MaxIndex = y.Length;
                List<double> XList = new List<double>();
                List<double> YList = new List<double>();

                for (int i = 0; i < MaxIndex; i++)
                {
                    XList.Add(x[i] / 2.0);
                    YList.Add(y[i]);
                }
                for (int i = MaxIndex - 1; i > -1; i--)
                {
                    if ((i == (MaxIndex - 1)) || (i == 0))
                    {
                        if (x[i] != 0.0)
                        {
                            XList.Add(-1 * x[i] / 2.0);
                            YList.Add(y[i]);
                        }
                    }
                    else
                    {
                        XList.Add(-1 * x[i] / 2.0);
                        YList.Add(y[i]);
                    }
                }
                XList.Add(XList[0]);
                YList.Add(YList[0]);

                x = XList.ToArray();
                y = YList.ToArray();
            }
            catch (Exception ex)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:ConvertProfileData_From_WZ_To_XY", ex, "");
            }
        }

        /// <summary>
        /// Same lookup as the name overload of GetProfileParameters, without the shape; true only
        /// when both sizes are present.
        /// </summary>
        internal static bool GetProfileWidthAndHeight(string c_profil_nazev, ref double sirka, ref double vyska)
        {
            bool boolGet = true;
            try
            {
                IFeatureTable MyTable = unEdCommonMain.unEdService.get_Table("c_profil_nazev");
                DataRow[] foundRows = MyTable.DataTable.Select(string.Format("nazev='{0}'", unEdCommonMain.GetFilterTextValue(c_profil_nazev)));
                if (foundRows.Length != 0)
                {
                    if (foundRows[0]["sirka"].GetType() != typeof(DBNull))
                    {
                        sirka = Convert.ToDouble(foundRows[0]["sirka"]);
                    }
                    else { boolGet = false; }
                    if (foundRows[0]["vyska"].GetType() != typeof(DBNull))
                    {
                        vyska = Convert.ToDouble(foundRows[0]["vyska"]);
                    }
                    else { boolGet = false; }
                }
                else { boolGet = false; }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:GetProfileWidthAndHeight", exception, "");
            }
            return boolGet;
        }

        /// <summary>
        /// Derives the size from the vertices. For a polygon the width is the X extent, for a line
        /// string it is the largest X, and the height is the Y extent for any type. Example: the
        /// outline (0,0), (0.5,0.5), (0.5,1), (-0.5,1), (-0.5,0.5), (0,0) gives width 1 and height
        /// 1. An empty x leaves both outputs unchanged, and other types leave the width unchanged.
        /// </summary>
        internal static void GetProfileShapeWidthAndHeight(double[] x, double[] y, enumWKBGeometry wkbType, ref double width, ref double height)
        {
            try
            {
                if (x.Length != 0)
                {
                    double minX = x[0];
                    double maxX = x[0];
                    int iend = x.Length;
                    int i = 0;
                    for (i = 0; i < iend; i++)
                    {
                        if (minX > x[i]) { minX = x[i]; }
                        if (maxX < x[i]) { maxX = x[i]; }
                    }
                    if (wkbType == enumWKBGeometry.WKBPolygon)
                    {
                        width = maxX - minX;
                    }
                    else if (wkbType == enumWKBGeometry.WKBLineString)
                    {
                        width = maxX;
                    }

                    double minY = y[0];
                    double maxY = y[0];
                    for (i = 0; i < iend; i++)
                    {
                        if (minY > y[i]) { minY = y[i]; }
                        if (maxY < y[i]) { maxY = y[i]; }
                    }

                    height = maxY - minY;
                }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:GetProfileWidthAndHeight", exception, "");
            }
        }
        #endregion






        #region Module-level types and variables
        /// <summary>
        /// Page setup texts by key, filled with defaults by ActivateDictOfPageSetup; all values are
        /// kept as strings.
        /// </summary>
        internal static Dictionary<string, string> dictOfPageSetup = new Dictionary<string, string>();
        #endregion Module-level types and variables

        #region Module-level methods
        #region TEMP-SOLVE
        internal struct structSpreadsheetReportTables
        {
            public IFeatureTable table;
            public string join_column;
            public string join_target_table_alias;
            public string join_target_column;
            public bool is_primary;
            public string select_string;
            
            /// <summary>
            /// A struct constructor here must set every field, so this one nulls the strings and
            /// the table. new structSpreadsheetReportTables() without an argument gives the same
            /// values with is_primary false.
            /// </summary>
            public structSpreadsheetReportTables(bool boolPrimaryTable)
            {
                join_column = null;
                join_target_table_alias = null;
                join_target_column = null;
                select_string = null;
                table = null;
                is_primary = boolPrimaryTable;
            }
        }

        internal struct structSpreadsheetReportSet
        {
            public string table_alias;
            public string column;
            public string column_alias;
            public string caption;
            public int numerator;
            public int denominator;
            public string format;
            public string formula;
            public bool visible;

            /// <summary>
            /// Sets numerator and denominator to default_value and visible to true. The
            /// parameterless default instead leaves visible false and format and formula null.
            /// </summary>
            public structSpreadsheetReportSet(int default_value)
            {
                caption = null;
                column = null;
                column_alias = null;
                table_alias = null;
                numerator = default_value;                
                denominator = default_value;
                format = string.Empty;
                formula = string.Empty;
                visible = true;
            }
        }

        internal struct structSpreadsheetHighlightRules
        {
            public string target_quantity;
            public string formula;
            public System.Drawing.Color true_color;

            /// <summary>
            /// Sets true_color to black; a default instance would hold Color.Empty and a null
            /// formula.
            /// </summary>
            public structSpreadsheetHighlightRules(string target)
            {
                target_quantity = target;
                formula = string.Empty;
                true_color = Color.Black;
            }
        }

        internal static void ActivateDictOfPageSetup()
        {
            // Clearing first lets repeated calls reset the defaults instead of throwing on
            // duplicate keys. The margin defaults are whole numbers, which StringToNumber returns
            // unchanged in any culture, so all six margins are stored as plain digit strings.
            dictOfPageSetup.Clear();
            dictOfPageSetup.Add("left_header", string.Empty);
            dictOfPageSetup.Add("center_header", string.Empty);
            dictOfPageSetup.Add("right_header", string.Empty);
            dictOfPageSetup.Add("left_footer", string.Empty);
            dictOfPageSetup.Add("center_footer", string.Empty);
            dictOfPageSetup.Add("right_footer", string.Empty);
            dictOfPageSetup.Add("left_margin", "20");
            dictOfPageSetup.Add("right_margin", "20");
            dictOfPageSetup.Add("top_margin", unEdCommonMain.StringToNumber("25"));
            dictOfPageSetup.Add("bottom_margin", unEdCommonMain.StringToNumber("25"));
            dictOfPageSetup.Add("header_margin", unEdCommonMain.StringToNumber("13"));
            dictOfPageSetup.Add("footer_margin", unEdCommonMain.StringToNumber("13"));
        }

        /// <summary>
        /// Lets the user pick a report definition from a list dialog and opens it as a spreadsheet
        /// report. An empty ID from the list leads to a file dialog for an XML file instead, which
        /// does not change the active directory. Cancelling either dialog ends without opening
        /// anything.
        /// </summary>
        internal static void ShowSpreadsheetOfDataReport()
        {
            try
            {
                string strSelectedID = null;

                // otevru seznam pro pripojeni priloh
                sellaTiaList MyUnedList = new sellaTiaList();
                MyUnedList.Text = unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.list_of_data_reports");
                MyUnedList.ListDataReports();
                MyUnedList.ShowDialog(unEdCommonMain.unEdService.GetMainForm());
                // A selection counts only with OK and a selected index.
                if ((MyUnedList.DialogResult == DialogResult.OK) && (MyUnedList.SelectedIndex > -1))
                {
                    strSelectedID = MyUnedList.SelectedSellatiaID;
                }
                MyUnedList.Close();
                MyUnedList.Dispose();

                if (strSelectedID != null)
                {
                    if (strSelectedID.Length < 1)
                    {
                        //neexistuje zadný vzor, vim jen o xml souborech, ktere je mozno vzorem
                        List<String> ListOfStrings = unEdCommonMain.ShowOpenFileDialogue(1, false);
                        if ((ListOfStrings != null) && (ListOfStrings.Count == 1))
                        {
                            strSelectedID = ListOfStrings[0];
                        }
                    }
                    if (strSelectedID.Length > 0)
                    {
                        unEdCommonMain.unEdService.StatusValue(unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.status_creating_data_report"));
                        unEdCommonMain.unEdService.StartProgress();

                        // otevru novou tabulku v unEdSheet oknu
                        unEdSpreadsheetTableXML.OpenSpreadsheetReportTable(strSelectedID);
                        
                        // Progress and status are also reset in finally, so they end after an
                        // error too; on success they are reset twice.
                        unEdCommonMain.unEdService.EndProgress();
                        unEdCommonMain.unEdService.ClearStatus();
                    }
                }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:ShowSpreadsheetOfDataReport", exception, "");
            }
            finally
            {
                unEdCommonMain.unEdService.EndProgress();
                unEdCommonMain.unEdService.ClearStatus();
            }
        }
        #endregion
        #endregion Module-level methods








        // tyto tri are jen pro unEdSheet
        internal static void GetListOfDataReportPatterns(ref List<string> ListOfFileNames, ref List<string> ListOfPatternNames)
        {
            try
            {
                if (ListOfFileNames == null)
                {
                    ListOfFileNames = new List<string>();
                }
                else
                {
                    ListOfFileNames.Clear();
                }

                if (ListOfPatternNames == null)
                {
                    ListOfPatternNames = new List<string>();
                }
                else
                {
                    ListOfPatternNames.Clear();
                }

                string[] fileNames = Directory.GetFiles(Path.Combine(unEdCommonMain.unEdService.GetDirectoryName_SpecialFolderMyDocuments(), "Report"), "*.xml");
                if (fileNames.Length > 0)
                {
                    int i = 0;
                    int iend = fileNames.Length;
                    string patternName = string.Empty;
                    for (i = 0; i < iend; i++)
                    {
                        patternName = unEdSpreadsheetTableXML.GetJustNameOfSpreadsheetReportTableDefinition(fileNames[i]);
                        if (patternName.Length > 0)
                        {
                            ListOfFileNames.Add(fileNames[i]);
                            ListOfPatternNames.Add(patternName);
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:GetListOfDataReportPatterns", exception, "");
            }
        }

        internal static unEdSheet ShowFreeDockedSheetForm()
        {
            // The cast gives null when the form could not be created.
            return (unEdSheet)unEdCommonMain.ShowFreeDockedForm("unEdSheet");
        }

        /// <summary>
        /// Creates the requested docked form, shows it in the main dock panel with layout
        /// suspended, and titles it with the panel's document count read after Show. Other form
        /// types return null. The dock panel is fetched before the try, so an error there reaches
        /// the caller.
        /// </summary>
        private static WeifenLuo.WinFormsUI.Docking.DockContent ShowFreeDockedForm(string form_type)
        {
            WeifenLuo.WinFormsUI.Docking.DockContent frmActive = null;
            WeifenLuo.WinFormsUI.Docking.DockPanel MainDockPanel = unEdCommonMain.unEdService.GetMainDockPanel();
            try
            {
                MainDockPanel.SuspendLayout(true);

                if (form_type == "unEdSheet")
                {
                    frmActive = new unEdSheet();
                }

                // No MdiParent: DockPanelSuite 3 takes it off again as it shows the window, which
                // throws under Mono.
                if (frmActive != null)
                {
                    frmActive.ShowIcon = true;
                    frmActive.Show(MainDockPanel);

                    frmActive.Text = string.Format("unEdSheet doc:{0}", MainDockPanel.DocumentsCount);
                }                
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:ShowFreeDockedSheetForm", exception, "");

            }
            finally
            {
                MainDockPanel.ResumeLayout(true, true);
            }
            return frmActive;
        }

        // takove rekurze na zpracovani pouze zavisi:
        // ma filtr mozna dalsi podminky
        // R1 ma R2 v ostatnich a naopak
        // To nemusim resit, meni se jen filtr
        // K takovemu zpracovani je mozno pristupit navic:
        // vrati se cele pole bez kromě ostatních R1 a R2,
        // jelikož podminky zajistila o dostatečnou konzistenci [
        // takovy pristup šetří více operaci a je snadnější než v metode GetLineFeaturesByQueryInTheRightOrder filtrovat tabulky pouze na "R1" ve filtru]
        private static List<string> GetListOfLinearFeatureTableNames(string system_dataset_name)
        {
            List<string> list_of_names = unEdService.GetListOfSystemFeatureTableNames(system_dataset_name);
            if (list_of_names != null && list_of_names.Count > 0)
            {
                List<string> linearTableNames = null;
                int maxIndex = list_of_names.Count;
                for (int i = 0; i < maxIndex; i++)
                {
                    if (unEdService.get_Table(list_of_names[i]).FeatureType == enumFeatureType.Edge)
                    {
                        if (linearTableNames == null)
                        {
                            linearTableNames = new List<string>();
                        }
                        linearTableNames.Add(list_of_names[i]);
                    }
                }
                return linearTableNames;
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Selects the features of one table by filter, ordering edges into a connected chain. When
        /// the table's dataset has more than one edge table and this table is one of them, the
        /// chain is built across all those tables and then only this table's features are kept.
        /// That path runs without the consistency warning. Point tables return the selection as it
        /// comes. A lone edge table is chained and warns when bMustBeConsistent is set.
        /// </summary>
        internal static List<IFeature> GetTableFeaturesByQueryInTheRightOrder(string table_name, string filter, bool bMustBeConsistent = false)
        { 
            try
            {
                //podle názvu tabulky získám databázi funkcí
                IFeatureTable MyObjectTable = unEdCommonMain.unEdService.get_Table(table_name);
                if (MyObjectTable == null) { return null; }

                List<string> linear_features_of_dataset = unEdCommonMain.GetListOfLinearFeatureTableNames(MyObjectTable.DataSet);
                if ((linear_features_of_dataset != null) &&
                    (linear_features_of_dataset.Count > 1) &&
                    (linear_features_of_dataset.Contains(table_name))
                    )
                {
                    List<IFeature> list_of_linear_features = unEdCommonMain.GetLineFeaturesByQueryInTheRightOrder(linear_features_of_dataset.ToArray(), filter, false);
                    if (list_of_linear_features != null)
                    {
                        // Filtering after chaining keeps the chain order for the remaining
                        // features, although they need not touch each other directly.
                        return list_of_linear_features.Cast<IFeature>().Where(f => string.Equals(f.Parent.Name, table_name)).ToList();
                    }
                }
                else
                {
                    if (MyObjectTable.Features.Count > 0)
                    {
                        if (MyObjectTable.FeatureType == enumFeatureType.Point)
                        {
                            return MyObjectTable.SelectFeatures(filter);
                        }
                        else if (MyObjectTable.FeatureType == enumFeatureType.Edge)
                        {
                            IEnumerable<IFeature> fs = MyObjectTable.SelectFeatures(filter);
                            if ((fs != null) && (fs.Count() > 0))
                            {
                                List<IFeature> feature_list = null;
                                if (!unEdCommonMain.GetEnumerableInTheRightOrder(fs, ref feature_list))
                                {
                                    if (bMustBeConsistent)
                                    {
                                        MessageBox.Show(unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_selection_not_consistent"), unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_attention"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                                        unEdCommonMain.GlobalWriteError(string.Empty, null, string.Format(unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_selection_not_consistent_table_filter"), table_name, filter));
                                    }
                                }
                                // An inconsistent chain still returns its features, in selection
                                // order.
                                return feature_list;
                            }
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:GetTableFeaturesByQueryInTheRightOrder", exception, "");
            }
            return null;
        }

        /// <summary>
        /// Runs the same filter on every named table, joins the results and chains them. An unknown
        /// table name throws, is logged and gives null. With no matching features anywhere, the
        /// chain step yields null and reports inconsistency, so bMustBeConsistent then shows the
        /// warning for an empty selection.
        /// </summary>
        internal static List<IFeature> GetLineFeaturesByQueryInTheRightOrder(string[] table_names, string filter, bool bMustBeConsistent = false)
        {
            try
            {
                if ((table_names.Length > 0))
                {
                    IEnumerable<IFeature> fs = null;
                    List<IFeature> list_of_features = new List<IFeature>();

                    //nasbiram z tabulek
                    int iend = table_names.Length;
                    int i = 0;
                    for (i = 0; i < iend; i++)
                    {
                        fs = unEdCommonMain.unEdService.get_Table(table_names[i]).SelectFeatures(filter);
                        if ((fs != null) && (fs.Count() > 0))
                        {
                            //add array
                            list_of_features.AddRange(fs);
                        }
                    }
                    List<IFeature> feature_list = null;
                    //projdu výsledky a zkotroluji navaznost
                    if (!unEdCommonMain.GetEnumerableInTheRightOrder(list_of_features, ref feature_list))
                    {
                        if (bMustBeConsistent)
                        {
                            MessageBox.Show(unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_selection_not_consistent"), unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_attention"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            unEdCommonMain.GlobalWriteError(string.Empty, null, string.Format(unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_selection_not_consistent_tables_filters"), string.Join("', '", table_names), filter));
                        }
                    }
                    return feature_list;
                }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:GetLineFeaturesByQueryInTheRightOrder", exception, "");
            }
            return null;
        }

        /**
         * V dane kolekci garantuje, ze prvky budou ponechany v konzistentni podobe
        */
        private static bool GetEnumerableInTheRightOrder(IEnumerable<IFeature> fs, ref List<IFeature> ListOfFeatures)
        {
            try
            {
                if (fs.Count() > 0)
                {
                    List<IFeature> lstOfFeatures = new List<IFeature>();
                    IEnumerable<IFeature> next_fs = null;
                    lstOfFeatures.Add(fs.ElementAtOrDefault(0));
                    bool boolNewValueInPseudoCollection = true;
                    // Example: A runs n1 to n2, B n2 to n3 and C n3 to n4, given as B, C, A. Start
                    // with [B]. A ends at n2, B's start, so it is appended: [B, A]. C starts at
                    // n3, B's end, so it is prepended: [C, B, A]. The next pass finds nothing, and
                    // the count 3 matches.
                    while (boolNewValueInPseudoCollection)
                    {
                        boolNewValueInPseudoCollection = false;
                        //musim projit polozky v poli fs
                        //pro vsechny pripady
                        //vloz na konec
                        next_fs = fs.Where((IFeature ft) =>
                        {
                            return ((!lstOfFeatures.Contains(ft)) && (lstOfFeatures[lstOfFeatures.Count - 1].FromConnection != null) && (lstOfFeatures[lstOfFeatures.Count - 1].FromConnection.IsValid) &&
                            (ft.ToConnection != null) && (ft.ToConnection.IsValid) &&
                            (string.Equals(ft.ToConnection.FeatureTable, lstOfFeatures[lstOfFeatures.Count - 1].FromConnection.FeatureTable)) &&
                            (string.Equals(ft.ToConnection.FeatureID, lstOfFeatures[lstOfFeatures.Count - 1].FromConnection.FeatureID)));
                        });
                        // Where is lazy, so Count and ElementAtOrDefault each rerun the predicate;
                        // the list does not change between them, so both see the same candidates.
                        // Each pass rescans all features with a linear Contains, so the work grows
                        // quickly with large selections.
                        if (next_fs.Count() > 0)
                        {
                            lstOfFeatures.Add(next_fs.ElementAtOrDefault(0));
                            boolNewValueInPseudoCollection = true;
                        }
                        //vloz na zacatek
                        next_fs = fs.Where((IFeature ft) =>
                        {
                            return ((!lstOfFeatures.Contains(ft)) && (lstOfFeatures[0].ToConnection != null) && (lstOfFeatures[0].ToConnection.IsValid) &&
                            (ft.FromConnection != null) && (ft.FromConnection.IsValid) &&
                            (string.Equals(ft.FromConnection.FeatureTable, lstOfFeatures[0].ToConnection.FeatureTable)) &&
                            (string.Equals(ft.FromConnection.FeatureID, lstOfFeatures[0].ToConnection.FeatureID)));
                        });
                        if (next_fs.Count() > 0)
                        {
                            lstOfFeatures.Insert(0, next_fs.ElementAtOrDefault(0));
                            boolNewValueInPseudoCollection = true;
                        }
                    }
                    // A count match is the only test of consistency; a feature enters the chain
                    // once, so a closed loop ends when all of its features are in.
                    if (lstOfFeatures.Count == fs.Count())
                    {                        
                        ListOfFeatures = lstOfFeatures;
                        return true;
                    }
                    else
                    {                        
                        ListOfFeatures = fs.ToList();
                        return false;
                    }
                }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:GetEnumerableInTheRightOrder", exception, "");
            }
            // Empty input ends here: the output list is null and false is returned.
            ListOfFeatures = null;
            return false;
        }


        /**
         * GetFormatedStringByAttributes
         * 
         * Funkce na vstup přebírá:      
        * numeric_body - jedná se o hodnotu, jenž má tvořit jádro textového řetězce
        * body_width - jedná se o délku lomítkového textu, do toho se uloží numeric_body
        * start_text - text, jenž bude před body_width
        * end_text - text, jenž bude za body_width       * 
         * 
         * */
        internal static string GetFormatedStringByAttributes(int numeric_body, int body_width = 0, string start_text = "", string end_text = "")
        {
            // Builds a composite format that uses body_width zeros as the number's custom format.
            // Example: (7, 3, "P", "x") gives format {0}{1:000}{2} and text P007x. Wider numbers
            // are not cut: 12345 with width 3 stays 12345, and -7 gives -007. A width of 0 or less
            // prints the number plainly.
            string strFormula = string.Empty;
            if (body_width > 0)
            {
                for (int i = 0; i < body_width; i++)
                {
                    strFormula += "0";
                }
                strFormula = "{0}{1:" + strFormula + "}{2}";
            }
            else
            {
                strFormula = "{0}{1}{2}";
            }
            return string.Format(strFormula, start_text, numeric_body, end_text);
        }

        /// <summary>
        /// Sets the form's title from key unEd.Common.&lt;form name&gt;.Text, then walks its
        /// top-level controls with UpdateControl, which carries the same form name down into nested
        /// containers. The title is assigned whatever the service returns.
        /// </summary>
        internal static void UpdateLanguageOfForm(ref Form frmForm)
        {
            //zkusim projit pole polozek a prohledat db zda prelozene stringy nemaji nejaepsi  

            frmForm.Text = unEdService.GetLanguageCorrectTextOfItem(string.Format("unEd.Common.{0}.Text", frmForm.Name));
            foreach (Control ctr in frmForm.Controls)
            {
                unEdCommonMain.UpdateControl(frmForm.Name, ctr);
            }
        }

        /// <summary>
        /// Chooses by exact runtime type, so subclasses, such as a control derived from Button, are
        /// not matched and keep their text. Text controls get key
        /// unEd.Common.&lt;form&gt;.&lt;control&gt;.Text and are assigned whatever the service
        /// returns. Group boxes and tab pages are translated and then searched, while plain
        /// containers are only searched. Grids change only text box column headers, and menu strips
        /// and tool strips hand their items to the item updaters below.
        /// </summary>
        internal static void UpdateControl(string form_name, Control c)
        {
            if ((c.GetType() == typeof(Button)) ||
                (c.GetType() == typeof(Label)) ||
                (c.GetType() == typeof(CheckBox)) ||
                (c.GetType() == typeof(RadioButton))
                )
            {
                c.Text = unEdService.GetLanguageCorrectTextOfItem(string.Format("unEd.Common.{0}.{1}.Text", form_name, c.Name));
            }
            else if (
                    (c.GetType() == typeof(GroupBox)) ||
                    (c.GetType() == typeof(TabPage))
                    )
            {
                c.Text = unEdService.GetLanguageCorrectTextOfItem(string.Format("unEd.Common.{0}.{1}.Text", form_name, c.Name));
                foreach (Control ctr in c.Controls)
                {
                    unEdCommonMain.UpdateControl(form_name, ctr);
                }
            }
            else if (
                    (c.GetType() == typeof(Panel)) ||
                    (c.GetType() == typeof(SplitContainer)) ||
                    (c.GetType() == typeof(SplitterPanel)) ||
                    (c.GetType() == typeof(TableLayoutPanel))
                    )
            {
                foreach (Control ctr in c.Controls)
                {
                    unEdCommonMain.UpdateControl(form_name, ctr);
                }
            }
            else if (c.GetType() == typeof(DataGridView))
            {
                foreach (DataGridViewColumn ctrCol in ((DataGridView)c).Columns)
                {
                    if (ctrCol.GetType() == typeof(DataGridViewTextBoxColumn))
                    {
                        ((DataGridViewTextBoxColumn)ctrCol).HeaderText = unEdService.GetLanguageCorrectTextOfItem(string.Format("unEd.Common.{0}.{1}.HeaderText", form_name, ctrCol.Name));
                    }
                }
            }
            else if (c.GetType() == typeof(TabControl))
            {
                foreach (TabPage tp in ((TabControl)c).TabPages)
                {
                    Control ctr = (Control)tp;
                    unEdCommonMain.UpdateControl(form_name, ctr);
                }
            }
            else if ((c.GetType() == typeof(MenuStrip)) || (c.GetType() == typeof(ContextMenuStrip)))
            {
                // MenuStrip and ContextMenuStrip derive from ToolStrip, but the exact type tests
                // send them here and not to the tool strip branch. Only menu items are handled, so
                // separators and other items are skipped.
                int iend = ((ToolStrip)c).Items.Count;
                for (int i = 0; i < iend; i++)
                {
                    if (((ToolStrip)c).Items[i].GetType() == typeof(ToolStripMenuItem))
                    {
                        ToolStripMenuItem tsMenuItem = (ToolStripMenuItem)((ToolStrip)c).Items[i];
                        unEdCommonMain.UpdateMenuItem(form_name, ref tsMenuItem);
                    }
                }
            }
            else if ((c.GetType() == typeof(ToolStrip)) && (0 < ((ToolStrip)c).Items.Count))
            {
                int iend = ((ToolStrip)c).Items.Count;
                for (int i = 0; i < iend; i++)
                {
                    if (((ToolStrip)c).Items[i].GetType() == typeof(ToolStripButton))
                    {
                        ToolStripButton tsButtonItem = (ToolStripButton)((ToolStrip)c).Items[i];
                        unEdCommonMain.UpdateButtonItem(form_name, ref tsButtonItem);
                    }
                    else if (((ToolStrip)c).Items[i].GetType() == typeof(ToolStripLabel))
                    {
                        ToolStripLabel tsLabelItem = (ToolStripLabel)((ToolStrip)c).Items[i];
                        unEdCommonMain.UpdateLabelItem(form_name, ref tsLabelItem);
                    }
                }
            }
        }

        /// <summary>
        /// Text and tool tip are looked up separately, and each is assigned only when the returned
        /// text differs from the key. An item therefore keeps its designer text when the lookup
        /// hands back the key.
        /// </summary>
        internal static void UpdateButtonItem(string form_name, ref ToolStripButton tsb)
        {
            string strWhat = string.Format("unEd.Common.{0}.{1}.Text", form_name, tsb.Name);
            string strReturn = unEdService.GetLanguageCorrectTextOfItem(strWhat);
            if (!string.Equals(strReturn, strWhat))
            {
                tsb.Text = strReturn;
            }

            strWhat = string.Format("unEd.Common.{0}.{1}.ToolTipText", form_name, tsb.Name);
            strReturn = unEdService.GetLanguageCorrectTextOfItem(strWhat);
            if (!string.Equals(strReturn, strWhat))
            {
                tsb.ToolTipText = strReturn;
            }
        }

        internal static void UpdateLabelItem(string form_name, ref ToolStripLabel tsb)
        {
            string strWhat = string.Format("unEd.Common.{0}.{1}.Text", form_name, tsb.Name);
            string strReturn = unEdService.GetLanguageCorrectTextOfItem(strWhat);
            if (!string.Equals(strReturn, strWhat))
            {
                tsb.Text = strReturn;
            }

            strWhat = string.Format("unEd.Common.{0}.{1}.ToolTipText", form_name, tsb.Name);
            strReturn = unEdService.GetLanguageCorrectTextOfItem(strWhat);
            if (!string.Equals(strReturn, strWhat))
            {
                tsb.ToolTipText = strReturn;
            }
        }
        /// <summary>
        /// When the text is translated, the tool tip is cleared, since no tool tip key is looked up
        /// for menu items. Drop-down menu items are updated recursively under the same form name;
        /// separators and other item types are skipped.
        /// </summary>
        public static void UpdateMenuItem(string form_name, ref ToolStripMenuItem tsi)
        {
            string strWhat = string.Format("unEd.Common.{0}.{1}.Text", form_name, tsi.Name);
            string strReturn = unEdService.GetLanguageCorrectTextOfItem(strWhat);
            if (!string.Equals(strReturn, strWhat))
            {
                tsi.Text = strReturn;
                tsi.ToolTipText = string.Empty;
            }
            if (tsi.HasDropDownItems)
            {
                int iend = tsi.DropDownItems.Count;
                for (int i = 0; i < iend; i++)
                {
                    if (tsi.DropDownItems[i].GetType() == typeof(ToolStripMenuItem))
                    {
                        ToolStripMenuItem tsiChild = (ToolStripMenuItem)tsi.DropDownItems[i];
                        unEdCommonMain.UpdateMenuItem(form_name, ref tsiChild);
                    }
                }
            }
        }

        /// <summary>
        /// Shows an open dialog and returns the chosen path in a list: one element on OK, none on
        /// cancel or error. WhatType 1 sets its own title and filter; other values keep the default
        /// title and no filter. The start folder is the service's ActiveDirectory, or the personal
        /// folder when that is empty. With ChangeActiveDirecory, the folder of the chosen file
        /// becomes the new ActiveDirectory.
        /// </summary>
        internal static List<string> ShowOpenFileDialogue(short WhatType, bool ChangeActiveDirecory = true)
        {
            List<string> ListOfStrings = new List<string>();
            try
            {
                OpenFileDialog ofd = new OpenFileDialog();
                ofd.Title = unEdService.GetLanguageCorrectTextOfItem("unEd.Common.open_title");
                ofd.Multiselect = false;
                if (WhatType == 1)
                {
                    ofd.Title = unEdService.GetLanguageCorrectTextOfItem("unEd.Common.open_1_title");
                    ofd.Multiselect = false;
                    ofd.Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.Common.open_1_filter");
                }
                ofd.FilterIndex = 1;
                ofd.CheckFileExists = true;
                if (unEdCommonMain.unEdService.ActiveDirectory.Length > 0)
                {
                    ofd.InitialDirectory = unEdCommonMain.unEdService.ActiveDirectory;
                }
                else
                {
                    ofd.InitialDirectory = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal);
                }
                if (ofd.ShowDialog() == DialogResult.OK)
                {
                    if (ofd.Multiselect)
                    {
                        if (ofd.FileNames.Count() > 0)
                        {
                            int iend = ofd.FileNames.Count();
                            for (int i = 0; i < iend; i++)
                            {
                                ListOfStrings.Add(ofd.FileNames[i]);
                            }
                        }
                        else
                        {
                            ListOfStrings.Add(ofd.FileName);
                        }
                    }
                    else
                    {
                        ListOfStrings.Add(ofd.FileName);
                    }

                    if (ChangeActiveDirecory)
                    {
                        FileInfo fi = new FileInfo(ofd.FileName);
                        unEdCommonMain.unEdService.ActiveDirectory = fi.DirectoryName;
                    }
                }
                ofd.Dispose();
                ofd = null;
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdCommonMain:ShowOpenFileDialogue", exception, "");
            }
            return ListOfStrings;
        }

        /// <summary>
        /// Shows a save dialog with strFileName as the suggested name and returns the chosen path,
        /// or an empty string on cancel. WhatType 0 sets the filter. An exception before the dialog
        /// closes returns the suggested name as passed in.
        /// </summary>
        internal static string ShowSaveFileDialogue(short WhatType, string strFileName = "", bool ChangeActiveDirecory = true)
        {
            SaveFileDialog sfd = null;
            try
            {
                sfd = new SaveFileDialog();
                sfd.Title = unEdService.GetLanguageCorrectTextOfItem("unEd.Common.save_title");
                if (WhatType == 0)
                {
                    sfd.Filter = unEdService.GetLanguageCorrectTextOfItem("unEd.Common.save_0_filter");
                }
                sfd.FilterIndex = 1;
                sfd.CheckFileExists = false;
                if (unEdCommonMain.unEdService.ActiveDirectory.Length > 0)
                {
                    sfd.InitialDirectory = unEdCommonMain.unEdService.ActiveDirectory;
                }
                else
                {
                    sfd.InitialDirectory = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal);
                }

                sfd.FileName = strFileName;

                if (sfd.ShowDialog() == DialogResult.OK)
                {
                    strFileName = sfd.FileName;

                    if (ChangeActiveDirecory)
                    {
                        FileInfo fi = new FileInfo(strFileName);
                        unEdCommonMain.unEdService.ActiveDirectory = fi.DirectoryName;
                    }
                }
                else
                {
                    strFileName = string.Empty;
                }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdObvebexMain:ShowOpenFileDialogue", exception, "");
            }
            finally
            {
                if (sfd != null) sfd.Dispose();
            }
            return strFileName;
        }

        /// <summary>
        /// Builds a small modal form with a text box prefilled from input, OK at x = 200 - 80 - 80
        /// = 40 and Cancel at x = 120 on the same row. Through AcceptButton and CancelButton, Enter
        /// presses OK and Escape presses Cancel. input receives the text box contents even after
        /// Cancel, so callers must check the returned result.
        /// </summary>
        internal static DialogResult ShowInputDialog(string prompt, string title, ref string input)
        {
            //https://stackoverflow.com/questions/17546016/how-can-you-use-prompt-def-from-vb-in-c
            Size size = new Size(200, 70);
            Form inputBox = new Form()
            {
                FormBorderStyle = FormBorderStyle.FixedToolWindow,
                ClientSize = size,
                Text = title,
                StartPosition = FormStartPosition.CenterParent
            };

            TextBox textBox = new TextBox();
            textBox.Size = new Size(size.Width - 10, 23);
            textBox.Location = new Point(5, 5);
            textBox.Text = input;
            inputBox.Controls.Add(textBox);

            Button okButton = new Button();
            okButton.DialogResult = DialogResult.OK;
            okButton.Name = "okButton";
            okButton.Size = new Size(75, 23);
            okButton.Text = "&OK";
            okButton.Location = new Point(size.Width - 80 - 80, 39);
            inputBox.Controls.Add(okButton);

            Button cancelButton = new Button();
            cancelButton.DialogResult = DialogResult.Cancel;
            cancelButton.Name = "cancelButton";
            cancelButton.Size = new Size(75, 23);
            cancelButton.Text = "&Cancel";
            cancelButton.Location = new Point(size.Width - 80, 39);
            inputBox.Controls.Add(cancelButton);

            inputBox.AcceptButton = okButton;
            inputBox.CancelButton = cancelButton;

            DialogResult result = inputBox.ShowDialog();
            input = textBox.Text;
            return result;
        }
    }
}
