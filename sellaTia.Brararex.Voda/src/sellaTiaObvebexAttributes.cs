/*
 * Reads and writes the attribute columns of network features (nodes, tanks, pipes and pumps)
 * through each feature's DataRow, and builds the text of the long_prof_info labels for them. Each
 * getter checks the column for DBNull, converts the value, and sends any exception to
 * unEdObvebexMain.GlobalWriteError. Name-valued codes are resolved through code-list tables
 * fetched with unEdObvebexMain.unEdService.get_Table and filtered with DataTable.Select. The label
 * builders call the getters, show a sentinel as 0, and fill a localized format string from
 * UpdateLanguageOfTextItem. Setters only assign to the in-memory row; nothing here saves it, and
 * no call order is required.
 */
using System;
using sellaTia.TypeLib;

namespace sellaTia.Brararex.Voda {
    /// <summary>
    /// Static accessors over the DataRow of a network feature. Getters catch and log any failure
    /// and return a sentinel: NULL_VALUE (int.MaxValue) for numbers, String.Empty for text, null
    /// for features. Setters turn that sentinel, or an empty or null string, into DBNull, so a
    /// value read and written back round-trips DBNull unchanged.
    /// </summary>
    internal static class sellaTiaObvebexAttributes {
        // celociselna hodnota nastavovana v atributech, ktera odpovida stavu NULL v polich obvebex ENV
        public const int NULL_VALUE = int.MaxValue;

