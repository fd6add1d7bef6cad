/*
 * Reads and writes attribute columns in the DataRow of each feature it is given: catchments, rain
 * gauges, node inflows, direction vectors and nodes. Missing values are mapped between DBNull and
 * in-memory sentinels. Numeric getters return Int32.MaxValue for a DBNull cell, and numeric
 * setters write DBNull when given that same value, so a getter's result can go straight into the
 * matching setter without a missing value becoming a real number. String accessors do the same
 * with the empty string. A few methods do more: they follow a feature's ToConnection to fetch the
 * linked feature from the shared sellaTiaService tables, or translate district codes and names
 * through the "c_oblast" lookup table, logging failures through GlobalWriteError instead of
 * throwing.
 */
using System;

namespace sellaTia.Brararex.Hydro
{
    /// <summary>
    /// Every member is static and keeps no state of its own; each method works only on the feature
    /// passed in, plus sellaTiaObvebexMain.sellaTiaService for lookups. Column names are hard-coded
    /// strings, so a column absent from a feature's DataRow makes the indexer throw.
    /// </summary>
    internal static class sellaTiaObvebexAttributes
    {
        //Vychozi hodnota pro celociselne promenne

                public const int NULL_VALUE = Int32.MaxValue;



                //#POVODI#



                #region Vlastnosti povodi



        #region System odvodneni

        internal static Int32 GetCatchmentNetType(global::sellaTia.TypeLib.IFeature catchment)
        {
            //Vrací Int32.MaxValue < --------------------- není definováno

            if (!(catchment.DataRow["c_system_odvodneni"] is System.DBNull))
                return Convert.ToInt32(catchment.DataRow["c_system_odvodneni"]);
            else
                return NULL_VALUE;
        }
        /// <summary>
        /// Integer setter for c_system_odvodneni. Omitting value uses the default Int32.MaxValue,
        /// which equals NULL_VALUE and so clears the column to DBNull. As a result the sentinel
        /// itself can never be stored as a real code.
        /// </summary>
        internal static void SetCatchmentNetType(global::sellaTia.TypeLib.IFeature catchment, Int32 value = Int32.MaxValue)
        {
            // This test mirrors the getter, which returns NULL_VALUE for DBNull, so reading a
            // missing value and writing it back keeps it missing.
            if (value != NULL_VALUE)
                catchment.DataRow["c_system_odvodneni"] = value;
            else
                catchment.DataRow["c_system_odvodneni"] = System.DBNull.Value;
        }

        #endregion
        #region Stav

        /// <summary>
        /// Convert.ToInt32 accepts any convertible cell type, so a numeric column of another width
        /// still yields an int. A DBNull cell gives NULL_VALUE, which callers must check before
        /// using the result as a state code.
        /// </summary>
        internal static Int32 GetCatchmentState(global::sellaTia.TypeLib.IFeature catchment)
        {
            //Vrací int32max < --------------------- není definováno

            if (!(catchment.DataRow["c_stav"] is System.DBNull))
                return Convert.ToInt32(catchment.DataRow["c_stav"]);
            else
                return NULL_VALUE;
        }
        /// <summary>
        /// Passing NULL_VALUE, or no value at all, clears c_stav. Any other int, including 0 or
        /// negatives, is stored as given.
        /// </summary>
        internal static void SetCatchmentState(global::sellaTia.TypeLib.IFeature catchment, Int32 value = Int32.MaxValue)
        {
            if (value != NULL_VALUE)
                catchment.DataRow["c_stav"] = value;
            else
                catchment.DataRow["c_stav"] = System.DBNull.Value;
        }
        #endregion   
        #region Typ zastavby

