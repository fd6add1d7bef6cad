Imports System.Windows.Forms
Imports sellaTia.TypeLib
Imports sellaTia.Brararex.Kanal

Namespace Kanal

    ''' <summary>
    ''' The computations of the Computation dialogue, called as its Apply handler calls them, and the
    ''' crossing computation, on the network of SewerNetwork.
    ''' </summary>
    Public Class KanalComputationTests

        Private Shared Function Value(table As String, id As String, column As String) As Double
            Return CDbl(sellaTiaService.Table(table).Feature(id).DataRow(column))
        End Function

        <Fact>
        Public Sub CapacityOfCircularPipeFollowsManning()
            SewerNetwork.Build()
            HydraulicCalculationAuthor = CalculationAuthor.CHEZY
            GlobalRecomputePipeValuesOfSlopeAndLength()
            GlobalRecomputePipeValuesByHydraVyp(HydraulicCalculationAuthor, 1)
            Assert.Equal(5.0, Value("k_usek", "P2", "sklon"))
            Dim d As Double = 0.3, area As Double = Math.PI * d * d / 4
            Assert.Equal(area / 0.013 * Math.Pow(d / 4, 2 / 3) * Math.Sqrt(0.005), Value("k_usek", "P2", "qkap"), 4)
        End Sub

        <Fact>
        Public Sub TimeOfConcentrationFromFarthestVertex()
            SewerNetwork.Build()
            GlobalRecomputeCatchmentLengthSlopeToc()
            ' C2 drains to N2 (50, 0), terrain 104.5; its farthest vertex is (100, 130) at 108.
            Dim length As Double = Math.Sqrt(50 * 50 + 130 * 130), slope As Double = 3.5 / length
            Assert.Equal(Math.Round(length, 2), Value("povodi", "C2", "delka"))
            Assert.Equal(Math.Round(slope * 1000, 1), Value("povodi", "C2", "sklon"))
            Assert.Equal(0.0194 * Math.Pow(length, 0.77) * Math.Pow(slope, -0.385), Value("povodi", "C2", "doba_koncentrace"), 3)
        End Sub

        <Fact>
        Public Sub AreaSummedToPipesAfterASumToNodesCountsEachCatchmentOnce()
            SewerNetwork.Build()
            GlobalRecomputePipeValuesOfSlopeAndLength()
            GlobalSumToNode_ConnectedArea()
            GlobalSumToLink_ConnectedArea()
            Assert.Equal({0.1, 0.3, 0.6}, {"P1", "P2", "P3"}.Select(Function(p) Math.Round(Value("k_usek", p, "sum_plocha_povodi"), 6)))
        End Sub

        <Fact>
        Public Sub CrossingOfSewersIsFoundWhenOnePipeHasNoNetworkType()
            SewerNetwork.Build()
            SewerNetwork.AddFeature("k_usek", enumGraphicObjectType.UsekObjekt, "P4", 75, -20, 0, 75, 20, 0).DataRow("c_system_odvodneni") = DBNull.Value
            ' No utilities are defined: the message that says so is closed.
            Using t As New Timer With {.Interval = 100}
                AddHandler t.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType.Name = "MessageBoxForm").ToList.ForEach(Sub(f) f.Close())
                t.Start()
                RunCrossingComputation()
            End Using
            Dim crossings = ListOfCrossingPoints.Where(Function(c) c.point.X = 75).ToList
            Assert.Equal({"P2 on P4", "P4 on P2"}, crossings.Select(Function(c) c.sellatia_id & " on " & c.system_feature_sellatia_id).OrderBy(Function(s) s))
            Assert.EndsWith("(dešťová)", crossings.Single(Function(c) c.sellatia_id = "P2").description)
        End Sub

        <Fact>
        Public Sub RationalMethodSumsFlowsDownstream()
            SewerNetwork.Build()
            GlobalRecomputePipeValuesOfSlopeAndLength()
            RationalMethodBlockRainDefinition = New List(Of PointF) From {New PointF(10, 160), New PointF(15, 130), New PointF(30, 90)}
            RationalMethodRunoffMethod = 0
            RationalMethodDesignRainDuration = 15
            Assert.Equal(0, RationalMethodComputation())
            ' Each catchment drains 0.1 ha per pipe number with a runoff coefficient of 0.5.
            For i As Integer = 1 To 3
                Dim reduced_area As Double = 0.5 * 0.1 * i * (i + 1) / 2
                Assert.Equal(reduced_area, Value("k_usek", "P" & i, "rm_sum_plocha_red"), 6)
                Assert.Equal(reduced_area * 130 / 1000, Value("k_usek", "P" & i, "rm_q_celk"), 4)
            Next
        End Sub

        ''' <summary>
        ''' N3 made an overflow chamber with two weirs to be designed (computation types 1 and 2) to N4 beside P3: the
        ''' rational method stops with the error of more than one weir to be designed in a node.
        ''' </summary>
        <Fact>
        Public Sub RationalMethodRefusesTwoWeirsToBeDesignedInOneNode()
            SewerNetwork.Build()
            GlobalRecomputePipeValuesOfSlopeAndLength()
            sellaTiaService.Table("k_uzel").Feature("N3").SubType = 230
            For i As Integer = 1 To 2
                Dim weir As IFeature = SewerNetwork.AddFeature("k_preliv", enumGraphicObjectType.UsekObjekt, "W" & i, 100, 0, 0, 150, 0, 0)
                weir.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", "N3")
                weir.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", "N4")
                weir.DataRow("c_vypocet_typ") = i
            Next
            RationalMethodBlockRainDefinition = New List(Of PointF) From {New PointF(10, 160), New PointF(15, 130), New PointF(30, 90)}
            RationalMethodRunoffMethod = 0
            RationalMethodDesignRainDuration = 15
            Assert.Equal(7, RationalMethodComputation())
        End Sub

        ''' <summary>
        ''' The rational method run from the dialogue with the weirs reset and the pipe size not: a planned opening
        ''' keeps its size, and does not take the node size of the reset above.
        ''' </summary>
        <Fact>
        Public Sub RationalMethodResetOfWeirsKeepsTheOpeningSizeWithoutAPipeSize()
            SewerNetwork.Build()
            Dim opening As IFeature = SewerNetwork.AddFeature("k_otvor", enumGraphicObjectType.UsekObjekt, "O1", 50, 0, 0, 100, 0, 0)
            For Each v As Object() In {({"c_profil_typ", 1}), ({"sirka", 0.4}), ({"vyska", 0.4}), ({"c_stav", 2})}
                opening.DataRow(CStr(v(0))) = v(1)
            Next
            RationalMethodBlockRainDefinition = New List(Of PointF) From {New PointF(10, 160), New PointF(15, 130), New PointF(30, 90)}
            RationalMethodDesignRainDuration = 15
            Using dialogue As New unEdObvebexComputation
                dialogue.Show()
                dialogue.tcTab.SelectedTab = dialogue.tpRationalMethod
                dialogue.cbPipeWidthHeightReset.Checked = False
                dialogue.btnApply.PerformClick()
            End Using
            Assert.Equal({0.4, 0.4}, {Value("k_otvor", "O1", "sirka"), Value("k_otvor", "O1", "vyska")})
        End Sub

        ''' <summary>
        ''' The rational method run from the dialogue under an English culture with its default reset sizes "0,8"
        ''' and "0,1": a planned node becomes 0.8 m wide, not 8 m.
        ''' </summary>
        <Fact>
        Public Sub RationalMethodResetReadsTheDefaultCommaSizes_UnderAnEnglishCulture()
            SewerNetwork.Build()
            sellaTiaService.Table("k_uzel").Feature("N1").DataRow("c_stav") = 2
            RationalMethodBlockRainDefinition = New List(Of PointF) From {New PointF(10, 160), New PointF(15, 130), New PointF(30, 90)}
            RationalMethodDesignRainDuration = 15
            Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            Try
                Using dialogue As New unEdObvebexComputation
                    dialogue.Show()
                    dialogue.tcTab.SelectedTab = dialogue.tpRationalMethod
                    dialogue.btnApply.PerformClick()
                End Using
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = culture
            End Try
            Assert.Equal(0.8, Value("k_uzel", "N1", "sirka"), 6)
        End Sub

        Private Shared Function Draw(table As String, id As String, x0 As Double, y0 As Double, x1 As Double, y1 As Double) As IFeature
            Dim f As IFeature = objFactory.GetNewFeature(objFactory.GetNewGraphicObject(If(x1 = x0 AndAlso y1 = y0, enumGraphicObjectType.POINT, enumGraphicObjectType.UsekObjekt),
                New List(Of unEdPoint) From {New unEdPoint(x0, y0, 0), New unEdPoint(x1, y1, 0)}.Distinct.ToList), 0, id)
            sellaTiaService.Table(table).FeatureAdd(f)
            Return f
        End Function

        ''' <summary>
        ''' A pipe X1 drawn across P2 without a net type, and the water pipe W1 (the template's water tables)
        ''' across P1: the crossings of the sewers are found both ways, and the one of the water pipe.
        ''' </summary>
        <Fact>
        Public Sub CrossingFindsTheSewerAndWaterPipesAcrossThePipes()
            SewerNetwork.Build()
            Draw("k_usek", "X1", 75, -20, 75, 20)
            Draw("v_uzel", "J1", 25, -20, 25, -20).DataRow("dno") = 103.0
            Draw("v_uzel", "J2", 25, 20, 25, 20).DataRow("dno") = 103.0
            Dim water As IFeature = Draw("v_potrubi", "W1", 25, -20, 25, 20)
            water.FromConnection = objFactory.GetNewFeatureConnection("v_uzel", "J1")
            water.ToConnection = objFactory.GetNewFeatureConnection("v_uzel", "J2")
            sellaTiaService.Table("krizeni_soubeh").DataTable.Rows.Add()("vrstva") = "r_reach"
            RunCrossingComputation()
            Assert.Equal({"X1 x P2", "P2 x X1", "W1 x P1"}, ListOfCrossingPoints.Select(Function(c) c.sellatia_id & " x " & c.system_feature_sellatia_id))
        End Sub

        ''' <summary>
        ''' A weir drawn across P1 and a pipe P4 across P2 whose net type has no row in the code list: each crossing
        ''' is recorded on both features, also across the two tables.
        ''' </summary>
        <Fact>
        Public Sub CrossingsAreRecordedOnBothTablesAndWithAnUnlistedNetType()
            SewerNetwork.Build()
            SewerNetwork.AddFeature("k_preliv", enumGraphicObjectType.UsekObjekt, "OK1", 25, -20, 0, 25, 20, 0)
            SewerNetwork.AddFeature("k_usek", enumGraphicObjectType.UsekObjekt, "P4", 75, -20, 0, 75, 20, 0).DataRow("c_system_odvodneni") = 9
            sellaTiaService.Table("krizeni_soubeh").DataTable.Rows.Add()("vrstva") = "r_reach"
            RunCrossingComputation()
            Assert.Equal({"OK1 on P1", "P1 on OK1", "P2 on P4", "P4 on P2"}, ListOfCrossingPoints.Select(Function(c) c.sellatia_id & " on " & c.system_feature_sellatia_id).OrderBy(Function(s) s))
        End Sub

        <Fact>
        Public Sub CutInDistanceOfAPipeOfWholeMultipleLeavesNoEmptyPipe()
            SewerNetwork.Build()
            CutPipeInDistanceByInsertingNewNodes(sellaTiaService.Table("k_usek").Feature("P1"), 25)
            Assert.Equal({25.0, 25.0, 50.0, 50.0}, sellaTiaService.Table("k_usek").Features.Select(Function(p) Math.Round(LengthOfPolyline(p.GraphicObject.Vertexes), 6)).OrderBy(Function(d) d))
            Assert.Equal(5, sellaTiaService.Table("k_uzel").Features.Count)
        End Sub

        ''' <summary>
        ''' A sewer X1 and a water pipe W1, each bent, from 103 down to 101 over 15 + 40 m, crossed 35 m along: the
        ''' level of each crossing is taken at that distance along the bent pipe.
        ''' </summary>
        <Fact>
        Public Sub CrossingLevelIsTakenAlongABentPipe()
            SewerNetwork.Build()
            Dim sewer As IFeature = SewerNetwork.AddFeature("k_usek", enumGraphicObjectType.UsekObjekt, "X1", 60, -20, 0, 75, -20, 0, 75, 20, 0)
            sewer.DataRow("vtok") = 103.0
            sewer.DataRow("vytok") = 101.0
            Draw("v_uzel", "J1", 10, -20, 10, -20).DataRow("dno") = 103.0
            Draw("v_uzel", "J2", 25, 20, 25, 20).DataRow("dno") = 101.0
            Dim water As IFeature = SewerNetwork.AddFeature("v_potrubi", enumGraphicObjectType.UsekObjekt, "W1", 10, -20, 0, 25, -20, 0, 25, 20, 0)
            water.FromConnection = objFactory.GetNewFeatureConnection("v_uzel", "J1")
            water.ToConnection = objFactory.GetNewFeatureConnection("v_uzel", "J2")
            sellaTiaService.Table("krizeni_soubeh").DataTable.Rows.Add()("vrstva") = "r_reach"
            RunCrossingComputation()
            For Each id As String In {"X1", "W1"}
                Assert.Equal(103 - 35 * 2 / 55, ListOfCrossingPoints.Single(Function(c) c.sellatia_id = id).point.Z, 6)
            Next
        End Sub
    End Class
End Namespace
