Imports System.IO
Imports sellaTia.TypeLib

Namespace Start

    ''' <summary>
    ''' The main window as the start makes it: constructed, then loaded (settings, plug-in list, language,
    ''' GDAL), then a project opened the way Project > Open opens the file its dialog returns.
    ''' </summary>
    Public Class StartTests

        Private Class LoadedMainForm
            Inherits unEdMDIForm
            Public Sub New()
                OnLoad(EventArgs.Empty)
                CreateHandle()
            End Sub
        End Class

        <Fact>
        Public Sub MainForm_LoadsItsPlugInList_AndOpensAnXmlProjectMadeByHand()
            Dim before As Integer = ListOfPlugins.Count
            ' not disposed: the plug-ins keep the main window they found
            Dim form As New LoadedMainForm
            ' one plug-in for each DLL that unEdSettings.xml lists, in its order
            Dim listed = XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "unEdSettings.xml")).Root.Element("PlugIns").Elements("item").Select(Function(i) i.Attribute("value").Value)
            Assert.Equal(listed, ListOfPlugins.Skip(before).Select(Function(p) Path.GetFileName(p.GetType.Assembly.Location)))
            Assert.True(bGDALUsable)

            ApplicationInfo.ProjectName = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "tests", "data", "start_network.xml")
            form.OpenApplicationInfoProjectName()

            Assert.Equal({4, 2}, {objTables("nodes").Features.Count, objTables("pipes").Features.Count})
            Assert.Equal(enumFeatureType.Edge, objTables("pipes").FeatureType)
            Assert.Equal({60.0, 30.0}, {objTables("nodes").Feature("N2").GraphicObject.Vertex(0).X, objTables("nodes").Feature("N2").GraphicObject.Vertex(0).Y})
            Assert.Equal("N2", objTables("pipes").Feature("P2").FromConnection.FeatureID)
            ' its map window is open in the main window the loaders find, showing both tables
            Dim main As unEdMDIForm = CType(System.Windows.Forms.Application.OpenForms("unEdMDIForm"), unEdMDIForm)
            Dim plan As unEdFrmPlan = main.dockPanel.Documents.OfType(Of unEdFrmPlan)().Single(Function(p) p.PlanName = "Network")
            Assert.Equal({"pipes", "nodes"}, objPlans(plan.PlanName).Canvas.Tables.Select(Function(t) t.Name))
        End Sub

        ''' <summary>
        ''' New project of the BRARAREX product loads its template: the plug-ins' tables, code lists, settings row,
        ''' relations and rules, and a map window showing the network.
        ''' </summary>
        <Fact>
        Public Sub NewProject_HoldsThePlugInsTablesRelationsAndRules()
            Dim main As unEdMDIForm = MainWindow.Form()
            main.LoadNewEmptyProject()

            Assert.Equal({"kanal", "voda", "river"}, {objTables("k_uzel").DataSet, objTables("v_potrubi").DataSet, objTables("r_reach").DataSet})
            Assert.Equal(GetType(Integer), objTables("povodi").DataTable.Columns("obyvatel").DataType)
            Assert.Equal(1, objTables("epanet_settings").DataTable.Rows.Count)
            Dim service As New unEdServis
            Dim rel_table As String = ""
            service.GetRelationDefinitionForFeatureTableSubType("v_uzel", rel_table, "", "")
            Assert.Equal("c_v_uzel_subtype", rel_table)
            ' every edge table between manholes has its rule, so the plug-ins find it among the sewer's line tables
            Dim sewer_lines = service.GetListOfSystemFeatureTableNames("kanal").Where(Function(t) objTables(t).FeatureType = enumFeatureType.Edge)
            Assert.Equal({"k_usek", "k_cerpadlo", "k_preliv", "k_otvor"}, sewer_lines)
            Dim plan As unEdFrmPlan = main.dockPanel.Documents.OfType(Of unEdFrmPlan)().Single()
            Assert.Contains("k_usek", objPlans(plan.PlanName).Canvas.Tables.Select(Function(t) t.Name))
        End Sub

    End Class

End Namespace