        /// <summary>
        /// Reads c_zastavba_typ with the same DBNull-to-NULL_VALUE rule as the other integer
        /// getters.
        /// </summary>
        internal static Int32 GetCatchmentTypeOfDevelopment(global::sellaTia.TypeLib.IFeature catchment)
        {
            //Vrací int32max < --------------------- není definováno

            if (!(catchment.DataRow["c_zastavba_typ"] is System.DBNull))
                return Convert.ToInt32(catchment.DataRow["c_zastavba_typ"]);
            else
                return NULL_VALUE;
        }
        /// <summary>
        /// Clears c_zastavba_typ when value equals NULL_VALUE; any other int is written unchanged.
        /// </summary>
        internal static void SetCatchmentTypeOfDevelopment(global::sellaTia.TypeLib.IFeature catchment, Int32 value = Int32.MaxValue)
        {
            if (value != NULL_VALUE)
                catchment.DataRow["c_zastavba_typ"] = value;
            else
                catchment.DataRow["c_zastavba_typ"] = System.DBNull.Value;
        }
        #endregion
        #region Plocha

        /// <summary>
        /// Float getter whose missing-value sentinel is Int32.MaxValue converted to Single. That
        /// conversion rounds to 2147483648, the nearest representable float.
        /// </summary>
        internal static Single GetCatchmentArea(global::sellaTia.TypeLib.IFeature catchment)
        {

            if (!(catchment.DataRow["plocha"] is System.DBNull))
                return Convert.ToSingle(catchment.DataRow["plocha"]);
            else
                return Int32.MaxValue;
        }
        /// <summary>
        /// Both the default and the test use Int32.MaxValue promoted to Single, i.e. 2147483648.
        /// The value GetCatchmentArea returns for a missing area therefore compares equal here and
        /// clears plocha. Any other float, including 0, is stored.
        /// </summary>
        internal static void SetCatchmentArea(global::sellaTia.TypeLib.IFeature catchment, Single value = Int32.MaxValue)
        {
            if (value != Int32.MaxValue)
                catchment.DataRow["plocha"] = value;
            else
                catchment.DataRow["plocha"] = System.DBNull.Value;
        }
        #endregion
        #region Koeficient odtoku

        /// <summary>
        /// Reads kf as Single. The sentinel is Int32.MaxValue as a float, not NaN, so a range check
        /// on the result must exclude it explicitly.
        /// </summary>
        internal static Single GetCatchmentRunoffCoeff(global::sellaTia.TypeLib.IFeature catchment)
        {
            //Vrací Int32.MaxValue < --------------------- není definováno

            if (!(catchment.DataRow["kf"] is System.DBNull))
                return Convert.ToSingle(catchment.DataRow["kf"]);
            else
                return Int32.MaxValue;
        }
        /// <summary>
        /// Same sentinel rule as SetCatchmentArea, applied to kf.
        /// </summary>
        internal static void SetCatchmentRunoffCoeff(global::sellaTia.TypeLib.IFeature catchment, Single value = Int32.MaxValue)
        {
            if (value != Int32.MaxValue)
                catchment.DataRow["kf"] = value;
            else
                catchment.DataRow["kf"] = System.DBNull.Value;
        }
        #endregion
        #region Pocet obyvatel

        /// <summary>
        /// Integer getter for obyvatel. NULL_VALUE marks a DBNull cell, so summing results without
        /// testing for it would add Int32.MaxValue.
        /// </summary>
        internal static Int32 GetCatchmentInhabitant(global::sellaTia.TypeLib.IFeature catchment)
        {
            //Vrací int32max < --------------------- není definováno

            if (!(catchment.DataRow["obyvatel"] is System.DBNull))
                return Convert.ToInt32(catchment.DataRow["obyvatel"]);
            else
                return NULL_VALUE;
        }
        /// <summary>
        /// Writes obyvatel, or DBNull when given NULL_VALUE or no argument.
        /// </summary>
        internal static void SetCatchmentInhabitant(global::sellaTia.TypeLib.IFeature catchment, Int32 value = Int32.MaxValue)
        {
            if (value != NULL_VALUE)
                catchment.DataRow["obyvatel"] = value;
            else
                catchment.DataRow["obyvatel"] = System.DBNull.Value;
        }
        #endregion
        #region Potreba vody

