Imports System.Data
Imports sellaTia.TypeLib

Namespace Export

    ''' <summary>
    ''' A project drawn in code into the project that New project makes, with the export plug-in created in the
    ''' loaded main window as the program creates it. Sewer: manholes N1 to N3 in a row, circular pipes P1 and
    ''' P2 between them, catchment C1 draining into N1. Water: reservoir R1 (head 120 m) feeding junctions J1
    ''' and J2 (elevation 100 m, demands 86.4 and 43.2 m3/day) through the pipes W1 and W2, and the domestic
    ''' inflow Q1 of 8.64 m3/day into J2.
    ''' </summary>
    Friend Module ExportProject


        Friend ReadOnly MainForm As unEdMDIForm = MainWindow.Form()
        Friend ReadOnly Plugin As New Global.sellaTia.Export.unEdExport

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
            MainForm.LoadNewEmptyProject()
            SetValues(objTables("c_material").DataTable.Rows.Add(), "nazev=beton k=0.0001 n=0.013")
            SetValues(objTables("c_kategorie").DataTable.Rows.Add(), "hodnota=1 nazev=domestic")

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
