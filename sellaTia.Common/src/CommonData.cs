/*
 * A facade over shared static helpers: the constructor sets up the shared service held in
 * unEdCommonMain and then activates the page-setup dictionary. Most methods forward unchanged to
 * unEdCommonMain, unEdCalcTrench, unEdSpreadsheetTableXML or unEdTimeSeries. GetListOfRelationData
 * and IsUserProfileDefined query the service's tables directly, so they rely on the service the
 * constructor creates.
 */
using System;
using System.Collections.Generic;
using System.Data;
using sellaTia.TypeLib;
using sellaTia.Common;
using WeifenLuo.WinFormsUI.Docking;

namespace sellaTia.Common
{
    public class CommonData
    {
        /// <summary>
        /// The service is static and shared, so only the first instance creates it and later
        /// instances reuse it.
        /// </summary>
        public CommonData()
        {
            // Zde proved init
            if (unEdCommonMain.unEdService == null)
            {
                // Creation may leave the service null, hence the check below.
                unEdCommonMain.CreateInstanceOfUnEdService();
                if (unEdCommonMain.unEdService != null)
                {
                    // Settings are loaded only after the service was actually created, never on a
                    // failed attempt.
                    unEdCommonMain.LoadApplicationSettings();
                }
            }

            // This runs on every construction, even when the service already existed or could not
            // be created.
            unEdCommonMain.ActivateDictOfPageSetup();
        }

        // Vytvoreni "relacniho" rozsireni objektu (e.g., SJ nad CS)
        public List<List<double>> CreateNewRelationData(
            enumDataType data_type,
            double data_height,
            double data_invert,
            double data_flow = 0.0 )
        {
            // data_flow defaults to 0.0 when the caller omits it.
            return unEdCommonMain.CreateNewRelationData(data_type, data_height, data_invert, data_flow);
        }

        // Vytvoreni objektovych dat, definujicich geometrii objektu
        public List<List<double>> CreateNewObjectGeometryData(double data_height, double invert_level, double object_width, double object_length)
        {
            return unEdCommonMain.CreateNewObjectGeometryData(data_height, invert_level, object_width, object_length);
        }

        // Vrati relacni zaznam typu ../Common/enumDataType
        public bool GetRelationData(string data_name, enumDataType data_type, ref List<List<double>> data_list)
        {
            // The result and the filled data_list both come from unEdCommonMain.
            return unEdCommonMain.GetRelationData(data_name, data_type, ref data_list);
        }
        public void SetRelationData(string data_name, enumDataType data_type, List<List<double>> data_list)
        {
            unEdCommonMain.SetRelationData(data_name, data_type, data_list);
        }
        /// <summary>
        /// Forwards to unEdCommonMain and returns the index it computes.
        /// </summary>
        public int GetNextObjectIdOfDataTable()  // Zjisti dalsi mozny index zaznamu v tabulce dat
        {
            return unEdCommonMain.GetNextObjectIdOfDataTable();
        }

        public bool IsRelationDataDefined(string data_name, enumDataType data_type)
        {
            return unEdCommonMain.IsRelationDataDefined(data_name, data_type);
        }

        public bool RenameRelationData(string old_data_name, string new_data_name, enumDataType data_type)
        {
            return unEdCommonMain.RenameRelationData(old_data_name, new_data_name, data_type);
        }

        /// <summary>
        /// Returns the names of enabled c_data rows of the given type, or null (not an empty list)
        /// when nothing qualifies.
        /// </summary>
        public List<string> GetListOfRelationData(enumDataType data_type)
        {
            List<string> lst_data = null;
            // The enum is cast to int for the filter, so a type whose numeric value is 3 gives
            // "ENABLED=True AND typ=3".
            DataRow[] drr_data = unEdCommonMain.unEdService.get_Table("c_data").DataTable.Select(String.Format("ENABLED=True AND typ={0}", (int)data_type));

            if (drr_data.Length > 0)
            {
                lst_data = new List<string>();
                for (int i = 0; i <= (drr_data.Length - 1); i++)
                {
                    // Rows with a DBNull name are skipped rather than added as empty strings.
                    if (drr_data[i]["nazev"].GetType() != typeof(System.DBNull))
                    {
                        lst_data.Add(drr_data[i]["nazev"].ToString());
                    }
                }
                // If every matching row had a null name, the list stays empty and the method falls
                // through to null.
                if (lst_data.Count > 0)
                {
                    return lst_data;
                }
            }

            return null;
        }

        public bool GetProfileParameters(string c_profil_nazev, ref double sirka, ref double vyska, ref enumWKBGeometry wkbType, ref double[] x, ref double[] y)
        {
            return unEdCommonMain.GetProfileParameters(c_profil_nazev, ref sirka, ref vyska, ref wkbType, ref x,ref y);
        }

        public void GetProfileShapeWidthAndHeight(double[] x, double[] y, enumWKBGeometry wkbType, ref double width, ref double height)
        {
            unEdCommonMain.GetProfileShapeWidthAndHeight(x, y, wkbType, ref width, ref height);
        }