        /// <summary>
        /// Float getter for potreba with the Int32.MaxValue-as-Single sentinel for DBNull.
        /// </summary>
        internal static Single GetCatchmentWaterDemand(global::sellaTia.TypeLib.IFeature catchment)
        {
            //Vrací Int32.MaxValue < --------------------- není definováno

            if (!(catchment.DataRow["potreba"] is System.DBNull))
                return Convert.ToSingle(catchment.DataRow["potreba"]);
            else
                return Int32.MaxValue;
        }
        /// <summary>
        /// Clears potreba when value equals the float form of Int32.MaxValue; otherwise stores
        /// value.
        /// </summary>
        internal static void SetCatchmentWaterDemand(global::sellaTia.TypeLib.IFeature catchment, Single value = Int32.MaxValue)
        {
            if (value != Int32.MaxValue)
                catchment.DataRow["potreba"] = value;
            else
                catchment.DataRow["potreba"] = System.DBNull.Value;
        }
        #endregion

        #region vyska zastavby

        /// <summary>
        /// Reads vyska as Single; a DBNull cell gives the same 2147483648 sentinel as the other
        /// float getters.
        /// </summary>
        internal static Single GetCatchmentDevelopmentHeight(global::sellaTia.TypeLib.IFeature catchment)
        {
            //Vrací Int32.MaxValue < --------------------- není definováno

            if (!(catchment.DataRow["vyska"] is System.DBNull))
                return Convert.ToSingle(catchment.DataRow["vyska"]);
            else
                return Int32.MaxValue;
        }
        /// <summary>
        /// Same float sentinel test as the other Single setters, applied to vyska.
        /// </summary>
        internal static void SetCatchmentDevelopmentHeight(global::sellaTia.TypeLib.IFeature catchment, Single value = Int32.MaxValue)
        {
            if (value != Int32.MaxValue)
                catchment.DataRow["vyska"] = value;
            else
                catchment.DataRow["vyska"] = System.DBNull.Value;
        }
        #endregion
        #region Poznamka

        /// <summary>
        /// Returns String.Empty for DBNull. Otherwise it returns the ToString of whatever the cell
        /// holds, so a non-string column still gives text.
        /// </summary>
        internal static string GetCatchmentNote(global::sellaTia.TypeLib.IFeature catchment)
        {
            if (!(catchment.DataRow["poznamka"] is System.DBNull))
                return catchment.DataRow["poznamka"].ToString();
            else
                return String.Empty;
        }
        /// <summary>
        /// An empty string clears poznamka to DBNull, mirroring the getter. value must not be null,
        /// because its Length is read before anything else.
        /// </summary>
        internal static void SetCatchmentNote(global::sellaTia.TypeLib.IFeature catchment, string value = "")
        {
            if (value.Length > 0)
                catchment.DataRow["poznamka"] = value;
            else
                catchment.DataRow["poznamka"] = System.DBNull.Value;
        }

        #endregion

        #region Pripojeni Povodi ke gridu

