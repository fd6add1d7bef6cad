/*
 * Loads a library of named block-rain definitions from an XML file in the user's documents folder,
 * keeps it in memory and writes it back. It also reads and writes the single curve chosen for the
 * rational method in the first row of the "rm_settings" table. Loading walks database,
 * block_rain_set, periodicity and duration elements, and builds for each set a map from
 * periodicity value to a list of (duration, intensity) points. Saving rebuilds the same tree from
 * BlockRainDatabase. The chosen curve is kept in the table as a WKB line string in SHAPE, with its
 * name in nazev_deste. GetDetailedDurationIntensityCurve fits i = B/(t+R)^N through point triples
 * and samples it at 180 one-minute steps, finding N by bisection.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;
using System.Xml;
using sellaTia.Common;
using sellaTia.TypeLib;

namespace sellaTia.Brararex.Hydro
{
    #region BlockRain

    /// <summary>
    /// Definice vlastního bloku deště - rovněž používané metody nutné k ostatním částem modulu
    /// </summary>
    static class sellaTiaObvebexBlockRainMethod
    {
        /// <summary>
        /// Nalezení a nahrání databáze bloků deště k následnému využití při výpočtech metodou kulminačních průtoků (racinonální)
        /// </summary>
        internal static void LoadBlockRainDatabase()
        {
            // The path is built from the personal documents folder. If the file is absent nothing
            // is loaded, and BlockRainDatabase keeps whatever it held before.
            string rainFilePath = Path.Combine(Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "BraraRex 4.x"), "RationalMethod"), "BlockRainDatabase.xml");
            if (File.Exists(rainFilePath))
            {
                XmlDocument blockRainXmlDoc = new XmlDocument();
                // With a null resolver, Load does not fetch external DTDs or entities that the
                // file refers to.
                blockRainXmlDoc.XmlResolver = null;
                blockRainXmlDoc.Load(rainFilePath);
                XmlNode rootNode = blockRainXmlDoc.DocumentElement;
                // string.Equals is an ordinal, case-sensitive comparison, so only a root named
                // exactly "database" is read. Any other file is skipped silently.
                if (string.Equals((rootNode.Name), "database"))
                {
                    XmlNodeList blockRaindefinitions = rootNode.SelectNodes("block_rain_set");
                    if (blockRaindefinitions != null && blockRaindefinitions.Count > 0)
                    {
                        Dictionary<float, List<PointF>> blockRainDefinition = null;
                        int totalDefs = blockRaindefinitions.Count;
                        int currentProgress = 0;
                        for (int i = 0, count = blockRaindefinitions.Count; i < count; i++)
                        {
                            // Integer division keeps progress below 100. For example, with 3 sets
                            // the values reported are 0, 25 and 50.
                            currentProgress = (100 * i) / (totalDefs + 1);
                            sellaTiaObvebexMain.sellaTiaService.ProgressValue(currentProgress);

                            blockRainDefinition = GetFromElemet_BlockRainSet(blockRaindefinitions[i]);
                            // The dictionary is created only when at least one set is found.
                            // Dictionary.Add throws ArgumentException on a repeated name, whether
                            // it is repeated inside the file or already present from an earlier
                            // load.
                            if (BlockRainDatabase == null)
                            {
                                BlockRainDatabase = new Dictionary<string, Dictionary<float, List<PointF>>>();
                            }
                            // If a set has no parsable periodicity, its value is null, and that
                            // entry is saved with no periodicity elements.
                            BlockRainDatabase.Add(GetElementAttributeValue(blockRaindefinitions[i], "name"), blockRainDefinition);
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Returns a map from periodicity value to its parsed curve, or null when there are no
        /// periodicity elements or none of them yields both a curve and a parsable value. A
        /// repeated periodicity value makes Add throw.
        /// </summary>
        private static Dictionary<float, List<PointF>> GetFromElemet_BlockRainSet(XmlNode root)
        {
            if (root != null)
            {
                XmlNodeList periodicityList = root.SelectNodes("periodicity");
                if (periodicityList != null && periodicityList.Count > 0)
                {
                    Dictionary<float, List<PointF>> block_rain_set = null;
                    List<PointF> detailedCurve = null;
                    float perValue = int.MaxValue;
                    for (int i = 0, count = periodicityList.Count; i < count; i++)
                    {
                        detailedCurve = GetFromElemet_ListOfBlockRainDurationIntensityPair(periodicityList[i]);
                        if (detailedCurve != null)
                        {
                            perValue = int.MaxValue;
                            // TryParse overwrites perValue even on failure. A periodicity whose
                            // value does not parse is skipped, and its curve is dropped.
                            if (float.TryParse(sellaTiaObvebexMain.StringToNumber(GetElementAttributeValue(periodicityList[i], "value")), out perValue))
                            {
                                if (block_rain_set == null)
                                {
                                    block_rain_set = new Dictionary<float, List<PointF>>();
                                }
                                block_rain_set.Add(perValue, detailedCurve);
                            }
                        }
                    }
                    return block_rain_set;
                }
            }
            return null;
        }
        /// <summary>
        /// Each duration element gives one point: X from its value attribute and Y from its inner
        /// text. An element is skipped if either number fails to parse. Points keep document order
        /// and are not sorted. The method returns null when no point parses.
        /// </summary>
        private static List<PointF> GetFromElemet_ListOfBlockRainDurationIntensityPair(XmlNode root)
        {
            if (root != null)
            {
                XmlNodeList datasetsList = root.SelectNodes("duration");
                if (datasetsList != null && datasetsList.Count > 0)
                {
                    List<PointF> dataset = null;
                    // PointF is a value type, so each Add stores a copy. Reusing datasetPoint
                    // therefore does not change points already added.
                    PointF datasetPoint = new PointF();
                    float floatValue = 0f;
                    for (int i = 0, count = datasetsList.Count; i < count; i++)
                    {
                        if (float.TryParse(sellaTiaObvebexMain.StringToNumber(GetElementAttributeValue(datasetsList[i], "value")), out floatValue))
                        {
                            datasetPoint.X = floatValue;
                            if (float.TryParse(sellaTiaObvebexMain.StringToNumber(datasetsList[i].InnerText), out floatValue))
                            {
                                datasetPoint.Y = floatValue;
                                if (dataset == null)
                                {
                                    dataset = new List<PointF>();
                                }
                                dataset.Add(datasetPoint);
                            }
                        }
                    }
                    return dataset;
                }
            }
            return null;
        }
        /// <summary>
        /// Returns the named attribute's text, or string.Empty when the node is null, has no
        /// attributes or lacks that attribute. The indexer lookup is reached only when GetNamedItem
        /// finds nothing.
        /// </summary>
        private static string GetElementAttributeValue(XmlNode root, string strAttributeName)
        {
            if (root != null)
            {
                int attCount = root.Attributes.Count;
                if (attCount > 0)
                {
                    XmlNode node = root.Attributes.GetNamedItem(strAttributeName);
                    if (node != null)
                    {
                        return node.InnerText;
                    }
                    else
                    {
                        XmlAttribute attribute = root.Attributes[strAttributeName];
                        if (attribute != null)
                        {
                            return attribute.Value;
                        }
                    }
                }
            }
            return string.Empty;
        }
        /// <summary>
        /// Writes only when the dictionary exists and the file is already on disk. The whole file
        /// is replaced by the in-memory content, with every set given type "0".
        /// </summary>
        internal static void SaveBlockRainDatabase()
        {
            if (BlockRainDatabase != null)
            {
                string rainFilePath = Path.Combine(Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "BraraRex 4.x"), "RationalMethod"), "BlockRainDatabase.xml");
                if (File.Exists(rainFilePath))
                {
                    XmlDocument blockRainXmlDoc = new XmlDocument();
                    XmlDeclaration xmldecl = blockRainXmlDoc.CreateXmlDeclaration("1.0", string.Empty, string.Empty);
                    // The declaration names the system default encoding, and Save writes the file
                    // in that encoding.
                    xmldecl.Encoding = System.Text.Encoding.Default.HeaderName;
                    blockRainXmlDoc.AppendChild(xmldecl);

                    XmlElement rootElement = blockRainXmlDoc.CreateElement("database");
                    blockRainXmlDoc.AppendChild(rootElement);
                    foreach (KeyValuePair<string, Dictionary<float, List<PointF>>> item in BlockRainDatabase)
                    {
                        XmlElement blockRainSetElement = blockRainXmlDoc.CreateElement("block_rain_set");
                        blockRainSetElement.SetAttribute("name", item.Key);
                        blockRainSetElement.SetAttribute("type", "0");
                        FillBlockRainSetElementByPeriodicityList(blockRainXmlDoc, item.Value, ref blockRainSetElement);
                        rootElement.AppendChild(blockRainSetElement);
                    }
                    blockRainXmlDoc.Save(rainFilePath);
                }
            }
        }
        private static void FillBlockRainSetElementByPeriodicityList(XmlDocument xmlDoc, Dictionary<float, List<PointF>> block_rain_set, ref XmlElement root)
        {
            if (block_rain_set == null)
            {
                return;
            }
            foreach (KeyValuePair<float, List<PointF>> item in block_rain_set)
            {
                XmlElement periodicityElement = xmlDoc.CreateElement("periodicity");
                // Numbers are written with the current culture's ToString(). They are read back
                // through StringToNumber and float.TryParse.
                periodicityElement.SetAttribute("value", item.Key.ToString());
                FillPeriodicityElementByDurationValueList(xmlDoc, item.Value, ref periodicityElement);
                root.AppendChild(periodicityElement);
            }
        }
        /// <summary>
        /// duration_value is used without a null check. The loader only stores curves that are not
        /// null.
        /// </summary>
        private static void FillPeriodicityElementByDurationValueList(XmlDocument xmlDoc, List<PointF> duration_value, ref XmlElement root)
        {
            for (int i = 0, count = duration_value.Count; i < count; i++)
            {
                XmlElement durationElement = xmlDoc.CreateElement("duration");
                durationElement.SetAttribute("value", duration_value[i].X.ToString());
                durationElement.InnerText = duration_value[i].Y.ToString();
                root.AppendChild(durationElement);
            }
        }
        /// <summary>
        /// Maps each set name to its periodicity-to-curve map. It stays null until a load finds at
        /// least one set.
        /// </summary>
        internal static Dictionary<string, Dictionary<float, List<PointF>>> BlockRainDatabase = null;
        /// <summary>
        /// Name of the block rain chosen for the rational method. It is read from and written to
        /// nazev_deste in row 0 of rm_settings.
        /// </summary>
        internal static string RationalMethodBlockRainName = string.Empty;
        /// <summary>
        /// Points of the chosen block rain, with X as duration and Y as intensity. It is read from
        /// and written to the SHAPE column of the same row.
        /// </summary>
        internal static List<PointF> RationalMethodBlockRainDefinition = null;

        /// <summary>
        /// Only row 0 is read. Each field is replaced only when its column is not DBNull, so a null
        /// column leaves the previous static value in place.
        /// </summary>
        internal static void LoadBlockRainFromRationalMethodSettings()
        {
            IFeatureTable rm_settings_table = sellaTiaObvebexMain.sellaTiaService.get_Table("rm_settings");
            if (rm_settings_table != null)
            {
                DataTable rmSettingsData = rm_settings_table.DataTable;
                if (rmSettingsData != null && rmSettingsData.Rows.Count > 0)
                {
                    if (!(rmSettingsData.Rows[0]["nazev_deste"] is System.DBNull))
                    {
                        RationalMethodBlockRainName = rmSettingsData.Rows[0]["nazev_deste"].ToString();
                    }

                    if (!(rmSettingsData.Rows[0]["SHAPE"] is System.DBNull))
                    {
                        // The cast expects the SHAPE column to hold a byte array.
                        byte[] shapeBytes = (byte[])rmSettingsData.Rows[0]["SHAPE"];
                        double[] x_array = null;
                        double[] y_array = null;
                        // The curve is stored as WKB geometry, with X as duration and Y as
                        // intensity. Only a result of WKBLineString is accepted. For any other
                        // type, the definition in memory is not replaced.
                        enumWKBGeometry geomType = sellaTiaObvebexMain.CommonData.GetWKBObjectFromByteArray(ref x_array, ref y_array, shapeBytes);
                        //[linestring]
                        if (geomType == enumWKBGeometry.WKBLineString)
                        {
                            RationalMethodBlockRainDefinition = new List<PointF>();
                            // The loop takes its length from x_array and expects y_array to be at
                            // least as long.
                            for (int i = 0, count = x_array.Length; i < count; i++)
                            {
                                RationalMethodBlockRainDefinition.Add(new PointF((float)x_array[i], (float)y_array[i]));
                            }
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Writes only to row 0, adding a blank row first if the table is empty. The curve is
        /// stored only when it has more than two points, the minimum
        /// GetDetailedDurationIntensityCurve needs; otherwise SHAPE is set to DBNull. Changes stay
        /// in the DataTable.
        /// </summary>
        internal static void SaveBlockRainToRationalMethodSettings()
        {
            IFeatureTable rm_settings_table = sellaTiaObvebexMain.sellaTiaService.get_Table("rm_settings");
            if (rm_settings_table != null)
            {
                DataTable rmSettingsData = rm_settings_table.DataTable;
                if (rmSettingsData != null)
                {
                    if (rmSettingsData.Rows.Count < 1)
                    {
                        rmSettingsData.Rows.Add(rmSettingsData.NewRow());
                    }
                    rmSettingsData.Rows[0]["nazev_deste"] = RationalMethodBlockRainName;

                    if (RationalMethodBlockRainDefinition != null && RationalMethodBlockRainDefinition.Count > 2)
                    {
                        int totalLength = RationalMethodBlockRainDefinition.Count;
                        double[] x_array = new double[totalLength];
                        double[] y_array = new double[totalLength];
                        for (int i = 0; i < totalLength; i++)
                        {
                            x_array[i] = RationalMethodBlockRainDefinition[i].X;
                            y_array[i] = RationalMethodBlockRainDefinition[i].Y;
                        }

                        // startPoint starts at 0 and is passed by reference to the WKB writer.
                        int startPoint = 0;
                        byte[] wbkData = null;
                        sellaTiaObvebexMain.CommonData.SetWKBLineStringToByteArray(x_array, y_array, ref startPoint, ref wbkData);
                        // wbkData is expected to be non-null after the call. An empty result
                        // clears SHAPE rather than storing zero bytes.
                        if (wbkData.Length > 0)
                        {
                            rmSettingsData.Rows[0]["SHAPE"] = wbkData;
                        }
                        else
                        {
                            rmSettingsData.Rows[0]["SHAPE"] = System.DBNull.Value;
                        }
                    }
                    else
                    {
                        rmSettingsData.Rows[0]["SHAPE"] = System.DBNull.Value;
                    }
                }
            }
        }
        /// <summary>
        /// Vrací detailní křivku k zadanému trojbodovému intervalu[start, středový, konec] 
        /// Detailní křivka je vždy 180 bodů, kde každý bod odpovídá další minutě
        /// </summary>
        internal static List<PointF> GetDetailedDurationIntensityCurve(List<PointF> dip)
        {
            // Fewer than three points gives null. The first triple sets all 180 minutes. Each
            // later triple (i, i+1, i+2) then overwrites Y for minutes in (t_i, t_{i+1}], and the
            // last triple also covers every minute after t_{i+1}. Example with points at 5, 10,
            // 20, 60 and 120 min: minutes 1–10 come from triple 0, 11–20 from triple 1, and 21–180
            // from triple 2.
            if (dip != null && dip.Count > 2)
            {
                List<PointF> detaliedCurve = GetDetailedDurationIntensityCurve(dip[0], dip[1], dip[2]);
                if (dip.Count > 3)
                {
                    PointF detItem;
                    List<PointF> tmpCurve = null;
                    int detailes = detaliedCurve.Count;
                    for (int i = 1, count = dip.Count - 2; i < count; i++)
                    {
                        tmpCurve = GetDetailedDurationIntensityCurve(dip[i], dip[i + 1], dip[i + 2]);
                        if (tmpCurve != null && tmpCurve.Count == detailes)
                        {
                            for (int b = 0; b < detailes; b++)
                            {
                                // Only Y is replaced. X stays the minute index from the first
                                // curve, which matches tmpCurve because both are sampled at
                                // minutes 1 to 180.
                                if (dip[i].X < tmpCurve[b].X)
                                {
                                    if (tmpCurve[b].X <= dip[i + 1].X)
                                    {
                                        detItem = detaliedCurve[b];
                                        detItem.Y = tmpCurve[b].Y;
                                        detaliedCurve[b] = detItem;
                                    }
                                    else
                                    {
                                        // count - 1 is the index of the last triple. Only that
                                        // triple extends past its middle point, so minutes beyond
                                        // the last middle time are not left on an earlier fit.
                                        if (i == (count - 1))
                                        {
                                            detItem = detaliedCurve[b];
                                            detItem.Y = tmpCurve[b].Y;
                                            detaliedCurve[b] = detItem;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                return detaliedCurve;
            }
            return null;
        }
        /// <summary>
        /// Vrací detailní křivku k zadanému trojbodovému intervalu[start, středový, konec], 
        /// Detailní křivka je vždy 180 bodů, kde každý bod odpovídá další minutě
        /// </summary>
        internal static List<PointF> GetDetailedDurationIntensityCurve(PointF dip01, PointF dip02, PointF dip03)
        {
            // The fit is i(t) = B/(t+R)^N through (t1,i1), (t2,i2) and the exponent chosen by
            // GetReinholdsExponent. The loop below samples it at t = 1..180.
            double parB = 0;
            double parR = 0;
            double NN = 0;
            double tmpFloat = 0;
            double intensityRatio = 0;
            // Both ratios are taken relative to the first intensity.
            if (dip01.Y > 0)
            {
                tmpFloat = dip03.Y / dip01.Y;
                intensityRatio = dip02.Y / dip01.Y;
            }
            // NN is chosen so that the curve through the first two points also passes through the
            // third. The two intensity ratios are passed in the order (i3/i1, i2/i1), and the
            // support function takes them as (intensity_ratio3, intensity_ratio2). If dip01.Y is 0, both ratios stay 0.
            GetReinholdsExponent(ref NN, dip01, dip02, tmpFloat, intensityRatio);
            // Equating i1(t1+R)^N with i2(t2+R)^N gives t1+R = r^(1/N)(t2+R), where r = i2/i1.
            // Solving for R yields this expression.
            if (NN > 0)
            {
                parR = ((dip02.X * Math.Pow(intensityRatio, 1 / NN)) - dip01.X) / (1 - Math.Pow(intensityRatio, 1 / NN));
            }
            // B = i1(t1+R)^N makes the curve pass through the first point. Abs keeps Math.Pow real
            // when t1+R is negative.
            parB = dip01.Y * Math.Pow(Math.Abs(dip01.X + parR), NN);
            List<PointF> detailedData = new List<PointF>();
            // X is the minute number from 1 to 180. When t+R is negative its absolute value is
            // used. A zero power leaves Y at 0 instead of dividing by zero.
            for (int i = 1; i < 181; i++)
            {
                PointF tmpPnt = new PointF(i, 0);
                if ((i + parR) < 0)
                {
                    tmpFloat = Math.Pow((Math.Abs(i + parR)), NN);
                    if (tmpFloat != 0)
                    {
                        tmpPnt.Y = (float)(parB / tmpFloat);
                    }
                }
                else
                {
                    tmpFloat = Math.Pow((i + parR), NN);
                    if (tmpFloat != 0)
                    {
                        tmpPnt.Y = (float)(parB / tmpFloat);
                    }
                }

                detailedData.Add(tmpPnt);
            }
            return detailedData;
        }
        /// <summary>
        /// Bisection for the exponent on the interval [0.3, 1.5], stopping once the interval width
        /// is at most 1e-5; 1.2 halved 17 times is below that, so it ends well before the 100000
        /// cap. NN holds the last midpoint. If the support function has the same sign at both ends,
        /// Z1 keeps moving up and NN ends near 1.5.
        /// </summary>
        private static void GetReinholdsExponent(ref double NN, PointF dip01, PointF dip02, double intensity_ratio3, double intensity_ratio2)
        {
            double EPS = 0.00001;
            double Z1 = 0.3;
            double Z2 = 1.5;
            int i = 0;
            do
            {
                i = i + 1;
                NN = (Z1 + Z2) / 2;
                if ((Math.Abs(Z2 - Z1) - EPS) <= 0)
                {
                    break;
                }
                else
                {
                    // A sign change between Z1 and the midpoint means the root lies in the lower
                    // half, so Z2 moves down. Otherwise the lower half is discarded.
                    if (ReinholdsExponentSupportFunction(Z1, dip01, dip02, intensity_ratio3, intensity_ratio2) * ReinholdsExponentSupportFunction(NN, dip01, dip02, intensity_ratio3, intensity_ratio2) <= 0)
                        Z2 = NN;
                    else
                        Z1 = NN;
                }
            }
            while (i < 100000);
        }

        /// <summary>
        /// Evaluated at a trial exponent, this returns a value whose sign tells the bisection which
        /// half of the interval to keep.
        /// </summary>
        private static double ReinholdsExponentSupportFunction(double exponent, PointF dip01, PointF dip02, double intensity_ratio3, double intensity_ratio2)
        {
            double tmpFloat = 0;
            // tmpFloat = t1 * r2^(1/N), where r2 is i2/i1 (intensity_ratio2).
            tmpFloat = dip01.X * Math.Pow(intensity_ratio2, (1f / exponent));
            // Returns r3^(1/N) * (t2 - t1 * r2^(1/N)) - t1 * r2^(1/N), where r3 is i3/i1 (intensity_ratio3).
            // Its root is the exponent NN.
            tmpFloat = Math.Pow(intensity_ratio3, (1f / exponent)) * (dip02.X - tmpFloat) - tmpFloat;
            return tmpFloat;
        }
    } //class sellaTiaObvebexBlockRainMethod
    #endregion
} //namespace sellaTia.Brararex.Hydro
