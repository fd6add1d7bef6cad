Imports System.Data
Imports sellaTia.TypeLib

Namespace Export

    ''' <summary>
    ''' A project made in code, with the export plug-in created in the loaded main window as the program creates
    ''' it. Sewer: manholes N1 to N3 in a row, circular pipes P1 and P2 between them, catchment C1 draining into
    ''' N1. Water: reservoir R1 (head 120 m) feeding junctions J1 and J2 (elevation 100 m, demands 86.4 and
    ''' 43.2 m3/day) through the pipes W1 and W2, and the domestic inflow Q1 of 8.64 m3/day into J2. Columns are
    ''' the ones the exports read.
    ''' </summary>
    Friend Module ExportProject


        Friend ReadOnly MainForm As unEdMDIForm = MainWindow.Form()
        Friend ReadOnly Plugin As New Global.sellaTia.Export.unEdExport

        ''' <summary> Columns as "name", "name:i" (integer), "name:s" (text) or "name:b" (bytes). </summary>
        Private Function NewTable(name As String, type As enumFeatureType, columns As String) As clsFeatureTable
            CreateNewTable(name, "export", type)
            Dim t As clsFeatureTable = objTables(name)
            t.DataSourceType = enumDataSourceType.unEd
            ConRule_MakeSureIsPossibleToInsert(name)
            For Each c As String In columns.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                Dim nt() As String = c.Split(":"c)
                Dim ct As Type = GetType(Double)
                If nt.Length > 1 Then ct = If(nt(1) = "i", GetType(Integer), If(nt(1) = "b", GetType(Byte()), GetType(String)))
                t.ColumnAdd(New DataColumn(nt(0), ct))
            Next
            Return t
        End Function

        Friend Function AddFeature(table As String, type As enumGraphicObjectType, id As String, values As String, ParamArray xy() As Double) As IFeature
            Dim points As New List(Of unEdPoint)
            For i As Integer = 0 To xy.Length - 1 Step 2
                points.Add(New unEdPoint(xy(i), xy(i + 1), 0))
            Next
            Dim f As IFeature = objFactory.GetNewFeature(objFactory.GetNewGraphicObject(type, points), objTables(table).Features.Count, id)
            objTables(table).FeatureAdd(f)
            SetValues(f.DataRow, values)
            Return f
        End Function

        ''' <summary> Values as "column=value ..."; the column's type converts the text. </summary>
        Friend Sub SetValues(row As DataRow, values As String)
            For Each v As String In values.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                Dim kv() As String = v.Split("="c)
                row(kv(0)) = Convert.ChangeType(kv(1), row.Table.Columns(kv(0)).DataType, Globalization.CultureInfo.InvariantCulture)
            Next
        End Sub

        Friend Sub Connect(f As IFeature, from_table As String, from_id As String, to_table As String, to_id As String)
            If from_id.Length > 0 Then f.FromConnection = objFactory.GetNewFeatureConnection(from_table, from_id)
            f.ToConnection = objFactory.GetNewFeatureConnection(to_table, to_id)
        End Sub

        Friend Sub Build()
            NullProjectObjects()
            Const gis As String = " gis_zdroj_tabulka:s gis_popis_typu:s gis_popis_funkce:s poznamka:s"
            NewTable("k_uzel", enumFeatureType.Point, "dno teren sirka delka c_tvar:i c_system_odvodneni:i poznamka:s")
            NewTable("k_usek", enumFeatureType.Edge, "c_profil_typ:i c_profil_nazev:s sirka vyska c_material:s sklon delka vtok vytok c_system_odvodneni:i poznamka:s")
            For Each t As String In {"k_cerpadlo", "k_preliv", "k_otvor"}
                NewTable(t, enumFeatureType.Edge, "c_vypocet_typ:i c_qh_nazev:s q_konst zap_hladina vyp_hladina uroven_hrany vypocet_hodnota sirka vyska delka c_profil_typ:i c_profil_nazev:s c_system_odvodneni:i poznamka:s")
            Next
            NewTable("povodi", enumFeatureType.Region, "plocha kf obyvatel c_system_odvodneni:i poznamka:s")
            NewTable("uzlovy_vtok", enumFeatureType.Point, "q_konst c_ts_nazev:s c_kategorie:i poznamka:s")
            NewTable("rain_gauge", enumFeatureType.Point, "c_ts_nazev:s")
            NewTable("r_junction", enumFeatureType.Point, "dno teren sirka c_r_cross_section:s")
            NewTable("r_reach", enumFeatureType.Edge, "length")
            NewTable("r_cross_section", enumFeatureType.Edge, "description:s")
            NewTable("c_data", enumFeatureType.ftNonSpatial, "nazev:s typ:i h1:b h2:b h3:b poznamka:s")
            NewTable("c_profil_nazev", enumFeatureType.ftNonSpatial, "nazev:s popis:s sirka vyska")
            NewTable("c_material", enumFeatureType.ftNonSpatial, "nazev:s k n").DataTable.Rows.Add()
            SetValues(objTables("c_material").DataTable.Rows(0), "nazev=beton k=0.0001 n=0.013")
            NewTable("v_uzel", enumFeatureType.Point, "dno potreba koef_prutoku" & gis)
            NewTable("v_nadrz", enumFeatureType.Point, "dno tlak_vyska hloubka_start hloubka_min hloubka_max prumer min_objem" & gis)
            NewTable("v_potrubi", enumFeatureType.Edge, "delka prumer c_material:s mz c_status:i c_typ_uzaver:i vypocet_hodnota" & gis)
            NewTable("v_cerpadlo", enumFeatureType.Edge, "q_konst c_qh_nazev:s rychlost c_ts_nazev:s c_status:i" & gis)
            NewTable("c_kategorie", enumFeatureType.ftNonSpatial, "hodnota:i nazev:s").DataTable.Rows.Add()
            SetValues(objTables("c_kategorie").DataTable.Rows(0), "hodnota=1 nazev=domestic")
            NewTable("control_simple", enumFeatureType.ftNonSpatial, "link:s link_settings:s c_condition:i node:s c_node_status:i node_value time_value:s c_link_status:i")
            NewTable("control_rule_based", enumFeatureType.ftNonSpatial, "rule_id:s rule_line:s")
            NewTable("epanet_settings", enumFeatureType.ftNonSpatial, "calculation_author:i default_pattern:s calc_duration:s calc_step:s pattern_step:s report_step:s demand_multiplier").DataTable.Rows.Add()
            SetValues(objTables("epanet_settings").DataTable.Rows(0), "calculation_author=0 calc_duration=00:00 calc_step=01:00 pattern_step=01:00 report_step=01:00 demand_multiplier=1")

            For i As Integer = 0 To 2
                AddFeature("k_uzel", enumGraphicObjectType.POINT, "N" & (i + 1), String.Format(Globalization.CultureInfo.InvariantCulture, "dno={0} teren={1} sirka=1", 102 - 0.25 * i, 105 - 0.5 * i), 50 * i, 0).SubType = 100
            Next
            For i As Integer = 1 To 2
                Dim p As IFeature = AddFeature("k_usek", enumGraphicObjectType.UsekObjekt, "P" & i, String.Format(Globalization.CultureInfo.InvariantCulture, "c_profil_typ=1 c_profil_nazev=DN300 sirka=0.3 vyska=0.3 c_material=beton delka=50 sklon=5 vtok={0} vytok={1} c_system_odvodneni=2", 102 - 0.25 * (i - 1), 102 - 0.25 * i), 50 * (i - 1), 0, 50 * i, 0)
                Connect(p, "k_uzel", "N" & i, "k_uzel", "N" & (i + 1))
            Next
            Connect(AddFeature("povodi", enumGraphicObjectType.enumPolygon, "C1", "plocha=0.5 kf=0.4 obyvatel=120", 0, 10, 50, 10, 50, 110, 0, 110), "", "", "k_uzel", "N1")

            AddFeature("v_nadrz", enumGraphicObjectType.POINT, "R1", "dno=110 tlak_vyska=120", 0, 200).SubType = 1
            AddFeature("v_uzel", enumGraphicObjectType.POINT, "J1", "dno=100 potreba=86.4", 100, 200)
            AddFeature("v_uzel", enumGraphicObjectType.POINT, "J2", "dno=100 potreba=43.2", 200, 200)
            For Each w As String() In {({"W1", "R1", "v_nadrz", "J1", "0"}), ({"W2", "J1", "v_uzel", "J2", "100"})}
                Dim x As Double = Double.Parse(w(4))
                Connect(AddFeature("v_potrubi", enumGraphicObjectType.UsekObjekt, w(0), "delka=100 prumer=0.15 c_material=beton c_status=1", x, 200, x + 100, 200), w(2), w(1), "v_uzel", w(3))
            Next
            Dim q As IFeature = AddFeature("uzlovy_vtok", enumGraphicObjectType.POINT, "Q1", "q_konst=8.64 c_kategorie=1", 200, 205)
            q.SubType = 1
            Connect(q, "", "", "v_uzel", "J2")
        End Sub

    End Module

End Namespace