        /// <summary>
        /// Resolves the feature this catchment is linked to through ToConnection. Null is returned
        /// without logging when the link is null, reports IsValid false, or names a table that
        /// sellaTiaService.Tables does not hold.
        /// </summary>
        internal static global::sellaTia.TypeLib.IFeature GetCatchmentConnectedNode(global::sellaTia.TypeLib.IFeature catchment)
        {
            try
            {
                if (catchment.ToConnection != null)
                {
                    // IsValid is evaluated before ContainsKey because of the short-circuit &&. An
                    // unknown table name skips get_Table and falls through to the null return.
                    if (catchment.ToConnection.IsValid && sellaTiaObvebexMain.sellaTiaService.Tables.ContainsKey(catchment.ToConnection.FeatureTable))
                    {
                        // The table is looked up by the link's FeatureTable name and the feature
                        // by its FeatureID.
                        return sellaTiaObvebexMain.sellaTiaService.get_Table(catchment.ToConnection.FeatureTable).get_Feature(catchment.ToConnection.FeatureID);
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception from the steps above is logged with this method's name as its
                // source and then falls through to return null. Callers therefore see the same
                // null for errors as for a missing link.
                sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetCatchmentConnectedNode", ex, "");
            }
            return null;
        }
        /// <summary>
        /// Writes a catchment identifier as text into c_povodi of the feature passed, which here is
        /// a pipe rather than a catchment. An empty string clears the column; null must not be
        /// passed because Length is read.
        /// </summary>
        internal static void SetPipeConnectedCatchment(global::sellaTia.TypeLib.IFeature pipe, string value = "")
        {
            if (value.Length > 0)
                pipe.DataRow["c_povodi"] = value;
            else
                pipe.DataRow["c_povodi"] = System.DBNull.Value;
        }
        #endregion
        #region Delka Povodi

        /// <summary>
        /// Reads delka as Single, returning the Int32.MaxValue float sentinel for DBNull.
        /// </summary>
        internal static Single GetCatchmentLength(global::sellaTia.TypeLib.IFeature catchment)
        {
            if (!(catchment.DataRow["delka"] is System.DBNull))
                return Convert.ToSingle(catchment.DataRow["delka"]);
            else
                return Int32.MaxValue;
        }
        /// <summary>
        /// Clears delka when given the float sentinel or no argument.
        /// </summary>
        internal static void SetCatchmentLength(global::sellaTia.TypeLib.IFeature catchment, Single value = Int32.MaxValue)
        {
            if (value != Int32.MaxValue)
                catchment.DataRow["delka"] = value;
            else
                catchment.DataRow["delka"] = System.DBNull.Value;
        }

        #endregion
        #region Sklon Povodi

        /// <summary>
        /// Reads sklon as Single with the usual float sentinel for a DBNull cell.
        /// </summary>
        internal static Single GetCatchmentSlope(global::sellaTia.TypeLib.IFeature catchment)
        {
            if (!(catchment.DataRow["sklon"] is System.DBNull))
                return Convert.ToSingle(catchment.DataRow["sklon"]);
            else
                return Int32.MaxValue;
        }
        /// <summary>
        /// Same clear-on-sentinel rule for sklon. A slope of 0 is a real value and is stored.
        /// </summary>
        internal static void SetCatchmentSlope(global::sellaTia.TypeLib.IFeature catchment, Single value = Int32.MaxValue)
        {
            if (value != Int32.MaxValue)
                catchment.DataRow["sklon"] = value;
            else
                catchment.DataRow["sklon"] = System.DBNull.Value;
        }

        #endregion
        #region Doba koncentrace

        /// <summary>
        /// Reads doba_koncentrace as Single; DBNull gives the float sentinel.
        /// </summary>
        internal static Single GetCatchmentToc(global::sellaTia.TypeLib.IFeature catchment)
        {
            if (!(catchment.DataRow["doba_koncentrace"] is System.DBNull))
                return Convert.ToSingle(catchment.DataRow["doba_koncentrace"]);
            else
                return Int32.MaxValue;
        }
        /// <summary>
        /// Clears doba_koncentrace on the float sentinel; any other value is stored.
        /// </summary>
        internal static void SetCatchmentToc(global::sellaTia.TypeLib.IFeature catchment, Single value = Int32.MaxValue)
        {
            if (value != Int32.MaxValue)
                catchment.DataRow["doba_koncentrace"] = value;
            else
                catchment.DataRow["doba_koncentrace"] = System.DBNull.Value;
        }
        #endregion

        #endregion



        #region Vlastnosti srazkomerne stanice



        #region Nazev TS

        /// <summary>
        /// Returns the rain gauge's c_ts_nazev text, or String.Empty when the cell is DBNull.
        /// </summary>
        internal static string GetRainGaugeTSName(global::sellaTia.TypeLib.IFeature rain_gauge)
        {
            if (!(rain_gauge.DataRow["c_ts_nazev"] is System.DBNull))
                return rain_gauge.DataRow["c_ts_nazev"].ToString();
            else
                return String.Empty;
        }
        /// <summary>
        /// An empty string clears c_ts_nazev; value must be non-null.
        /// </summary>
        internal static void SetRainGaugeTSName(global::sellaTia.TypeLib.IFeature rain_gauge, string value = "")
        {
            if (value.Length > 0)
                rain_gauge.DataRow["c_ts_nazev"] = value;
            else
                rain_gauge.DataRow["c_ts_nazev"] = System.DBNull.Value;
        }
        #endregion
        #region Poznamka

        /// <summary>
        /// Same text read as GetCatchmentNote, applied to a rain gauge feature.
        /// </summary>
        internal static string GetRainGaugeNote(global::sellaTia.TypeLib.IFeature rain_gauge)
        {
            if (!(rain_gauge.DataRow["poznamka"] is System.DBNull))
                return rain_gauge.DataRow["poznamka"].ToString();
            else
                return String.Empty;
        }
        /// <summary>
        /// An empty string clears the rain gauge's poznamka to DBNull.
        /// </summary>
        internal static void SetRainGaugeNote(global::sellaTia.TypeLib.IFeature rain_gauge, string value = "")
        {
            if (value.Length > 0)
                rain_gauge.DataRow["poznamka"] = value;
            else
                rain_gauge.DataRow["poznamka"] = System.DBNull.Value;
        }
        #endregion
        #region Pripojeni srazkomerne stanice do grafu povodi

        /// <summary>
        /// Stores a rain gauge identifier as text in the catchment's sc_raingage column; an empty
        /// string removes the link by writing DBNull.
        /// </summary>
        internal static void SetCatchmentConnectedRaingauge(global::sellaTia.TypeLib.IFeature catchment, string value = "")
        {
            //Pripoji srazkomernou stanici
            if (value.Length > 0)
                catchment.DataRow["sc_raingage"] = value;
            else
                catchment.DataRow["sc_raingage"] = System.DBNull.Value;
        }

        #endregion

        #endregion



        #region Vlastnosti nodeInflow

        #region Pripoji Uzel

        /// <summary>
        /// Same three-step resolution as GetCatchmentConnectedNode: non-null link, IsValid, then a
        /// known table. Here it is applied to a node inflow's ToConnection.
        /// </summary>
        internal static global::sellaTia.TypeLib.IFeature GetNodeInflowConnectedNode(global::sellaTia.TypeLib.IFeature node_inflow)
        {
            try
            {
                if (node_inflow.ToConnection != null)
                {
                    if (node_inflow.ToConnection.IsValid && sellaTiaObvebexMain.sellaTiaService.Tables.ContainsKey(node_inflow.ToConnection.FeatureTable))
                    {
                        return sellaTiaObvebexMain.sellaTiaService.get_Table(node_inflow.ToConnection.FeatureTable).get_Feature(node_inflow.ToConnection.FeatureID);
                    }
                }
            }
            catch (Exception ex)
            {
                // Logs under this method's name and returns null, so errors and missing links look
                // the same to callers.
                sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeInflowConnectedNode", ex, "");
            }
            return null;
        }
        #endregion
        #region Konstantni prutok

        /// <summary>
        /// Reads q_konst as Single, returning the Int32.MaxValue float sentinel when the cell is
        /// DBNull.
        /// </summary>
        internal static Single GetNodeInflowConstantFlow(global::sellaTia.TypeLib.IFeature node_inflow)
        {
            if (!(node_inflow.DataRow["q_konst"] is System.DBNull))
                return Convert.ToSingle(node_inflow.DataRow["q_konst"]);
            else
                return Int32.MaxValue;
        }


        /// <summary>
        /// Clears q_konst when value equals the float sentinel, so a flow of 0 is stored as a real
        /// value.
        /// </summary>
        internal static void SetNodeInflowConstantFlow(global::sellaTia.TypeLib.IFeature node_inflow, Single value = Int32.MaxValue)
        {
            if (value != Int32.MaxValue)
                node_inflow.DataRow["q_konst"] = value;
            else
                node_inflow.DataRow["q_konst"] = System.DBNull.Value;
        }

        #endregion
        #region Casovy vzor

        /// <summary>
        /// Unlike the plain string getters, any exception here is caught and logged, and
        /// String.Empty is returned.
        /// </summary>
        internal static string GetNodeInflowTimePattern(global::sellaTia.TypeLib.IFeature node_inflow)
        {
            try
            {
                // Comparing GetType with typeof(DBNull) tests the same thing as the `is DBNull`
                // checks elsewhere. A null reference in the cell would throw here and be caught
                // below.
                if (node_inflow.DataRow["c_ts_nazev"].GetType() != typeof(System.DBNull))
                {
                    return System.Convert.ToString(node_inflow.DataRow["c_ts_nazev"]);
                }
            }
            catch (Exception ex1)
            {
                // After logging, control reaches the String.Empty return, the same result as for a
                // DBNull cell.
                sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeInflowTimePattern", ex1, "");
            }
            return string.Empty;
        }

        /// <summary>
        /// A null node_inflow is ignored and nothing is written. A null value still throws at its
        /// Length.
        /// </summary>
        internal static void SetNodeInflowTimePattern(global::sellaTia.TypeLib.IFeature node_inflow, string value = "")
        {
            if (node_inflow != null)
            {
                if (value.Length > 0)
                {
                    // A non-empty pattern name is stored verbatim in c_ts_nazev.
                    node_inflow.DataRow["c_ts_nazev"] = value;
                    // Returning here only skips the else branch; the outcome is the same without
                    // it.
                    return;
                }
                else
                {
                    // An empty string clears the time pattern.
                    node_inflow.DataRow["c_ts_nazev"] = System.DBNull.Value;
                }
            }
        }
        #endregion


        #region Kategorie

        /// <summary>
        /// Integer getter for c_kategorie; DBNull gives NULL_VALUE.
        /// </summary>
        internal static Int32 GetNodeInflowCategory(global::sellaTia.TypeLib.IFeature node_inflow)
        {
            //Vrací int32max < --------------------- není definováno

            if (!(node_inflow.DataRow["c_kategorie"] is System.DBNull))
                return Convert.ToInt32(node_inflow.DataRow["c_kategorie"]);
            else
                return NULL_VALUE;
        }
        /// <summary>
        /// Writes c_kategorie, or DBNull for NULL_VALUE or an omitted argument.
        /// </summary>
        internal static void SetNodeInflowCategory(global::sellaTia.TypeLib.IFeature node_inflow, Int32 value = Int32.MaxValue)
        {
            if (value != NULL_VALUE)
                node_inflow.DataRow["c_kategorie"] = value;
            else
                node_inflow.DataRow["c_kategorie"] = System.DBNull.Value;
        }

        #endregion
        #region Stav

        /// <summary>
        /// Reads c_stav of a node inflow with the same NULL_VALUE rule as GetCatchmentState.
        /// </summary>
        internal static Int32 GetNodeInflowState(global::sellaTia.TypeLib.IFeature node_inflow)
        {
            //Vrací int32max < --------------------- není definováno

            if (!(node_inflow.DataRow["c_stav"] is System.DBNull))
                return Convert.ToInt32(node_inflow.DataRow["c_stav"]);
            else
                return NULL_VALUE;
        }
        /// <summary>
        /// Clears the node inflow's c_stav on NULL_VALUE; other ints are stored.
        /// </summary>
        internal static void SetNodeInflowState(global::sellaTia.TypeLib.IFeature node_inflow, Int32 value = Int32.MaxValue)
        {
            if (value != NULL_VALUE)
                node_inflow.DataRow["c_stav"] = value;
            else
                node_inflow.DataRow["c_stav"] = System.DBNull.Value;
        }

        #endregion
        #region Oblast

        /// <summary>
        /// Translates the stored c_oblast code into a district name through the c_oblast lookup
        /// table, considering only rows with ENABLED true.
        /// </summary>
        internal static string GetNodeInflowDistrict(global::sellaTia.TypeLib.IFeature node_inflow)
        {
            try
            {
                if (node_inflow.DataRow["c_oblast"].GetType() != typeof(System.DBNull))
                {
                    // The cell is converted to int first, so the filter below always contains a
                    // plain integer.
                    int code = Convert.ToInt32(node_inflow.DataRow["c_oblast"]);
                    // For example, code 3 builds the filter "ENABLED=true AND hodnota=3", and
                    // DataTable.Select returns the matching rows.
                    System.Data.DataRow[] row = sellaTiaObvebexMain.sellaTiaService.get_Table("c_oblast").DataTable.Select(string.Format("ENABLED=true AND hodnota={0}", code.ToString()));
                    // Exactly one match is required. No match or several matches fall through to
                    // String.Empty, the same result as a DBNull cell.
                    if (row.Length == 1)
                        return Convert.ToString(row[0]["nazev"]);
                }
            }
            catch (Exception ex)
            {
                // A lookup failure, such as a missing table, is logged, and the method then
                // returns String.Empty.
                sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeInflowDistrict", ex, "");
            }

            return string.Empty;
        }
        /// <summary>
        /// Reverse of GetNodeInflowDistrict: finds the enabled lookup row whose nazev equals value
        /// and copies its hodnota into c_oblast. The ref parameter is never reassigned here.
        /// </summary>
        internal static void SetNodeInflowDistrict(ref global::sellaTia.TypeLib.IFeature node_inflow, string value = "")
        {
            if (value != null && value.Length > 0)
            {
                // Each single quote is doubled so that a name containing an apostrophe stays
                // inside the quoted literal of the filter expression.
                System.Data.DataRow[] row = sellaTiaObvebexMain.sellaTiaService.get_Table("c_oblast").DataTable.Select(string.Format("ENABLED=true AND nazev='{0}'", value.Replace("'", "''")));
                // When zero or several rows match, c_oblast is left as it was rather than cleared.
                if (row.Length == 1)
                    node_inflow.DataRow["c_oblast"] = row[0]["hodnota"];
            }
            else
            {
                // A null or empty name clears the district to DBNull.
                node_inflow.DataRow["c_oblast"] = System.DBNull.Value;
            }
        }
        /// <summary>
        /// Returns the district code for a name. NULL_VALUE is returned for a null or empty name,
        /// for anything other than one match, and for a matching row whose hodnota is DBNull.
        /// </summary>
        internal static Int32 GetDistrictCode(string value)
        {
            if ((value != null))
            {
                if (value.Length > 0)
                {
                    // Unlike SetNodeInflowDistrict, this filter uses LIKE and does not restrict to
                    // ENABLED rows, so disabled entries count as matches too.
                    System.Data.DataRow[] row = sellaTiaObvebexMain.sellaTiaService.get_Table("c_oblast").DataTable.Select(string.Format("nazev like '{0}'", value.Replace("'", "''")));
                    // Both uniqueness and a non-DBNull hodnota are required before converting; a
                    // duplicate name yields NULL_VALUE.
                    if (row.Length == 1 && row[0]["hodnota"].GetType() != typeof(System.DBNull))
                        return Convert.ToInt32(row[0]["hodnota"]);
                }
            }
            return NULL_VALUE;
        }
        #endregion
        #region POZNAMKA

        /// <summary>
        /// Returns the node inflow's poznamka text, or String.Empty for DBNull.
        /// </summary>
        internal static string GetNodeInflowNote(global::sellaTia.TypeLib.IFeature node_inflow)
        {
            if (!(node_inflow.DataRow["poznamka"] is System.DBNull))
                return node_inflow.DataRow["poznamka"].ToString();
            else
                return String.Empty;
        }
        /// <summary>
        /// An empty string clears the note; value must be non-null.
        /// </summary>
        internal static void SetNodeInflowNote(global::sellaTia.TypeLib.IFeature node_inflow, string value = "")
        {
            if (value.Length > 0)
                node_inflow.DataRow["poznamka"] = value;
            else
                node_inflow.DataRow["poznamka"] = System.DBNull.Value;
        }

        #endregion

        #endregion



        #region #SMERICE#



        #region Delka
        /// <summary>
        /// Reads the direction vector's length column as Single, with the Int32.MaxValue float
        /// sentinel for DBNull.
        /// </summary>
        internal static Single GetDirectionVectorLength(global::sellaTia.TypeLib.IFeature direction_vector)
        {
            if (!(direction_vector.DataRow["length"] is System.DBNull))
                return Convert.ToSingle(direction_vector.DataRow["length"]);
            else
                return Int32.MaxValue;
        }

        /// <summary>
        /// Clears length on the float sentinel; any other float is stored.
        /// </summary>
        internal static void SetDirectionVectorLength(global::sellaTia.TypeLib.IFeature direction_vector, Single value = Int32.MaxValue)
        {
            if (value != Int32.MaxValue)
                direction_vector.DataRow["length"] = value;
            else
                direction_vector.DataRow["length"] = System.DBNull.Value;
        }
        #endregion
        #region Plocha

        /// <summary>
        /// Reads area as Single; DBNull gives 2147483648.
        /// </summary>
        internal static Single GetDirectionVectorArea(global::sellaTia.TypeLib.IFeature direction_vector)
        {
            if (!(direction_vector.DataRow["area"] is System.DBNull))
                return Convert.ToSingle(direction_vector.DataRow["area"]);
            else
                return Int32.MaxValue;
        }
        /// <summary>
        /// Same sentinel rule for area.
        /// </summary>
        internal static void SetDirectionVectorArea(global::sellaTia.TypeLib.IFeature direction_vector, Single value = Int32.MaxValue)
        {
            if (value != Int32.MaxValue)
                direction_vector.DataRow["area"] = value;
            else
                direction_vector.DataRow["area"] = System.DBNull.Value;
        }
        #endregion
        #region Uhel

        /// <summary>
        /// Reads angle as Single. The sentinel is not a valid angle test, so callers must compare
        /// against Int32.MaxValue explicitly.
        /// </summary>
        internal static Single GetDirectionVectorAngle(global::sellaTia.TypeLib.IFeature direction_vector)
        {
            if (!(direction_vector.DataRow["angle"] is System.DBNull))
                return Convert.ToSingle(direction_vector.DataRow["angle"]);
            else
                return Int32.MaxValue;
        }

        /// <summary>
        /// Clears angle when given the float sentinel or no argument.
        /// </summary>
        internal static void SetDirectionVectorAngle(global::sellaTia.TypeLib.IFeature direction_vector, Single value = Int32.MaxValue)
        {
            if (value != Int32.MaxValue)
                direction_vector.DataRow["angle"] = value;
            else
                direction_vector.DataRow["angle"] = System.DBNull.Value;
        }
        #endregion

        #region ARFStart

        /// <summary>
        /// Reads arf_start as Single with the usual float sentinel.
        /// </summary>
        internal static Single GetDirectionVectorARFStart(global::sellaTia.TypeLib.IFeature direction_vector)
        {
            if (!(direction_vector.DataRow["arf_start"] is System.DBNull))
                return Convert.ToSingle(direction_vector.DataRow["arf_start"]);
            else
                return Int32.MaxValue;
        }
        /// <summary>
        /// Writes arf_start, or DBNull for the sentinel.
        /// </summary>
        internal static void SetDirectionVectorARFStart(global::sellaTia.TypeLib.IFeature direction_vector, Single value = Int32.MaxValue)
        {
            if (value != Int32.MaxValue)
                direction_vector.DataRow["arf_start"] = value;
            else
                direction_vector.DataRow["arf_start"] = System.DBNull.Value;
        }
        #endregion

        #region ARFEnd

        /// <summary>
        /// Reads arf_end as Single with the usual float sentinel.
        /// </summary>
        internal static Single GetDirectionVectorARFEnd(global::sellaTia.TypeLib.IFeature direction_vector)
        {
            if (!(direction_vector.DataRow["arf_end"] is System.DBNull))
                return Convert.ToSingle(direction_vector.DataRow["arf_end"]);
            else
                return Int32.MaxValue;
        }
        /// <summary>
        /// Writes arf_end, or DBNull for the sentinel.
        /// </summary>
        internal static void SetDirectionVectorARFEnd(global::sellaTia.TypeLib.IFeature direction_vector, Single value = Int32.MaxValue)
        {
            if (value != Int32.MaxValue)
                direction_vector.DataRow["arf_end"] = value;
            else
                direction_vector.DataRow["arf_end"] = System.DBNull.Value;
        }
        #endregion

        #endregion


        /// <summary>
        /// Read-only accessor for a node's teren column. It returns Int32.MaxValue as Single, i.e.
        /// 2147483648, when the terrain level is DBNull.
        /// </summary>
        internal static Single GetNodeTerrainLevel(global::sellaTia.TypeLib.IFeature uzel)
        {
            if (!(uzel.DataRow["teren"] is System.DBNull))
                return Convert.ToSingle(uzel.DataRow["teren"]);
            else
                return Int32.MaxValue;
        }
    }
}