        /// <summary>
        /// Reads the integer code in "c_stav". An unknown column name makes the DataRow indexer
        /// throw ArgumentException, which the catch logs, so a schema without the column also reads
        /// as NULL_VALUE.
        /// </summary>
        internal static int GetNodeState(IFeature uzel) {
            try {
                // A DBNull field skips conversion and falls through to the sentinel. A value that
                // cannot be converted is logged and also yields NULL_VALUE, so callers cannot tell
                // a missing value from a bad one.
                if (uzel.DataRow["c_stav"].GetType() != typeof(DBNull)) {
                    // If the column holds a fractional number, Convert.ToInt32 rounds half to
                    // even, e.g. 2.5 gives 2 and 3.5 gives 4. A non-numeric string throws
                    // FormatException and goes to the catch.
                    return Convert.ToInt32(uzel.DataRow["c_stav"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeState", e);
            }
            // Reached both when the field is DBNull and after a caught exception.
            return NULL_VALUE;
        }
        /// <summary>
        /// Passing NULL_VALUE, which is also the default, clears the field to DBNull, so
        /// int.MaxValue itself can never be stored.
        /// </summary>
        internal static void SetNodeState(ref IFeature uzel, int value = NULL_VALUE) {
            // The comparison is exact, so only int.MaxValue itself clears the field; 0 and
            // negative codes are written as given. The setter has no try/catch, so a failing row
            // assignment, such as an unknown column, reaches the caller. The ref parameter is
            // never reassigned.
            if (value != NULL_VALUE) uzel.DataRow["c_stav"] = value;
            else uzel.DataRow["c_stav"] = DBNull.Value;
        }

        internal static double GetNodeElevation(IFeature uzel) {
            // Each floating-point accessor redeclares the sentinel locally as int.MaxValue
            // converted to its own type, so comparisons with the callers' "== int.MaxValue" checks
            // stay exact. 2147483647 is exactly representable as a double.
            const double NULL_VALUE = int.MaxValue;
            try {
                if (uzel.DataRow["dno"].GetType() != typeof(DBNull)) {
                    // A stored value of exactly 2147483647 converts to the same double as the
                    // sentinel, so the caller sees it the same way as DBNull.
                    return Convert.ToDouble(uzel.DataRow["dno"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeElevation", e);
            }
            return NULL_VALUE;
        }
        /// <summary>
        /// The default is int.MaxValue widened to double, so calling SetNodeElevation(ref f) with
        /// no value clears "dno", the same as passing the sentinel.
        /// </summary>
        internal static void SetNodeElevation(ref IFeature uzel, double value = int.MaxValue) {
            const double NULL_VALUE = int.MaxValue;
            // Example: 250.0 is stored as is. 2147483647.0 stores DBNull, and a later
            // GetNodeElevation returns 2147483647.0 again through its DBNull branch.
            if (value != NULL_VALUE) uzel.DataRow["dno"] = value;
            else uzel.DataRow["dno"] = DBNull.Value;
        }

        /// <summary>
        /// Reads "teren" in the same way as elevation. Both label builders and nothing else in this
        /// class call it.
        /// </summary>
        internal static double GetNodeTerrain(IFeature uzel) {
            const double NULL_VALUE = int.MaxValue;
            try {
                if (uzel.DataRow["teren"].GetType() != typeof(DBNull)) {
                    return Convert.ToDouble(uzel.DataRow["teren"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeTerrain", e);
            }
            return NULL_VALUE;
        }
        internal static void SetNodeTerrain(ref IFeature uzel, double value = int.MaxValue) {
            const double NULL_VALUE = int.MaxValue;
            if (value != NULL_VALUE) uzel.DataRow["teren"] = value;
            else uzel.DataRow["teren"] = DBNull.Value;
        }

        /// <summary>
        /// Reads "pretlak" with no Columns.Contains check. Unlike the report getters further down,
        /// a missing column is therefore logged before the sentinel is returned.
        /// </summary>
        internal static double GetNodeDesiredOverpressure(IFeature uzel) {
            const double NULL_VALUE = int.MaxValue;
            try {
                if (uzel.DataRow["pretlak"].GetType() != typeof(DBNull)) {
                    return Convert.ToDouble(uzel.DataRow["pretlak"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeDesiredOverpressure", e);
            }
            return NULL_VALUE;
        }
        internal static void SetNodeDesiredOverpressure(ref IFeature uzel, double value = int.MaxValue) {
            const double NULL_VALUE = int.MaxValue;
            if (value != NULL_VALUE) uzel.DataRow["pretlak"] = value;
            else uzel.DataRow["pretlak"] = DBNull.Value;
        }

        /// <summary>
        /// GetTankTotalHead reads the same "tlak_vyska" column directly for subtype 1 and checks
        /// that the column exists, which this getter does not.
        /// </summary>
        internal static double GetNodeDesiredPressureHeight(IFeature uzel) {
            const double NULL_VALUE = int.MaxValue;
            try {
                if (uzel.DataRow["tlak_vyska"].GetType() != typeof(DBNull)) {
                    return Convert.ToDouble(uzel.DataRow["tlak_vyska"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeDesiredPressureHeight", e);
            }
            return NULL_VALUE;
        }
        /// <summary>
        /// Writing the sentinel clears "tlak_vyska". For a subtype 1 tank, GetTankTotalHead then
        /// returns 0.0.
        /// </summary>
        internal static void SetNodeDesiredPressureHeight(ref IFeature uzel, double value = int.MaxValue) {
            const double NULL_VALUE = int.MaxValue;
            if (value != NULL_VALUE) uzel.DataRow["tlak_vyska"] = value;
            else uzel.DataRow["tlak_vyska"] = DBNull.Value;
        }

        internal static float GetNodeStationing(IFeature uzel) {
            // For float, int.MaxValue rounds to 2147483648f. The getter and setter share this
            // constant and still match each other, but a caller testing the result against
            // int.MaxValue compares it after promotion and should keep using this float constant.
            const float NULL_VALUE = int.MaxValue;
            try {
                if (uzel.DataRow["staniceni"].GetType() != typeof(DBNull)) {
                    // Convert.ToSingle keeps only float precision. A stored 0.1 comes back as the
                    // nearest float, which reads 0.100000001490116 when widened back to double.
                    return Convert.ToSingle(uzel.DataRow["staniceni"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeStationing", e);
            }
            return NULL_VALUE;
        }
        /// <summary>
        /// The float default is the same rounded value as the local constant, so a call with no
        /// value clears "staniceni".
        /// </summary>
        internal static void SetNodeStationing(ref IFeature uzel, float value = int.MaxValue) {
            const float NULL_VALUE = int.MaxValue;
            if (value != NULL_VALUE) uzel.DataRow["staniceni"] = value;
            else uzel.DataRow["staniceni"] = DBNull.Value;
        }

        /// <summary>
        /// Returns the code-list name for the stored code, not the code itself. SetNodePressureZone
        /// takes that name back and stores the matching code.
        /// </summary>
        internal static string GetNodePressureZone(IFeature uzel) {
            try {
                if (uzel.DataRow["c_tlakove_pasmo"].GetType() != typeof(DBNull)) {
                    // A stored code that Convert cannot turn into an int throws here. The catch
                    // logs it and the method returns String.Empty.
                    int hodnota = Convert.ToInt32(uzel.DataRow["c_tlakove_pasmo"]);
                    // Only ENABLED rows count, and the name is returned only when exactly one row
                    // matches. A disabled code, an unknown code or a duplicate code all give
                    // String.Empty, the same as DBNull.
                    System.Data.DataRow[] rows = unEdObvebexMain.unEdService.get_Table("c_tlakove_pasmo").DataTable.Select(string.Format("ENABLED=true AND hodnota={0}", hodnota.ToString()));
                    // Example: stored code 3 with one enabled row where hodnota=3 returns that
                    // row's "nazev". With two enabled rows for 3, the method falls through to
                    // String.Empty.
                    if (rows.Length == 1) {
                        return Convert.ToString(rows[0]["nazev"]);   // vyhledani spravneho retezce z ciselniku
                    }
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodePressureZone", e);
            }
            return String.Empty;
        }
        /// <summary>
        /// An empty or null name clears the code; a non-empty name must resolve through the code
        /// list.
        /// </summary>
        internal static void SetNodePressureZone(ref IFeature uzel, string value = "") {
            // This setter has no try/catch, so a failure in get_Table or Select reaches the
            // caller, unlike in the getter.
            if (value != null && value.Length > 0) {
                // Single quotes are doubled because the name is embedded in a DataTable.Select
                // filter literal. If the name matches no enabled row, or more than one, the field
                // is left unchanged, not cleared.
                System.Data.DataRow[] rows = unEdObvebexMain.unEdService.get_Table("c_tlakove_pasmo").DataTable.Select(string.Format("ENABLED=true AND nazev='{0}'", value.Replace("'", "''")));
                if (rows.Length == 1) {
                    // The code is copied from the code-list row's "hodnota" cell as an object,
                    // without any conversion here.
                    uzel.DataRow["c_tlakove_pasmo"] = rows[0]["hodnota"];  // vyhledani cisla v ciselniku, obsahujici value
                }
            } else uzel.DataRow["c_tlakove_pasmo"] = DBNull.Value;  // prazdny retezec, nastaven DBNull
        }

        internal static string GetNodeDistrict(IFeature uzel) {
            try {
                if (uzel.DataRow["c_oblast"].GetType() != typeof(DBNull)) {
                    // The code is converted to int before the lookup, so the filter receives a
                    // plain integer literal, such as hodnota=7.
                    int hodnota = Convert.ToInt32(uzel.DataRow["c_oblast"]);
                    // The district lookup follows the same rules as the pressure zone: enabled
                    // rows only, and exactly one match required.
                    System.Data.DataRow[] rows = unEdObvebexMain.unEdService.get_Table("c_oblast").DataTable.Select(string.Format("ENABLED=true AND hodnota={0}", hodnota.ToString()));
                    if (rows.Length == 1) {
                        return Convert.ToString(rows[0]["nazev"]);   // vyhledani spravneho retezce z ciselniku
                    }
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeDistrict", e);
            }
            return String.Empty;
        }
        internal static void SetNodeDistrict(ref IFeature uzel, string value = "") {
            if (value != null && value.Length > 0) {
                // An unknown or ambiguous district name leaves the current value in place; only an
                // empty or null string clears it.
                System.Data.DataRow[] rows = unEdObvebexMain.unEdService.get_Table("c_oblast").DataTable.Select(string.Format("ENABLED=true AND nazev='{0}'", value.Replace("'", "''")));
                if (rows.Length == 1) {
                    // Only a single enabled match changes the field. GetNodeDistrict on the same
                    // row then resolves the copied code back to this name.
                    uzel.DataRow["c_oblast"] = rows[0]["hodnota"];  // vyhledani cisla v ciselniku, obsahujici value
                }
            } else uzel.DataRow["c_oblast"] = DBNull.Value;  // prazdny retezec, nastaven DBNull
        }

        /// <summary>
        /// A year stored as 0 is returned as 0. Only DBNull or a caught error gives NULL_VALUE.
        /// </summary>
        internal static int GetNodeBuildingYear(IFeature uzel) {
            try {
                if (uzel.DataRow["rok"].GetType() != typeof(DBNull)) {
                    return Convert.ToInt32(uzel.DataRow["rok"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeBuildingYear", e);
            }
            return NULL_VALUE;
        }
        internal static void SetNodeBuildingYear(ref IFeature uzel, int value = NULL_VALUE) {
            if (value != NULL_VALUE) uzel.DataRow["rok"] = value;
            else uzel.DataRow["rok"] = DBNull.Value;
        }

        /// <summary>
        /// A stored empty string and DBNull both come back as String.Empty, so the caller cannot
        /// tell them apart.
        /// </summary>
        internal static string GetNodeNote(IFeature uzel) {
            try {
                if (uzel.DataRow["poznamka"].GetType() != typeof(DBNull)) {
                    return Convert.ToString(uzel.DataRow["poznamka"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeNote", e);
            }
            return String.Empty;
        }
        internal static void SetNodeNote(ref IFeature uzel, string value = "") {
            // Empty and null notes are both stored as DBNull, and GetNodeNote maps DBNull back to
            // String.Empty.
            if (value != null && value.Length > 0) uzel.DataRow["poznamka"] = value;
            else uzel.DataRow["poznamka"] = DBNull.Value;
        }

        /// <summary>
        /// Reads "potreba" as a double with the usual sentinel. Stored 0.0 is a real value and is
        /// not treated as missing.
        /// </summary>
        internal static double GetNodeDemand(IFeature uzel) {
            const double NULL_VALUE = int.MaxValue;
            try {
                if (uzel.DataRow["potreba"].GetType() != typeof(DBNull)) {
                    return Convert.ToDouble(uzel.DataRow["potreba"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeDemand", e);
            }
            return NULL_VALUE;
        }
        /// <summary>
        /// Writing the sentinel, or omitting the value, clears "potreba". Any other double,
        /// including 0.0, is stored as is.
        /// </summary>
        internal static void SetNodeDemand(ref IFeature uzel, double value = int.MaxValue) {
            const double NULL_VALUE = int.MaxValue;
            if (value != NULL_VALUE) uzel.DataRow["potreba"] = value;
            else uzel.DataRow["potreba"] = DBNull.Value;
        }

        internal static string GetNodeDemandPattern(IFeature uzel) {
            try {
                if (uzel.DataRow["c_potreba_vzor"].GetType() != typeof(DBNull)) {
                    // The raw stored code is returned as a string with no code-list lookup, unlike
                    // the pressure zone and district.
                    return Convert.ToString(uzel.DataRow["c_potreba_vzor"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeDemandPattern", e);
            }
            return String.Empty;
        }
        /// <summary>
        /// The value is assigned as a string. Any conversion that the column's type needs happens
        /// on assignment, outside any try/catch, so a failure reaches the caller.
        /// </summary>
        internal static void SetNodeDemandPattern(ref IFeature uzel, string value = "") {
            if (value != null && value.Length > 0) uzel.DataRow["c_potreba_vzor"] = value;
            else uzel.DataRow["c_potreba_vzor"] = DBNull.Value;
        }

        /// <summary>
        /// Reads "koef_prutoku" with no column check, so a schema without it is logged and gives
        /// the sentinel.
        /// </summary>
        internal static double GetNodeFlowCoeff(IFeature uzel) {
            const double NULL_VALUE = int.MaxValue;
            try {
                if (uzel.DataRow["koef_prutoku"].GetType() != typeof(DBNull)) {
                    return Convert.ToDouble(uzel.DataRow["koef_prutoku"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeFlowCoeff", e);
            }
            return NULL_VALUE;
        }
        internal static void SetNodeFlowCoeff(ref IFeature uzel, double value = int.MaxValue) {
            const double NULL_VALUE = int.MaxValue;
            if (value != NULL_VALUE) uzel.DataRow["koef_prutoku"] = value;
            else uzel.DataRow["koef_prutoku"] = DBNull.Value;
        }

        /// <summary>
        /// Reads "prumer", the same column name that GetPipeDiameter reads on pipe rows.
        /// </summary>
        internal static double GetNodeValveDiameter(IFeature uzel) {
            const double NULL_VALUE = int.MaxValue;
            try {
                if (uzel.DataRow["prumer"].GetType() != typeof(DBNull)) {
                    return Convert.ToDouble(uzel.DataRow["prumer"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeValveDiameter", e);
            }
            return NULL_VALUE;
        }
        internal static void SetNodeValveDiameter(ref IFeature uzel, double value = int.MaxValue) {
            const double NULL_VALUE = int.MaxValue;
            if (value != NULL_VALUE) uzel.DataRow["prumer"] = value;
            else uzel.DataRow["prumer"] = DBNull.Value;
        }

        /// <summary>
        /// Reads "vypocet_hodnota" in the same way as the other double getters, and
        /// SetNodeCompValue clears it with the same sentinel.
        /// </summary>
        internal static double GetNodeCompValue(IFeature uzel) {
            const double NULL_VALUE = int.MaxValue;
            try {
                if (uzel.DataRow["vypocet_hodnota"].GetType() != typeof(DBNull)) {
                    return Convert.ToDouble(uzel.DataRow["vypocet_hodnota"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeCompValue", e);
            }
            return NULL_VALUE;
        }
        internal static void SetNodeCompValue(ref IFeature uzel, double value = int.MaxValue) {
            const double NULL_VALUE = int.MaxValue;
            if (value != NULL_VALUE) uzel.DataRow["vypocet_hodnota"] = value;
            else uzel.DataRow["vypocet_hodnota"] = DBNull.Value;
        }

        /// <summary>
        /// Reads "c_status" as an int. As with "c_stav", a fractional stored number is rounded by
        /// Convert.ToInt32.
        /// </summary>
        internal static int GetNodeValveStatus(IFeature uzel) {
            try {
                if (uzel.DataRow["c_status"].GetType() != typeof(DBNull)) {
                    return Convert.ToInt32(uzel.DataRow["c_status"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeValveStatus", e);
            }
            return NULL_VALUE;
        }
        /// <summary>
        /// Only int.MaxValue clears "c_status". Every other int, including 0, is stored.
        /// </summary>
        internal static void SetNodeValveStatus(ref IFeature uzel, int value = NULL_VALUE) {
            if (value != NULL_VALUE) uzel.DataRow["c_status"] = value;
            else uzel.DataRow["c_status"] = DBNull.Value;
        }

        internal static double GetNodePressureLevel_Report(IFeature uzel) {
            const double NULL_VALUE = int.MaxValue;
            try {
                // Result columns may be absent from the table schema, so existence is checked
                // first; a missing column returns the sentinel without logging.
                if (uzel.DataRow.Table.Columns.Contains("rpt_vyska") && uzel.DataRow["rpt_vyska"].GetType() != typeof(DBNull)) {
                    return Convert.ToDouble(uzel.DataRow["rpt_vyska"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodePressureLevel_Report", e);
            }
            return NULL_VALUE;
        }
        /// <summary>
        /// Uses the same column check as the report value. The max and min columns are checked
        /// separately, so either can be present without the other.
        /// </summary>
        internal static double GetNodePressureLevel_SimulationMax(IFeature uzel) {
            const double NULL_VALUE = int.MaxValue;
            try {
                if (uzel.DataRow.Table.Columns.Contains("sim_vyska_max") && uzel.DataRow["sim_vyska_max"].GetType() != typeof(DBNull)) {
                    return Convert.ToDouble(uzel.DataRow["sim_vyska_max"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodePressureLevel_SimulationMax", e);
            }
            return NULL_VALUE;
        }
        /// <summary>
        /// This is the minimum counterpart. A missing "sim_vyska_min" column returns the sentinel
        /// silently, while a value that cannot be converted is logged.
        /// </summary>
        internal static double GetNodePressureLevel_SimulationMin(IFeature uzel) {
            const double NULL_VALUE = int.MaxValue;
            try {
                if (uzel.DataRow.Table.Columns.Contains("sim_vyska_min") && uzel.DataRow["sim_vyska_min"].GetType() != typeof(DBNull)) {
                    return Convert.ToDouble(uzel.DataRow["sim_vyska_min"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodePressureLevel_SimulationMin", e);
            }
            return NULL_VALUE;
        }

        /// <summary>
        /// Builds a one-line label for a node from its ID, subtype name, elevation and terrain. Any
        /// error is logged and gives String.Empty.
        /// </summary>
        internal static string GetNodeLongProfInfo(IFeature uzel) {
            try {
                // A missing elevation or terrain is shown as 0 in the label, not as the sentinel.
                double zemni_uroven = GetNodeElevation(uzel);
                // This also turns a stored elevation of exactly 2147483647 into 0, because the
                // value equals the sentinel.
                if (zemni_uroven == int.MaxValue) zemni_uroven = 0;
                double teren = GetNodeTerrain(uzel);
                if (teren == int.MaxValue) teren = 0;
                // The label uses the subtype name only when exactly one code-list row matches and
                // its name is not DBNull; zero or several matches fall back to the format without
                // a type name.
                System.Data.DataRow[] rows = unEdObvebexMain.unEdService.get_Table("c_v_uzel_subtype").DataTable.Select(string.Format("hodnota={0}", uzel.SubType.ToString()));
                // The null check on rows comes before Length, so a null result takes the fallback
                // format without an exception.
                if (rows != null && rows.Length == 1 && rows[0]["nazev"].GetType() != typeof(DBNull)) {
                    string uzel_typ = Convert.ToString(rows[0]["nazev"]);
                    // The format receives {0} the ID, {1} the subtype name, {2} elevation and {3}
                    // terrain. If the localized text has a placeholder beyond its arguments,
                    // string.Format throws FormatException, which is logged and gives
                    // String.Empty.
                    return string.Format(unEdObvebexMain.UpdateLanguageOfTextItem("long_prof_info_1"), uzel.sellaTiaID, uzel_typ, zemni_uroven, teren);
                } else return string.Format(unEdObvebexMain.UpdateLanguageOfTextItem("long_prof_info_2"), uzel.sellaTiaID, zemni_uroven, teren);
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeLongProfInfo", e);
            }
            return String.Empty;
        }

        /// <summary>
        /// The head depends on SubType: for 1 it is "tlak_vyska"; for 2 it is elevation plus
        /// "hloubka_start", each missing part counted as 0. Any other subtype returns 0.0, not the
        /// sentinel. Example: elevation 250.0 with hloubka_start 4.5 gives 254.5.
        /// </summary>
        internal static double GetTankTotalHead(IFeature uzel) {
            // The sentinel is returned only from the catch. A successful call returns 0.0 rather
            // than the sentinel even when every input is missing.
            const double NULL_VALUE = int.MaxValue;
            try {
                double vyska = 0.0;
                // SubType is compared with the literals 1 and 2. No code list is consulted here.
                if (uzel.SubType == 1) {
                    if (uzel.DataRow.Table.Columns.Contains("tlak_vyska") && uzel.DataRow["tlak_vyska"].GetType() != typeof(DBNull)) {
                        vyska = Convert.ToDouble(uzel.DataRow["tlak_vyska"]);
                    }
                } else if (uzel.SubType == 2) {
                    // GetNodeElevation logs and swallows its own failures, so a bad "dno" becomes
                    // 0 here and never reaches this catch.
                    double zemni_uroven = GetNodeElevation(uzel);
                    if (zemni_uroven == int.MaxValue) zemni_uroven = 0;
                    if (uzel.DataRow.Table.Columns.Contains("hloubka_start") && uzel.DataRow["hloubka_start"].GetType() != typeof(DBNull)) {
                        vyska = Convert.ToDouble(uzel.DataRow["hloubka_start"]);
                    }
                    // Example: elevation missing and hloubka_start 4.5 give 0 + 4.5 = 4.5.
                    // Elevation 250.0 with no hloubka_start gives 250.0.
                    vyska = zemni_uroven + vyska;
                }
                return vyska;
            } catch (Exception e) {
                // The log tag says GetTankPressureLevel although the method is GetTankTotalHead,
                // so search logs by that tag.
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetTankPressureLevel", e);
            }
            return NULL_VALUE;
        }

        /// <summary>
        /// Works like GetNodeLongProfInfo and uses the same long_prof_info_1 and long_prof_info_2
        /// texts. Only the subtype name comes from "c_v_nadrz_subtype".
        /// </summary>
        internal static string GetTankLongProfInfo(IFeature uzel) {
            try {
                double zemni_uroven = GetNodeElevation(uzel);
                if (zemni_uroven == int.MaxValue) zemni_uroven = 0;
                double teren = GetNodeTerrain(uzel);
                if (teren == int.MaxValue) teren = 0;
                // This subtype filter has no ENABLED condition, unlike the pressure zone and
                // district lookups, so a disabled code-list row still supplies a name.
                System.Data.DataRow[] rows = unEdObvebexMain.unEdService.get_Table("c_v_nadrz_subtype").DataTable.Select(string.Format("hodnota={0}", uzel.SubType.ToString()));
                if (rows != null && rows.Length == 1 && rows[0]["nazev"].GetType() != typeof(DBNull)) {
                    string uzel_typ = Convert.ToString(rows[0]["nazev"]);
                    return string.Format(unEdObvebexMain.UpdateLanguageOfTextItem("long_prof_info_1"), uzel.sellaTiaID, uzel_typ, zemni_uroven, teren);
                } else return string.Format(unEdObvebexMain.UpdateLanguageOfTextItem("long_prof_info_2"), uzel.sellaTiaID, zemni_uroven, teren);
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetTankLongProfInfo", e);
            }
            return String.Empty;
        }

        /// <summary>
        /// Reads "vtok" with no column check, so a row without the column logs the error and
        /// returns the sentinel.
        /// </summary>
        internal static double GetSewerPipeUpstreamInvert(IFeature usek) {
            const double NULL_VALUE = int.MaxValue;
            try {
                if (usek.DataRow["vtok"].GetType() != typeof(DBNull)) {
                    return Convert.ToDouble(usek.DataRow["vtok"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetSewerPipeUpstreamInvert", e);
            }
            return NULL_VALUE;
        }

        internal static double GetSewerPipeDownstreamInvert(IFeature usek) {
            const double NULL_VALUE = int.MaxValue;
            try {
                if (usek.DataRow["vytok"].GetType() != typeof(DBNull)) {
                    // Reads "vytok" with the same DBNull check and conversion as the upstream
                    // invert.
                    return Convert.ToDouble(usek.DataRow["vytok"]);
                }
            } catch (Exception e) {
                // The log tag names the upstream method, so downstream failures are logged under
                // that name.
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetSewerPipeUpstreamInvert", e);
            }
            return NULL_VALUE;
        }

        /// <summary>
        /// Follows FromConnection to the feature it names: first the table given by FeatureTable,
        /// then get_Feature with FeatureID.
        /// </summary>
        internal static IFeature GetPipeUpstreamNode(IFeature usek) {
            try {
                // A null or invalid connection returns null without logging; callers must handle a
                // null node.
                if (usek.FromConnection != null && usek.FromConnection.IsValid) {
                    // Whatever get_Feature returns is passed straight back. An exception from
                    // get_Table or get_Feature is logged, and the method then returns null.
                    return unEdObvebexMain.unEdService.get_Table(usek.FromConnection.FeatureTable).get_Feature(usek.FromConnection.FeatureID);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeUpstreamNode", e);
            }
            return null;
        }

        /// <summary>
        /// Mirrors GetPipeUpstreamNode over ToConnection, and returns null in the same cases.
        /// </summary>
        internal static IFeature GetPipeDownstreamNode(IFeature usek) {
            try {
                if (usek.ToConnection != null && usek.ToConnection.IsValid) {
                    return unEdObvebexMain.unEdService.get_Table(usek.ToConnection.FeatureTable).get_Feature(usek.ToConnection.FeatureID);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeDownstreamNode", e);
            }
            return null;
        }

        /// <summary>
        /// Reads the diameter in "prumer". GetPipeLongProfInfo multiplies it by 1000 for one of its
        /// two label formats.
        /// </summary>
        internal static double GetPipeDiameter(IFeature usek) {
            const double NULL_VALUE = int.MaxValue;
            try {
                if (usek.DataRow["prumer"].GetType() != typeof(DBNull)) {
                    return Convert.ToDouble(usek.DataRow["prumer"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeDiameter", e);
            }
            return NULL_VALUE;
        }
        internal static void SetPipeDiameter(ref IFeature usek, double value = int.MaxValue) {
            const double NULL_VALUE = int.MaxValue;
            // Only the exact sentinel clears "prumer". A value of 0.0 is stored and later shown as
            // 0 in the label.
            if (value != NULL_VALUE) usek.DataRow["prumer"] = value;
            else usek.DataRow["prumer"] = DBNull.Value;
        }

        /// <summary>
        /// Returns the raw "c_material" value as text, with no code-list lookup.
        /// </summary>
        internal static string GetPipeMaterial(IFeature usek) {
            try {
                if (usek.DataRow["c_material"].GetType() != typeof(DBNull)) {
                    return Convert.ToString(usek.DataRow["c_material"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeMaterial", e);
            }
            return String.Empty;
        }
        internal static void SetPipeMaterial(ref IFeature usek, string value = "") {
            // Unlike the node setters, a null value throws NullReferenceException here; this
            // setter has no try/catch.
            if (value.Length > 0) usek.DataRow["c_material"] = value;
            else usek.DataRow["c_material"] = DBNull.Value;
        }

        internal static double GetPipeLength(IFeature usek) {
            const double NULL_VALUE = int.MaxValue;
            try {
                if (usek.DataRow["delka"].GetType() != typeof(DBNull)) {
                    // Example: "delka" 120.5 returns 120.5 without touching the geometry.
                    return Convert.ToDouble(usek.DataRow["delka"]);
                }
                // A DBNull length is not written back here; it is measured from the polyline
                // vertices on every call, so an empty "delka" still gives a real length. Only an
                // exception in either step yields NULL_VALUE.
                return unEdObvebexMain.LengthOfPolyline(usek.GraphicObject.Vertexes);
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeLength", e);
            }
            return NULL_VALUE;
        }
        /// <summary>
        /// Clearing "delka" through the default value makes GetPipeLength compute the length from
        /// the polyline on every later read.
        /// </summary>
        internal static void SetPipeLength(ref IFeature usek, double value = int.MaxValue) {
            const double NULL_VALUE = int.MaxValue;
            if (value != NULL_VALUE) usek.DataRow["delka"] = value;
            else usek.DataRow["delka"] = DBNull.Value;
        }

        /// <summary>
        /// Returns the raw "c_rad" value as text. A stored empty string reads the same as DBNull.
        /// </summary>
        internal static string GetPipeWaterMainName(IFeature usek) {
            try {
                if (usek.DataRow["c_rad"].GetType() != typeof(DBNull)) {
                    return Convert.ToString(usek.DataRow["c_rad"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeWaterMainName", e);
            }
            return String.Empty;
        }
        /// <summary>
        /// The feature is not passed by ref here, unlike the other setters; the write still goes to
        /// the same DataRow.
        /// </summary>
        internal static void SetPipeWaterMainName(IFeature usek, string value = "") {
            // A null value throws NullReferenceException from value.Length, and there is no
            // try/catch, so the exception reaches the caller.
            if (value.Length > 0) usek.DataRow["c_rad"] = value;
            else usek.DataRow["c_rad"] = DBNull.Value;
        }

        /// <summary>
        /// Returns "c_profil_nazev" as text. Nothing in this class writes it.
        /// </summary>
        internal static string GetPipeProfileName(IFeature usek) {
            try {
                if (usek.DataRow["c_profil_nazev"].GetType() != typeof(DBNull)) {
                    return Convert.ToString(usek.DataRow["c_profil_nazev"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeProfileName", e);
            }
            return String.Empty;
        }

        /// <summary>
        /// Uses the same column-checked pattern as the node report getters, applied to the pipe
        /// result column "rpt_prutok".
        /// </summary>
        internal static double GetPipeFlow_Report(IFeature uzel) {
            const double NULL_VALUE = int.MaxValue;
            try {
                if (uzel.DataRow.Table.Columns.Contains("rpt_prutok") && uzel.DataRow["rpt_prutok"].GetType() != typeof(DBNull)) {
                    return Convert.ToDouble(uzel.DataRow["rpt_prutok"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeFlow_Report", e);
            }
            return NULL_VALUE;
        }
        /// <summary>
        /// A schema without "sim_prutok_max" returns the sentinel without a log entry. A value that
        /// cannot be converted is logged.
        /// </summary>
        internal static double GetPipeFlow_SimulationMax(IFeature uzel) {
            const double NULL_VALUE = int.MaxValue;
            try {
                if (uzel.DataRow.Table.Columns.Contains("sim_prutok_max") && uzel.DataRow["sim_prutok_max"].GetType() != typeof(DBNull)) {
                    return Convert.ToDouble(uzel.DataRow["sim_prutok_max"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeFlow_SimulationMax", e);
            }
            return NULL_VALUE;
        }
        /// <summary>
        /// This is the minimum counterpart of the flow maximum and handles a missing column and
        /// DBNull in the same way.
        /// </summary>
        internal static double GetPipeFlow_SimulationMin(IFeature uzel) {
            const double NULL_VALUE = int.MaxValue;
            try {
                if (uzel.DataRow.Table.Columns.Contains("sim_prutok_min") && uzel.DataRow["sim_prutok_min"].GetType() != typeof(DBNull)) {
                    return Convert.ToDouble(uzel.DataRow["sim_prutok_min"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeFlow_SimulationMin", e);
            }
            return NULL_VALUE;
        }

        /// <summary>
        /// Reads the reported velocity from "rpt_rychlost" and checks the column first.
        /// </summary>
        internal static double GetPipeVelocity_Report(IFeature uzel) {
            const double NULL_VALUE = int.MaxValue;
            try {
                if (uzel.DataRow.Table.Columns.Contains("rpt_rychlost") && uzel.DataRow["rpt_rychlost"].GetType() != typeof(DBNull)) {
                    return Convert.ToDouble(uzel.DataRow["rpt_rychlost"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeVelocity_Report", e);
            }
            return NULL_VALUE;
        }
        /// <summary>
        /// Reads "sim_rychlost_max" after checking that the column exists. A missing column gives
        /// the sentinel silently.
        /// </summary>
        internal static double GetPipeVelocity_SimulationMax(IFeature uzel) {
            const double NULL_VALUE = int.MaxValue;
            try {
                if (uzel.DataRow.Table.Columns.Contains("sim_rychlost_max") && uzel.DataRow["sim_rychlost_max"].GetType() != typeof(DBNull)) {
                    return Convert.ToDouble(uzel.DataRow["sim_rychlost_max"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeVelocity_SimulationMax", e);
            }
            return NULL_VALUE;
        }
        /// <summary>
        /// Reads "sim_rychlost_min" in the same way. It is independent of the maximum column.
        /// </summary>
        internal static double GetPipeVelocity_SimulationMin(IFeature uzel) {
            const double NULL_VALUE = int.MaxValue;
            try {
                if (uzel.DataRow.Table.Columns.Contains("sim_rychlost_min") && uzel.DataRow["sim_rychlost_min"].GetType() != typeof(DBNull)) {
                    return Convert.ToDouble(uzel.DataRow["sim_rychlost_min"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeVelocity_SimulationMin", e);
            }
            return NULL_VALUE;
        }

        /// <summary>
        /// Reads the reported loss from "rpt_ztrata" and checks the column first, like the other
        /// report getters.
        /// </summary>
        internal static double GetPipeLoss_Report(IFeature uzel) {
            const double NULL_VALUE = int.MaxValue;
            try {
                if (uzel.DataRow.Table.Columns.Contains("rpt_ztrata") && uzel.DataRow["rpt_ztrata"].GetType() != typeof(DBNull)) {
                    return Convert.ToDouble(uzel.DataRow["rpt_ztrata"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeLoss_Report", e);
            }
            return NULL_VALUE;
        }
        /// <summary>
        /// Reads "sim_ztrata_max" after checking that the column exists. DBNull and a missing
        /// column both give the sentinel.
        /// </summary>
        internal static double GetPipeLoss_SimulationMax(IFeature uzel) {
            const double NULL_VALUE = int.MaxValue;
            try {
                if (uzel.DataRow.Table.Columns.Contains("sim_ztrata_max") && uzel.DataRow["sim_ztrata_max"].GetType() != typeof(DBNull)) {
                    return Convert.ToDouble(uzel.DataRow["sim_ztrata_max"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeLoss_SimulationMax", e);
            }
            return NULL_VALUE;
        }
        /// <summary>
        /// Reads "sim_ztrata_min" in the same way as the maximum.
        /// </summary>
        internal static double GetPipeLoss_SimulationMin(IFeature uzel) {
            const double NULL_VALUE = int.MaxValue;
            try {
                if (uzel.DataRow.Table.Columns.Contains("sim_ztrata_min") && uzel.DataRow["sim_ztrata_min"].GetType() != typeof(DBNull)) {
                    return Convert.ToDouble(uzel.DataRow["sim_ztrata_min"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeLoss_SimulationMin", e);
            }
            return NULL_VALUE;
        }

        internal static string GetPipeLongProfInfo(IFeature usek) {
            try {
                double dn = GetPipeDiameter(usek);
                // A missing diameter or length becomes 0 for display, so the label shows 0 rather
                // than 2147483647.
                if (dn == int.MaxValue) dn = 0;
                // GetPipeLength falls back to the polyline length, so delka is 0 here only if that
                // measurement also failed or the stored length equals the sentinel.
                double delka = GetPipeLength(usek);
                if (delka == int.MaxValue) delka = 0;
                // As for tanks, the subtype lookup has no ENABLED condition and requires exactly
                // one row with a non-null "nazev".
                System.Data.DataRow[] rows = unEdObvebexMain.unEdService.get_Table("c_v_potrubi_subtype").DataTable.Select(string.Format("hodnota={0}", usek.SubType.ToString()));
                if (rows != null && rows.Length == 1 && rows[0]["nazev"].GetType() != typeof(DBNull)) {
                    string usek_typ = Convert.ToString(rows[0]["nazev"]);
                    // The subtype label multiplies the diameter by 1000 and truncates to int, e.g.
                    // 0.15 gives 150 and 0.1505 also gives 150. The fallback label below passes
                    // the raw double instead, so the two formats receive differently scaled
                    // numbers.
                    return string.Format(unEdObvebexMain.UpdateLanguageOfTextItem("long_prof_info_3"), usek.sellaTiaID, usek_typ, (int)(1000 * dn), delka);
                } else return string.Format(unEdObvebexMain.UpdateLanguageOfTextItem("long_prof_info_4"), usek.sellaTiaID, dn, delka);
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeLongProfInfo", e);
            }
            return String.Empty;
        }

        /// <summary>
        /// Reads the constant flow in "q_konst". GetPumpLongProfInfo shows a missing value as 0.
        /// </summary>
        internal static double GetPumpFlow(IFeature usek) {
            const double NULL_VALUE = int.MaxValue;
            try {
                if (usek.DataRow["q_konst"].GetType() != typeof(DBNull)) {
                    return Convert.ToDouble(usek.DataRow["q_konst"]);
                }
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPumpFlow", e);
            }
            return NULL_VALUE;
        }
        internal static void SetPumpFlow(ref IFeature usek, double value = int.MaxValue) {
            const double NULL_VALUE = int.MaxValue;
            // Only the exact sentinel clears "q_konst". A flow of 0.0 is stored as a real value.
            if (value != NULL_VALUE) usek.DataRow["q_konst"] = value;
            else usek.DataRow["q_konst"] = DBNull.Value;
        }

        /// <summary>
        /// A missing constant flow is shown as 0 in the label. The subtype name is used only on a
        /// single non-null match.
        /// </summary>
        internal static string GetPumpLongProfInfo(IFeature usek) {
            try {
                // GetPumpFlow catches its own errors, so only the lookup or the formatting can
                // reach the catch below.
                double qconst = GetPumpFlow(usek);
                if (qconst == int.MaxValue) qconst = 0;
                // Example: a pump whose subtype has one named row and whose "q_konst" is DBNull
                // gets long_prof_info_5 filled with its ID, that name and 0. A subtype with no row
                // gets long_prof_info_6 with the ID and 0.
                System.Data.DataRow[] rows = unEdObvebexMain.unEdService.get_Table("c_v_cerpadlo_subtype").DataTable.Select(string.Format("hodnota={0}", usek.SubType.ToString()));
                if (rows != null && rows.Length == 1 && rows[0]["nazev"].GetType() != typeof(DBNull)) {
                    string usek_typ = Convert.ToString(rows[0]["nazev"]);
                    return string.Format(unEdObvebexMain.UpdateLanguageOfTextItem("long_prof_info_5"), usek.sellaTiaID, usek_typ, qconst);
                } else return string.Format(unEdObvebexMain.UpdateLanguageOfTextItem("long_prof_info_6"), usek.sellaTiaID, qconst);
            } catch (Exception e) {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPumpLongProfInfo", e);
            }
            return String.Empty;
        }
    }
}