        public bool GetProfileWidthAndHeight(string c_profil_nazev, ref double sirka, ref double vyska)
        {
            return unEdCommonMain.GetProfileWidthAndHeight(c_profil_nazev, ref sirka, ref vyska);
        }

        public bool IsUserProfileDefined(string profile_name)
        {
            // Returns true only for a named profile with both width (sirka) and height (vyska)
            // filled.
            bool bRes = false;
            // Single quotes are doubled so the name is read as a literal, e.g. a'b becomes
            // nazev='a''b'. A null name is searched as an empty string.
            DataRow[] drr_cprofil = unEdCommonMain.unEdService.get_Table("c_profil_nazev").DataTable.Select(String.Format("nazev='{0}'", (profile_name ?? String.Empty).Replace("'", "''")));
            // Only the first matching row is examined.
            if (drr_cprofil.Length > 0)
            {
               // A row that exists but has a null width or a null height still counts as
               // undefined.
               if ((drr_cprofil[0]["sirka"].GetType() != typeof(System.DBNull)) && (drr_cprofil[0]["vyska"].GetType() != typeof(System.DBNull)))
               {
                   bRes = true;
               }
            }
            return bRes;
        }

        /// <summary>
        /// All trench-pattern values come back through the ref parameters, and the bool comes from
        /// unEdCalcTrench.
        /// </summary>
        public bool GetTrenchPatternParameters(string name, ref string dataset, ref float bedding_coef, ref int haunch_angle, ref float haunch_coef, ref float cover_depth, ref bool trench_support, ref int trench_angle_left, ref int trench_angle_right, ref bool base_fret, ref bool drainage)
        {
            return unEdCalcTrench.GetTrenchPatternParameters(name, ref dataset, ref bedding_coef, ref haunch_angle, ref haunch_coef, ref cover_depth, ref trench_support, ref trench_angle_left, ref trench_angle_right, ref base_fret, ref drainage);
        }

        public bool GetTrenchPatternDataParameters(string dataset, ref List<float> list_dn_max, ref List<float> list_width_add, ref List<float> list_bedding_depth)
        {
            // The three ref lists are filled by unEdCalcTrench for the named dataset.
            return unEdCalcTrench.GetTrenchPatternDataParameters(dataset, ref list_dn_max, ref list_width_add, ref list_bedding_depth);
        }

        public void TrenchesComputation()
        {
            // Starts the trench computation in unEdCalcTrench and returns nothing to the caller.
            unEdCalcTrench.RunTrenchesComputation();
        }

        public enumWKBGeometry GetWKBObjectFromByteArray(ref double[] x, ref double[] y, byte[] byte_array) 
        {
           // Fills x and y from the byte array and returns the geometry type reported by
           // unEdCommonMain.
           return unEdCommonMain.GetWKBObjectFromByteArray(ref x, ref y, byte_array);
        }
        public void SetWKBLineStringToByteArray( double[] x, double[] y, ref int position, ref byte[] byte_array)
        {
            // The last argument is always true here, so callers of this wrapper cannot choose it.
            unEdCommonMain.SetWKBLineStringToByteArray(x, y, ref position, ref byte_array, true);
            return;
        }

        public void ShowSpreadsheetOfDataReport()
        {
            unEdCommonMain.ShowSpreadsheetOfDataReport();
        }

        //Vrati seznam jmen patternu (vsou na file system)
        public void GetListOfDataReportPatterns(ref List<string> ListOfFileNames, ref List<string> ListOfPatternNames)
        {
            unEdCommonMain.GetListOfDataReportPatterns(ref ListOfFileNames, ref ListOfPatternNames);
        }


        /// <summary>
        /// Returns the sheet created by unEdCommonMain so the caller can keep working with it.
        /// </summary>
        public unEdSheet ShowFreeDockedSheetForm()
        {
            return unEdCommonMain.ShowFreeDockedSheetForm();
        }

        public void OpenSpreadsheetReportTable(string strFileName)
        {
            // Opens the file without any filter or names.
            unEdSpreadsheetTableXML.OpenSpreadsheetReportTable(strFileName);
            return;
        }

        public void OpenSpreadsheetReportTable(string strFileName, string[] strArrFilter, string[] strArrNames)
        {
            // Passes the filter and name arrays through unchanged.
            unEdSpreadsheetTableXML.OpenSpreadsheetReportTable(strFileName, strArrFilter, strArrNames);
            return;
        }

        // Vrati formatovany string podle vstupnich parametru
        public string GetFormatedStringByAttributes(int numeric_body, int body_width = 0, string start_text = "", string end_text = "")
        {
            // body_width defaults to 0, and both texts default to empty strings.
            return unEdCommonMain.GetFormatedStringByAttributes(numeric_body, body_width, start_text, end_text);
        }
        // Nacte casovou radu ze souboru do seznamu hodnot X a Y
        public bool OpenFileOfTimeSeries(string sFile, ref List<double> listOfX, ref List<double> listOfY, string strEngineAndTSName = "" )
        {
            // strEngineAndTSName defaults to an empty string. The X and Y lists and the bool
            // result come from unEdTimeSeries.
            return unEdTimeSeries.OpenFileOfTimeSeries(sFile, ref listOfX, ref listOfY, strEngineAndTSName);
        }

    }
}
