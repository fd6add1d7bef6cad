Imports System.Data
Imports System.Windows.Forms
Imports sellaTia.TypeLib
Imports sellaTia.Brararex.Kanal

Namespace Kanal

    ''' <summary>
    ''' The data check, the node and weir editors and the long profile to a table and to DXF on the network
    ''' of SewerNetwork.
    ''' </summary>
    Public Class KanalDialogueTests

        ''' <summary>
        ''' Raising N3's "dno" to 106.0 puts it above the terrain of 104.0 that the weir test's
        ''' summary gives N3. The assertion compares the whole list of selected ids, so the check
        ''' must select N3 and must not select any other node.
        ''' </summary>
        <Fact>
        Public Sub DataCheckSelectsNodeWithInvertAboveTerrain()
            SewerNetwork.Build()
            sellaTiaService.Table("k_uzel").Feature("N3").DataRow("dno") = 106.0
            Using check As New unEdObvebexDataCheck
                ' The form is shown before its controls are set because Button.PerformClick raises
                ' Click only when the button can be selected, and that needs a visible form. The
                ' same Show-then-PerformClick order is used by every dialogue driven below.
                check.Show()
                check.tcTab.SelectedTab = check.tpNodes
                check.cbNodeInvertToTerrain.Checked = True
                check.cmdApply.PerformClick()
            End Using
            ' The check's result is read back only through the selection flag, with the filter
            ' "SELECTED=True".
            Assert.Equal({"N3"}, sellaTiaService.Table("k_uzel").SelectFeatures("SELECTED=True").Select(Function(n) n.sellaTiaID))
        End Sub

        ''' <summary>
        ''' Two weirs out of the overflow chamber N2 (invert 101.75, terrain 104.5) into N3 (101.5, 104): the crest
        ''' is checked against the chamber, so 104.2 passes and 101.6 fails.
        ''' </summary>
        <Fact>
        Public Sub DataCheckComparesTheWeirCrestWithTheOverflowChamber()
            SewerNetwork.Build()
            ' Subtype 230 is the value the summary calls an overflow chamber. The rational-method
            ' test gives the same value to N3 for its weirs.
            sellaTiaService.Table("k_uzel").Feature("N2").SubType = 230
            ' Each pair holds a weir id and its crest. 104.2 lies between N2's invert 101.75 and
            ' terrain 104.5. 101.6 lies below N2's invert but above N3's invert of 101.5. So W2
            ' can only fail if the crest is compared with the chamber N2 and not with the node
            ' downstream.
            For Each v As Object() In {({"W1", 104.2}), ({"W2", 101.6})}
                ' Both weirs share the same geometry and the same connections, so they differ only
                ' in id and crest.
                Dim weir As IFeature = SewerNetwork.AddFeature("k_preliv", enumGraphicObjectType.UsekObjekt, CStr(v(0)), 50, 0, 0, 100, 10, 0)
                weir.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", "N2")
                weir.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", "N3")
                weir.DataRow("uroven_hrany") = v(1)
            Next
            Using check As New unEdObvebexDataCheck
                check.Show()
                check.tcTab.SelectedTab = check.tpWeirs
                check.cbWeirCrestLevel.Checked = True
                check.cmdApply.PerformClick()
            End Using
            ' Only W2 may be selected, so a check that also flagged W1 would fail here.
            Assert.Equal({"W2"}, sellaTiaService.Table("k_preliv").SelectFeatures("SELECTED=True").Select(Function(w) w.sellaTiaID))
        End Sub

        <Fact>
        Public Sub NodeEditorOpenedByDialogueSavesTerrain()
            SewerNetwork.Build()
            ' an outlet: the template's code list holds the type, so the editor keeps it
            sellaTiaService.Table("k_uzel").Feature("N2").SubType = 300
            ' RunFunction must return True and leave the editor among Application.OpenForms. The
            ' next line finds it there, and Single throws if there is no editor or more than one.
            Assert.True(SewerNetwork.Plugin.RunFunction("EditByDialogue", "k_uzel", "N2"))
            Using editor As sellaTiaObvebexUzel = Application.OpenForms.OfType(Of sellaTiaObvebexUzel).Single
                Assert.Equal("N2", editor.txtSellaTiaID.Text)
                ' The terrain is typed with a dot as the decimal separator, and 104.9 is expected
                ' back in "teren".
                editor.txtTerrain.Text = "104.9"
                editor.btnApply.PerformClick()
            End Using
            Assert.Equal(104.9, CDbl(sellaTiaService.Table("k_uzel").Feature("N2").DataRow("teren")))
            ' The subtype set before opening must survive Apply. The editor would otherwise write
            ' back whatever its type box holds.
            Assert.Equal(300, sellaTiaService.Table("k_uzel").Feature("N2").SubType)
        End Sub

        ''' <summary>
        ''' The weir editor saves the crest of a weir drawn without a net type, and the weir and pipe editors keep
        ''' the calculation and profile types that the template's code lists hold.
        ''' </summary>
        <Fact>
        Public Sub WeirAndPipeEditorsSaveAndKeepTheirTypes()
            SewerNetwork.Build()
            ' The weir is built with objFactory and added to k_preliv directly, not through
            ' SewerNetwork.AddFeature. Its connections are set only after FeatureAdd.
            Dim weir As IFeature = objFactory.GetNewFeature(objFactory.GetNewGraphicObject(enumGraphicObjectType.UsekObjekt, New List(Of unEdPoint) From {New unEdPoint(100, 0, 0), New unEdPoint(100, 20, 0)}), 0, "W1")
            sellaTiaService.Table("k_preliv").FeatureAdd(weir)
            weir.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", "N3")
            weir.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", "N4")
            ' Calculation type 5 and profile type 2 are written before the editor opens. They are
            ' read back after Apply to show the editor kept them.
            weir.DataRow("c_vypocet_typ") = 5
            weir.DataRow("c_profil_typ") = 2
            Assert.True(SewerNetwork.Plugin.RunFunction("EditByDialogue", "k_preliv", "W1"))
            Using editor As sellaTiaObvebexObjektOK = Application.OpenForms.OfType(Of sellaTiaObvebexObjektOK).Single
                editor.txtCrestLevel.Text = "102.5"
                editor.btnApply.PerformClick()
            End Using
            ' P2's editor is applied with nothing typed, so any change to its "c_profil_typ" would
            ' come from the editor alone.
            Assert.True(SewerNetwork.Plugin.RunFunction("EditByDialogue", "k_usek", "P2"))
            Using editor As sellaTiaObvebexUsek = Application.OpenForms.OfType(Of sellaTiaObvebexUsek).Single
                editor.btnApply.PerformClick()
            End Using
            ' The array literal's dominant type is Double, so the 5 and 2 widen and all three
            ' values are compared as Double.
            Assert.Equal({102.5, 5, 2}, {CDbl(weir.DataRow("uroven_hrany")), CDbl(weir.DataRow("c_vypocet_typ")), CDbl(weir.DataRow("c_profil_typ"))})
            Assert.Equal(1, CInt(sellaTiaService.Table("k_usek").Feature("P2").DataRow("c_profil_typ")))
        End Sub

        ''' <summary>
        ''' The node, pipe, pump and weir editors: a feature without a system (-1), shown after one with the
        ''' second system, keeps an empty box and OK leaves it without; a selection by name alone then picks every feature.
        ''' </summary>
        <Fact>
        Public Sub EditorsLeaveEmptyListsEmptyAndSelectByNameAlone()
            SewerNetwork.Build()
            ' Two pumps and two weirs, each from N2 to N3, give every one of the four tables at
            ' least two features for features(0) and features(1).
            For Each id As String In {"CS1", "CS2", "OK1", "OK2"}
                Dim f As IFeature = SewerNetwork.AddFeature(If(id.StartsWith("CS"), "k_cerpadlo", "k_preliv"), enumGraphicObjectType.UsekObjekt, id, 50, 0, 0, 50, 20, 0)
                f.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", "N2")
                f.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", "N3")
            Next
            For Each t As String In {"k_uzel", "k_usek", "k_cerpadlo", "k_preliv"}
                Dim features As List(Of IFeature) = sellaTiaService.Table(t).Features
                ' features(0) gets system 2 and features(1) gets -1, the value for no system.
                ' Because features(0) is shown first, the editor must clear its box when
                ' features(1) follows.
                features(0).DataRow("c_system_odvodneni") = 2
                features(1).DataRow("c_system_odvodneni") = -1
                Assert.True(SewerNetwork.Plugin.RunFunction("EditByDialogue", t, features(0).sellaTiaID))
                Assert.True(SewerNetwork.Plugin.RunFunction("EditByDialogue", t, features(1).sellaTiaID))
                ' Cast(Of Form).Last takes the most recently opened form, the editor of
                ' features(1). Using disposes that editor at the end of each table's pass.
                Using editor As Form = Application.OpenForms.Cast(Of Form).Last
                    ' click calls a non-public instance handler by name through reflection,
                    ' passing the editor as sender. If no method has that name, GetMethod returns
                    ' Nothing and the call throws.
                    Dim click = Sub(handler As String) editor.GetType.GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(editor, {editor, EventArgs.Empty})
                    CType(editor.Controls.Find("btnApply", True).Single, Button).PerformClick()
                    ' Apply while features(1) is shown must keep -1, not take the 2 that the box
                    ' showed for features(0).
                    Assert.Equal(-1, CInt(features(1).DataRow("c_system_odvodneni")))
                    ' features(0) is shown again before the query. The calls that follow act on
                    ' the form captured above.
                    Assert.True(SewerNetwork.Plugin.RunFunction("EditByDialogue", t, features(0).sellaTiaID))
                    click("toolQuery_Click")
                    ' "%" is typed as the only query condition. The grid's row count must then
                    ' equal the table's feature count, meaning every feature was picked.
                    editor.Controls.Find("txtSellaTiaID", True).Single.Text = "%"
                    click("toolSelect_Click")
                    Assert.Equal(features.Count, CType(editor.Controls.Find("DataGrid", True).Single, DataGridView).RowCount)
                End Using
            Next
        End Sub

        ''' <summary>
        ''' A query that finds nothing, then Apply: the node, pipe, pump and weir shown before keep their id and nodes.
        ''' </summary>
        <Fact>
        Public Sub EditorsLeaveTheShownFeatureAloneAfterAQueryWithoutMatch()
            SewerNetwork.Build()
            ' One pump and one weir from N2 to N3 are added, so all four tables have a feature to
            ' show.
            For Each id As String In {"CS1", "OK1"}
                Dim f As IFeature = SewerNetwork.AddFeature(If(id = "CS1", "k_cerpadlo", "k_preliv"), enumGraphicObjectType.UsekObjekt, id, 50, 0, 0, 50, 20, 0)
                f.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", "N2")
                f.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", "N3")
            Next
            ' Each pair names a table and the feature shown before the query. "none" is meant to
            ' match no id.
            For Each shown As String() In {({"k_uzel", "N2"}), ({"k_usek", "P2"}), ({"k_cerpadlo", "CS1"}), ({"k_preliv", "OK1"})}
                Assert.True(SewerNetwork.Plugin.RunFunction("EditByDialogue", shown(0), shown(1)))
                Using editor As Form = Application.OpenForms.Cast(Of Form).Last
                    Dim click = Sub(handler As String) editor.GetType.GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(editor, {editor, EventArgs.Empty})
                    click("toolQuery_Click")
                    editor.Controls.Find("txtSellaTiaID", True).Single.Text = "none"
                    click("toolSelect_Click")
                    ' Apply is clicked after the empty query, while the earlier feature is still
                    ' the one shown.
                    CType(editor.Controls.Find("btnApply", True).Single, Button).PerformClick()
                End Using
                ' The feature must still exist under its old id. For the three line tables, its
                ' start must still be N2: P2 starts at N2, as the renaming test shows, and the
                ' pump and weir were connected from N2 above.
                Dim feature As IFeature = sellaTiaService.Table(shown(0)).Feature(shown(1))
                Assert.NotNull(feature)
                If shown(0) <> "k_uzel" Then Assert.Equal("N2", feature.FromConnection.FeatureID)
            Next
        End Sub

        ''' <summary>
        ''' The node, pipe, pump and weir editors with an empty grid (show selected, with nothing selected): Apply renames
        ''' the feature still shown and saves the note typed with the new name.
        ''' </summary>
        <Fact>
        Public Sub EditorsSaveARenamedFeatureWhileTheGridIsEmpty()
            SewerNetwork.Build()
            For Each id As String In {"CS1", "OK1"}
                Dim f As IFeature = SewerNetwork.AddFeature(If(id = "CS1", "k_cerpadlo", "k_preliv"), enumGraphicObjectType.UsekObjekt, id, 50, 0, 0, 50, 20, 0)
                f.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", "N2")
                f.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", "N3")
            Next
            For Each shown As String() In {({"k_uzel", "N2"}), ({"k_usek", "P2"}), ({"k_cerpadlo", "CS1"}), ({"k_preliv", "OK1"})}
                Assert.True(SewerNetwork.Plugin.RunFunction("EditByDialogue", shown(0), shown(1)))
                Using editor As Form = Application.OpenForms.Cast(Of Form).Last
                    ' toolDataIn_Click is invoked with nothing selected, which empties the grid as
                    ' the summary describes. The name and note are then typed into the still-shown
                    ' feature.
                    editor.GetType.GetMethod("toolDataIn_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(editor, {editor, EventArgs.Empty})
                    editor.Controls.Find("txtSellaTiaID", True).Single.Text = shown(1) & "-new"
                    editor.Controls.Find("txtNote", True).Single.Text = "checked"
                    CType(editor.Controls.Find("btnApply", True).Single, Button).PerformClick()
                End Using
                ' The note is looked up under the new id, so it proves both the rename and the
                ' save happened in one Apply.
                Assert.Equal("checked", CStr(sellaTiaService.Table(shown(0)).Feature(shown(1) & "-new").DataRow("poznamka")))
            Next
        End Sub

        <Fact>
        Public Sub PumpEditorKeepsTheQdHCurveType()
            SewerNetwork.Build()
            ' The pump has no connections; only its calculation type 4 is set before the editor
            ' opens.
            Dim pump As IFeature = SewerNetwork.AddFeature("k_cerpadlo", enumGraphicObjectType.UsekObjekt, "CS1", 50, 0, 0, 50, 20, 0)
            pump.DataRow("c_vypocet_typ") = 4
            Assert.True(SewerNetwork.Plugin.RunFunction("EditByDialogue", "k_cerpadlo", "CS1"))
            Using editor As sellaTiaObvebexObjektCS = Application.OpenForms.OfType(Of sellaTiaObvebexObjektCS).Single
                editor.btnApply.PerformClick()
            End Using
            ' Apply without edits must leave type 4 in place.
            Assert.Equal(4, CInt(pump.DataRow("c_vypocet_typ")))
        End Sub

        ''' <summary>
        ''' The tools dialogue swaps the levels of a selected pipe by depth: each end takes the other end's depth below
        ''' its own terrain (N2: terrain 104.5, invert 101.75; N3: terrain 104.0, invert 101.5).
        ''' </summary>
        <Fact>
        Public Sub ToolsSwapThePipeLevelsByDepth()
            ' The worked numbers for this test follow. The inlet depth is 104.5 − 102.6 = 1.9 at
            ' N2, and the outlet depth is 104.0 − 102.0 = 2.0 at N3. Swapped, the inlet becomes
            ' 104.5 − 2.0 = 102.5 and the outlet becomes 104.0 − 1.9 = 102.1.
            SewerNetwork.Build()
            Dim pipe As IFeature = sellaTiaService.Table("k_usek").Feature("P2")
            pipe.DataRow("vtok") = 102.6
            pipe.DataRow("vytok") = 102.0
            ' Only P2 is selected, because the tool acts on selected pipes.
            pipe.Selected = True
            Using tools As New sellaTiaObvebexTools
                tools.Show()
                tools.tcTab.SelectedTab = tools.tpSelectionTools
                tools.rbSwapSelectedPipesConnections.Checked = True
                ' Index 1 of the swap options is the by-depth swap that the summary describes.
                tools.cbSwapSelectedPipesConnections.SelectedIndex = 1
                tools.cmdApply.PerformClick()
            End Using
            Assert.Equal({102.5, 102.1}, {CDbl(pipe.DataRow("vtok")), CDbl(pipe.DataRow("vytok"))})
        End Sub

        <Fact>
        Public Sub EditorsListARenamedFeatureUnderItsNewId()
            SewerNetwork.Build()
            Dim pump As IFeature = SewerNetwork.AddFeature("k_cerpadlo", enumGraphicObjectType.UsekObjekt, "CS1", 50, 0, 0, 50, 20, 0)
            pump.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", "N2")
            pump.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", "N3")
            ' The node, pipe and pump tables are each renamed in turn, with their ids as built or
            ' added above.
            For Each renamed As String() In {({"k_uzel", "N2"}), ({"k_usek", "P2"}), ({"k_cerpadlo", "CS1"})}
                Assert.True(SewerNetwork.Plugin.RunFunction("EditByDialogue", renamed(0), renamed(1)))
                Using editor As Form = Application.OpenForms.Cast(Of Form).Last
                    editor.Controls.Find("txtSellaTiaID", True).Single.Text = renamed(1) & "-new"
                    CType(editor.Controls.Find("btnApply", True).Single, Button).PerformClick()
                    ' The grid is read right after Apply without reopening the editor, so the list
                    ' must already show the new id in its UNEDID column.
                    Dim grid As DataGridView = CType(editor.Controls.Find("DataGrid", True).Single, DataGridView)
                    Assert.Contains(renamed(1) & "-new", grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("UNEDID").Value)))
                End Using
            Next
        End Sub

        <Fact>
        Public Sub NodeRenamedInTheEditorKeepsItsPipesAndCatchment()
            SewerNetwork.Build()
            ' Renaming N2 to S-2 must carry over to every connection that referred to it. Those
            ' are P1's end, P2's start and catchment C2's outlet.
            Assert.True(SewerNetwork.Plugin.RunFunction("EditByDialogue", "k_uzel", "N2"))
            Using editor As sellaTiaObvebexUzel = Application.OpenForms.OfType(Of sellaTiaObvebexUzel).Single
                editor.txtSellaTiaID.Text = "S-2"
                editor.btnApply.PerformClick()
            End Using
            Dim feature = Function(table As String, id As String) sellaTiaService.Table(table).Feature(id)
            Assert.Equal({"S-2", "S-2", "S-2"}, {feature("k_usek", "P1").ToConnection.FeatureID, feature("k_usek", "P2").FromConnection.FeatureID, feature("povodi", "C2").ToConnection.FeatureID})
        End Sub

        <Fact>
        Public Sub WeirEditorCurvePickerGivesTheChosenCurve()
            SewerNetwork.Build()
            ' Three curves are added to c_data, two of them with type 3. The picker can then offer
            ' more than one entry and must return the one chosen, not the first one of the type.
            For Each c As Object() In {({"TS_rain", 1}), ({"HQ_pump1", 3}), ({"HQ_weir1", 3})}
                Dim curve As DataRow = objTables("c_data").DataTable.Rows.Add()
                curve("nazev") = c(0)
                curve("typ") = c(1)
            Next
            Using editor As New sellaTiaObvebexObjektOK, t As New Timer With {.Interval = 100}
                editor.Show()
                ' The timer ticks on the UI thread while the picker runs modally. Each tick
                ' selects HQ_weir1 in every open list form. Setting DialogResult on a modal form
                ' closes it, so btn_QH's click returns.
                AddHandler t.Tick, Sub()
                                       For Each list As Common.sellaTiaList In Application.OpenForms.OfType(Of Common.sellaTiaList).ToList
                                           list.SetSelectedBySellaTiaId("HQ_weir1")
                                           list.DialogResult = DialogResult.OK
                                       Next
                                   End Sub
                t.Start()
                editor.btn_QH.PerformClick()
                ' The chosen curve name must appear in the editor's text box once the picker
                ' closes.
                Assert.Equal("HQ_weir1", editor.txt_QH.Text)
            End Using
        End Sub

        ''' <summary>
        ''' Load selection of the long-profile file O'Brien.lpf, naming a sewer: its pipes take the sewer's name.
        ''' </summary>
        <Fact>
        Public Sub SelectionLoadNamesThePipesOfALongProfileFile()
            SewerNetwork.Build()
            ' The apostrophe in the file name must reach the stored sewer name unchanged, as the
            ' assertion shows.
            Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "O'Brien.lpf")
            ' The file lists two pipes by their end nodes, N1 to N2 and N2 to N3. These are P1 and
            ' P2, while P3 is not listed.
            IO.File.WriteAllText(file, String.Join(vbCrLf, "[LongProfiles]", "[Profile]", "PIPE = 'N1', 'N2', 1", "PIPE = 'N2', 'N3', 1", "EndSect   // Profile", ""))
            Using selection As New sellaTiaObvebexSelection
                selection.Show()
                selection.tcTab.SelectedTab = selection.tpLoadSelection
                selection.lstFileIn.Items.Add(file)
                selection.chkSetName.Checked = True
                selection.rbSetNameLongProf.Checked = True
                selection.cmbApply.PerformClick()
            End Using
            ' P1 and P2 take the file name without its extension, and P3 keeps the sewer name A it
            ' had.
            Assert.Equal({"O'Brien", "O'Brien", "A"}, {"P1", "P2", "P3"}.Select(Function(p) CStr(sellaTiaService.Table("k_usek").Feature(p).DataRow("c_stoka"))))
        End Sub

        ''' <summary>
        ''' Save selection by the unique values of the manholes' notes, one of them "1/2", which no file name can hold:
        ''' the other note still gets its file, as MUS and as XML.
        ''' </summary>
        <Fact>
        Public Sub SelectionSavedByUniqueValueWritesTheFileOfEachValue()
            SewerNetwork.Build()
            For Each n As String In {"N1", "N2", "N3", "N4"}
                ' N1's note contains a slash, and every other node shares the note "old".
                sellaTiaService.Table("k_uzel").Feature(n).DataRow("poznamka") = If(n = "N1", "1/2", "old")
            Next
            ' The folder is created first, so the deletes below cannot fail on a missing
            ' directory. File.Delete does nothing when the file is absent. The deletes make sure
            ' no earlier run's output can satisfy the assertions.
            Dim folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "kanal_unique")).FullName
            IO.File.Delete(IO.Path.Combine(folder, "sel_old.mus"))
            IO.File.Delete(IO.Path.Combine(folder, "sel_old.xml"))
            Using selection As New sellaTiaObvebexSelection
                selection.Show()
                ' The XML assertion reads the k_uzel element, so index 0 is expected to be the
                ' node table.
                selection.cbSaveSelectionByUniqueValue_Tables.SelectedIndex = 0
                selection.cbSaveSelectionByUniqueValue_Columns.SelectedItem = "poznamka"
                ' As Save selection calls it with the file name chosen in its dialogue.
                For Each file As String In {"sel.mus", "sel.xml"}
                    ' Each call is passed the file name sel.mus or sel.xml. The file for a value
                    ' is named from that base, an underscore and the value, as sel_old shows.
                    selection.GetType.GetMethod("SaveSelectionByUniqueValue", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(selection, {IO.Path.Combine(folder, file)})
                Next
            End Using
            ' The MUS file holds a first line "msm_Node" and then the ids of the nodes with the
            ' note "old", one per line.
            Assert.Equal({"msm_Node", "N2", "N3", "N4"}, IO.File.ReadAllLines(IO.Path.Combine(folder, "sel_old.mus")))
            Dim saved As Xml.Linq.XDocument = Xml.Linq.XDocument.Load(IO.Path.Combine(folder, "sel_old.xml"))
            ' The XML file holds one item per node under k_uzel, each with an "unedid" attribute.
            Assert.Equal({"N2", "N3", "N4"}, saved.Root.Element("k_uzel").Elements("item").Select(Function(i) i.Attribute("unedid").Value))
        End Sub

        ''' <summary>
        ''' The sewer list deletes sewer A, the sewer of P1 to P3: the pipes lose its name and the list no longer shows it.
        ''' </summary>
        <Fact>
        Public Sub SewerDeletedFromTheListLeavesItsPipesWithoutIt()
            SewerNetwork.Build()
            ' A row for sewer A is added to c_stoka, so the list has one entry to delete.
            sellaTiaService.Table("c_stoka").RowAdd(New Dictionary(Of String, Object) From {{"nazev", "A"}, {"ENABLED", True}})
            Using sewers As New sellaTiaObvebexSewer, t As New Timer With {.Interval = 100}
                sewers.Show()
                ' The timer answers Yes to the confirmation message box that the delete raises.
                AddHandler t.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType.Name = "MessageBoxForm").ToList.ForEach(Sub(f) f.DialogResult = DialogResult.Yes)
                t.Start()
                sewers.toolDelete.PerformClick()
                Assert.Equal(0, sewers.lstList.Items.Count)
            End Using
            ' ToString turns DBNull into an empty string, so this passes whether the name was
            ' cleared to DBNull or to "".
            Assert.Equal({"", "", ""}, {"P1", "P2", "P3"}.Select(Function(p) sellaTiaService.Table("k_usek").Feature(p).DataRow("c_stoka").ToString))
        End Sub

        ''' <summary>
        ''' Sewer A, of P1 to P3, saved under the name of sewer B is refused: the pipes stay A's.
        ''' </summary>
        <Fact>
        Public Sub SewerSavedUnderAnotherSewersNameIsRefused()
            SewerNetwork.Build()
            For Each name As String In {"A", "B"}
                sellaTiaService.Table("c_stoka").RowAdd(New Dictionary(Of String, Object) From {{"nazev", name}, {"ENABLED", True}})
            Next
            Using sewers As New sellaTiaObvebexSewer, t As New Timer With {.Interval = 100}
                sewers.Show()
                ' The timer closes the refusal message box with OK.
                AddHandler t.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType.Name = "MessageBoxForm").ToList.ForEach(Sub(f) f.DialogResult = DialogResult.OK)
                t.Start()
                ' Index 0 is expected to be sewer A, the first row added.
                sewers.lstList.SelectedIndex = 0
                sewers.txtName.Text = "B"
                sewers.btnSave.PerformClick()
            End Using
            ' Every pipe must still carry A after the refused save.
            Assert.Equal({"A", "A", "A"}, {"P1", "P2", "P3"}.Select(Function(p) sellaTiaService.Table("k_usek").Feature(p).DataRow("c_stoka").ToString))
        End Sub

        <Fact>
        Public Sub LongProfileToTableFillsTheSheet()
            SewerNetwork.Build()
            ' As the long profile's "to table" button fills its sheet window's grid, for the pipes from the outlet up.
            Dim grid As New SpreadsheetGear.Windows.Forms.WorkbookView
            FillGridBySelectionList_StationingAndWaterLevel(grid, {"P3", "P2", "P1"}.Select(Function(p) sellaTiaService.Table("k_usek").Feature(p)).ToList)
            ' Cells B2 to B5 must hold the node ids in the same order, from N4 up to N1.
            Assert.Equal({"N4", "N3", "N2", "N1"}, {"B2", "B3", "B4", "B5"}.Select(Function(c) grid.ActiveWorksheet.EvaluateValue(c)))
        End Sub

        ''' <summary>
        ''' Line-up over the whole profile from the outlet N4 (terrain 103.5) to N1, whose terrain is unset: the
        ''' inner nodes without terrain get the outlet's terrain.
        ''' </summary>
        <Fact>
        Public Sub LongProfileLineUpKeepsTheTerrainLevelWhenAnEndHasNone()
            SewerNetwork.Build()
            ' The terrain of N1, N2 and N3 is cleared, so only N4 keeps its 103.5.
            For Each n As String In {"N1", "N2", "N3"}
                sellaTiaService.Table("k_uzel").Feature(n).DataRow("teren") = DBNull.Value
            Next
            Using profile As New sellaTiaObvebexLongProf
                profile.Show()
                profile.OpenLongProf({"P3", "P2", "P1"}.Select(Function(p) sellaTiaService.Table("k_usek").Feature(p)).ToList)
                ' Line-up runs before Apply, which writes the profile's values back to the nodes.
                profile.toolLineUp.PerformClick()
                profile.btnApply.PerformClick()
            End Using
            ' Only the inner nodes N3 and N2 are checked, and N1 is not.
            Assert.Equal({103.5, 103.5}, {"N3", "N2"}.Select(Function(n) CDbl(sellaTiaService.Table("k_uzel").Feature(n).DataRow("teren"))))
        End Sub

        ''' <summary>
        ''' Sewer A to DXF in parts of at most 60 m, as the sewer list's DXF button calls it for the folder chosen
        ''' in its dialogue: the first pipe, bent to 78 m, is part 1 alone, and the other two are parts 2 and 3.
        ''' </summary>
        <Fact>
        Public Sub LongProfileToDxfOffersTheSewerFormat()
            SewerNetwork.Build()
            ' The pipes of sewer A are fetched in order; the summary names them as P1 to P3.
            Dim pipes As List(Of IFeature) = sellaTiaObvebexLongitudinalSection.GetLineFeaturesByQueryInTheRightOrder(GetListOfLineSystemFeatureTableNames("kanal"), "ENABLED=True and c_stoka='A'")
            Dim bend As List(Of unEdPoint) = pipes(0).GraphicObject.Vertexes
            ' A vertex at (25, 30) is inserted between N1 at (0, 0) and N2 at (50, 0). That makes
            ' two legs of √(25² + 30²) ≈ 39.05 m, about 78.1 m in all. This is over the 60 m
            ' limit, so the first pipe must form a part alone.
            bend.Insert(1, New unEdPoint((bend(0).X + bend(1).X) / 2, 30, 0))
            Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "kanal_parts")
            ' The folder is emptied and recreated so that the file list below holds only this
            ' run's files.
            If IO.Directory.Exists(folder) Then IO.Directory.Delete(folder, True)
            IO.Directory.CreateDirectory(folder)
            Using sewers As New sellaTiaObvebexSewer, dxf As New sellaTiaObvebexLongProfDXF
                sewers.Show()
                dxf.Show()
                ' The DXF dialogue must offer the sewer format file, and that file must load as a
                ' sellaTiaLongProfile.
                Assert.Equal("sellaTiaLongProfileKanal.xml", IO.Path.GetFileName(dxf.DXFFormatFileName))
                Assert.NotNull(New LongProfile.sellaTiaLongProfile(dxf.DXFFormatFileName))
                ' The private method is called as the DXF button calls it: with the format, the
                ' ordered pipes, the folder, the base name "A" and a part length of 60.
                sewers.GetType.GetMethod("CutAndCreateLonSectionAndExportToDXF", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(sewers, {New LongProfile.sellaTiaLongProfile(dxf.DXFFormatFileName), pipes, folder, "A", 60, False})
            End Using
            Assert.Equal({"A_1.dxf", "A_2.dxf", "A_3.dxf"}, IO.Directory.GetFiles(folder).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f))
        End Sub

        ''' <summary>
        ''' A selection that closes a ring, P1 to P3 and P4 from N4 back to N1, is put in order for the long profile
        ''' once, and the ordering ends.
        ''' </summary>
        <Fact>
        Public Sub LongProfileOfASelectedRingEnds()
            SewerNetwork.Build()
            ' P4 runs from N4 back to N1, which closes the three pipes into a ring.
            Dim ring As IFeature = SewerNetwork.AddFeature("k_usek", enumGraphicObjectType.UsekObjekt, "P4", 150, 0, 0, 0, 0, 0)
            ring.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", "N4")
            ring.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", "N1")
            sellaTiaService.Table("k_usek").Features.ForEach(Sub(p) p.Selected = True)
            ' The ordering runs on a worker task so the Wait below can time out. Wait returns
            ' False after 20 s, so an ordering that never ends fails the test instead of hanging
            ' it.
            Dim order = Threading.Tasks.Task.Run(Function() GetLineFeaturesSelectionInTheRightOrder(unEdObvebexFindSelect.GetListOfLineSystemFeatureTableNames("kanal")))
            Assert.True(order.Wait(20000))
            ' Each of the four pipes must appear once in the order.
            Assert.Equal(4, order.Result.Distinct.Count)
        End Sub

        <Fact>
        Public Sub MaterialRegenerationCataloguesAOneLetterMaterial()
            SewerNetwork.Build()
            ' P1 gets the one-letter material "X", which the catalogue does not yet hold.
            sellaTiaService.Table("k_usek").Feature("P1").DataRow("c_material") = "X"
            Using tools As New sellaTiaObvebexTools
                tools.Show()
                tools.tcTab.SelectedTab = tools.tpRegFunc
                tools.rbMaterialRegeneration.Checked = True
                tools.cmdApply.PerformClick()
            End Using
            ' Regeneration must add a c_material row named X whose "znacka" is also X.
            Assert.Equal({"X"}, objTables("c_material").DataTable.Select("nazev='X'").Select(Function(r) r("znacka").ToString))
        End Sub

        <Fact>
        Public Sub SimplificationEndsTheMergedPipeAtTheLastNodeInvert()
            SewerNetwork.Build()
            ' Every pipe is selected, so simplification can merge P1 to P3 into one pipe.
            sellaTiaService.Table("k_usek").Features.ForEach(Sub(p) p.Selected = True)
            Using tools As New sellaTiaObvebexTools
                tools.Show()
                tools.tcTab.SelectedTab = tools.tpSimplification
                tools.cmdApply.PerformClick()
            End Using
            Dim merged As IFeature = sellaTiaService.Table("k_usek").Feature("P1")
            Assert.Equal("N4", merged.ToConnection.FeatureID)
            ' The merged P1 must reach N4. Its last vertex must take 101.25, which the test name
            ' gives as the last node's invert.
            Assert.Equal(101.25, merged.GraphicObject.Vertexes.Last.Z)
        End Sub

        <Fact>
        Public Sub PipeEditorSavesTheInletLevelOfAPipeWithoutNodes()
            SewerNetwork.Build()
            ' X1 is drawn at y = 20 with no connections, so the editor has no node to take a level
            ' from.
            SewerNetwork.AddFeature("k_usek", enumGraphicObjectType.UsekObjekt, "X1", 0, 20, 0, 50, 20, 0)
            Assert.True(SewerNetwork.Plugin.RunFunction("EditByDialogue", "k_usek", "X1"))
            Using editor As sellaTiaObvebexUsek = Application.OpenForms.OfType(Of sellaTiaObvebexUsek).Single
                editor.txtUpLevel.Text = "103"
                editor.btnApply.PerformClick()
            End Using
            ' The typed inlet level 103 must be saved to "vtok" even though the pipe has no nodes.
            Assert.Equal(103.0, CDbl(sellaTiaService.Table("k_usek").Feature("X1").DataRow("vtok")))
        End Sub
    End Class
End Namespace
