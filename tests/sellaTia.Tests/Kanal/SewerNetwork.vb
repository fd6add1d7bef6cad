Imports System.Data
Imports sellaTia.TypeLib
Imports sellaTia.Brararex.Kanal

Namespace Kanal

    ''' <summary>
    ''' A sewer network drawn in code into the project that New project makes, with the plug-in created in the
    ''' loaded main window as the program creates it: manholes N1 to N4 in a row, the circular pipes P1 to P3
    ''' between them (DN300, 50 m, inverts falling 0.25 m a pipe, so 5 per mille) and a catchment on each pipe.
    ''' </summary>
    Friend Module SewerNetwork

        Friend ReadOnly MainForm As unEdMDIForm = OpenWithPropertiesWindow()

        Private Function OpenWithPropertiesWindow() As unEdMDIForm
            ' The properties window, wired as the main window wires it when it is shown.
            Dim properties As New unEdFrmProperties
            InitialisePropertyGrid(properties.propGrid, properties.lblList)
            Return MainWindow.Form()
        End Function
        Friend ReadOnly Plugin As New sellaTiaObvebexKanal

        Friend Function AddFeature(table As String, type As enumGraphicObjectType, id As String, ParamArray xyz() As Double) As IFeature
            Dim points As New List(Of unEdPoint)
            For i As Integer = 0 To xyz.Length - 1 Step 3
                points.Add(New unEdPoint(xyz(i), xyz(i + 1), xyz(i + 2)))
            Next
            Dim f As IFeature = objFactory.GetNewFeature(objFactory.GetNewGraphicObject(type, points), objTables(table).Features.Count, id)
            objTables(table).FeatureAdd(f)
            Return f
        End Function

        Friend Sub Build()
            MainForm.LoadNewEmptyProject()
            ApplicationInfo.ProjectName = IO.Path.Combine(IO.Path.GetTempPath(), "kanal.h4db")
            Dim material As DataRow = objTables("c_material").DataTable.Rows.Add()
            material("nazev") = "beton"
            material("k") = 0.0015
            material("n") = 0.013
            For i As Integer = 0 To 3
                Dim n As IFeature = AddFeature("k_uzel", enumGraphicObjectType.POINT, "N" & (i + 1), 50 * i, 0, 0)
                n.DataRow("dno") = 102 - 0.25 * i
                n.DataRow("teren") = 105 - 0.5 * i
                n.DataRow("sirka") = 1.0
            Next
            For i As Integer = 1 To 3
                Dim p As IFeature = AddFeature("k_usek", enumGraphicObjectType.UsekObjekt, "P" & i, 50 * (i - 1), 0, 0, 50 * i, 0, 0)
                p.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", "N" & i)
                p.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", "N" & (i + 1))
                For Each v As Object() In {({"c_profil_typ", 1}), ({"sirka", 0.3}), ({"vyska", 0.3}), ({"c_material", "beton"}), ({"c_stav", 1}),
                                           ({"c_system_odvodneni", 2}), ({"c_povodi", "C" & i}), ({"c_stoka", "A"})}
                    p.DataRow(CStr(v(0))) = v(1)
                Next
                Dim c As IFeature = AddFeature("povodi", enumGraphicObjectType.enumPolygon, "C" & i, 50 * (i - 1), 10, 105, 50 * i, 10, 105, 50 * i, 130, 108, 50 * (i - 1), 130, 108)
                c.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", "N" & i)
                c.DataRow("plocha") = 0.1 * i
                c.DataRow("kf") = 0.5
                c.DataRow("c_system_odvodneni") = 2
            Next
        End Sub
    End Module
End Namespace
