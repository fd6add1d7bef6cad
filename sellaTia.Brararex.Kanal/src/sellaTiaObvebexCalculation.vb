' Computes hydraulic and geometric attributes for the pipe table "k_usek", the node table "k_uzel"
' and the catchment table "povodi", and accumulates local values downstream through the network.
' Each Global* routine walks one table with a progress bar, calls a per-feature routine and hands
' the table back to sellaTiaService. GlobalOverSystemRecomputeOrder drives a depth-first walk in
' which FlowThroughNode and FlowThroughLine call each other, use the Selected flag as a visited
' marker, and keep running totals in the module-level SumDict_Node and SumDict_Link dictionaries.
' The profile wrappers configure the single shared oProfile calculator, settings first, then
' geometry, then the query, and dispatch on profile type codes 0 to 4. Standard design profiles
' are loaded lazily from an XML list.
Imports System.Math
Imports System.Windows.Forms
Imports sellaTia.TypeLib
Imports sellaTia.Common
Imports HydraVyp.Profile

Module sellaTiaObvebexCalculation
    ''' <summary>
    ''' Single calculator shared by every hydraulic wrapper below. Each wrapper rewrites its author,
    ''' roughness and geometry before it queries, so a result always reflects the most recent
    ''' SetCalculationSettings and SetProfileParameters calls. Two calculations must therefore never
    ''' be interleaved.
    ''' </summary>
    Private oProfile As New Profile
    ''' <summary>
    ''' Scale between metres and the integer coordinates ClipperLib works in: 1 m becomes 1000
    ''' units, so polygon vertices keep millimetre precision. For example, 0.1234 m becomes
    ''' CLng(123.4) = 123 and comes back as 0.123 m.
    ''' </summary>
    Private Const clipperlib_scale As Integer = 1000

    ''' <summary>
    ''' Selects what the network walk in FlowThroughNode and FlowThroughLine accumulates. NotSet
    ''' makes the walk only mark features as Selected, without computing any values.
    ''' </summary>
    Friend Enum enumOverSystemFunction
        NotSet = 0
        SumOverNodes = 1
        SumOverLinks = 2
        SumOverNodesAndLinks = 2
        RationalMethod = 3
    End Enum
    ''' <summary>
    ''' Mode of the current network walk. GlobalOverSystemRecomputeOrder sets it, and the recursive
    ''' walk reads it at every node and line. It keeps its value after the run ends.
    ''' </summary>
    Private OverSystem_Function As enumOverSystemFunction = enumOverSystemFunction.NotSet
    ''' <summary>
    ''' Names of the column that holds each feature's own local increment (From) and the column that
    ''' receives the accumulated total (To). They are replaced only when a SumOverNodes or
    ''' SumOverLinks run starts.
    ''' </summary>
    Private OverSystem_Sum_From As String = String.Empty
    Private OverSystem_Sum_To As String = String.Empty
    'Dictionary for buiding sum of values created by rational method or by summing
    Private SumDict_Node As Dictionary(Of String, Double)
    'Dictionary for entire sum of values situated on downstream links of node
    Private SumDict_Link As Dictionary(Of String, Double)

    ''' <summary>
    ''' One entry of the standard design profile list: its display name plus width and height,
    ''' parsed as numbers from the XML attributes.
    ''' </summary>
    Private Structure structProfileDef
        Dim name As String
        Dim width As Double
        Dim height As Double
    End Structure
    ''' <summary>
    ''' Design profiles indexed by profile type code. Index 0 is always an empty list reserved for
    ''' user-defined profiles, and indices 1 to 4 hold the entries of profile_type_1 to
    ''' profile_type_4 in file order. The field stays Nothing until a load succeeds, so every caller
    ''' checks it and retries the load.
    ''' </summary>
    Private ListOfProfileTypesAndDefs As List(Of List(Of structProfileDef)) = Nothing

    'Recalculation length and slope of selected pipes (usek)
    Public Sub GlobalRecomputePipeValuesOfSlopeAndLength()
        ' Recomputes length and slope for every pipe in "k_usek". The progress bar gets an integer
        ' percent and is updated only when that percent changes; with 250 pipes, it moves to 2 at
        ' i = 5 because CInt(500/250) = 2.
        Try
            Dim featTab As IFeatureTable = sellaTiaService.Table("k_usek")
            If featTab.Features.Count > 0 Then
                Dim max_val As Integer = featTab.DataTable.Rows.Count - 1
                Dim curr_val As Integer = 0
                sellaTiaService.ProgressValue(curr_val)
                For i As Integer = 0 To max_val
                    If CInt(100 * i / (max_val + 1)) <> curr_val Then
                        curr_val = CInt(100 * i / (max_val + 1))
                        sellaTiaService.ProgressValue(curr_val)
                    End If
                    ' Features are read by index here while the loop bound comes from
                    ' DataTable.Rows.Count, so the two collections are expected to have the same
                    ' count.
                    RecomputePipeValuesOfSlopeAndLength(featTab.Features(i))
                Next
                ' Assigns the edited table back to the service once, after all pipes have been
                ' processed, rather than once per pipe.
                sellaTiaService.Table("k_usek") = featTab
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:GlobalRecomputePipeValuesOfSlopeAndLength", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Needs a pipe with a non-empty FromConnection and both end nodes resolvable; otherwise it
    ''' does nothing. Length comes from the drawn polyline, or from the stored attribute when
    ''' use_length_attr is True. Slope is stored in per mille as 1000*(upstream level - downstream
    ''' level)/length. For example, levels 250.40 and 250.10 over 60 m give 1000*0.30/60 = 5.00.
    ''' </summary>
    Friend Sub RecomputePipeValuesOfSlopeAndLength(ByVal usek As IFeature, Optional ByVal use_length_attr As Boolean = False)
        Try
            If usek IsNot Nothing AndAlso usek.FromConnection IsNot Nothing AndAlso (usek.FromConnection.FeatureID.Length > 0) Then
                Dim uzel_up As IFeature = GetPipeUpstreamNode(usek)
                Dim uzel_dn As IFeature = GetPipeDownstreamNode(usek)
                If uzel_up IsNot Nothing AndAlso uzel_dn IsNot Nothing Then
                    'len recalculation
                    Dim pipe_length As Double = 0
                    ' When use_length_attr is set, a stored length is kept as it is. Geometry is
                    ' measured and written only when the attribute is missing, which the getter
                    ' reports as Integer.MaxValue.
                    If use_length_attr Then
                        pipe_length = GetPipeLength(usek, True)
                        If pipe_length = Integer.MaxValue Then
                            pipe_length = LengthOfPolyline(usek.GraphicObject.Vertexes)
                            ' The floor of 0.1 m keeps the slope division finite for degenerate
                            ' polylines; a drawn length of 0.02 m is stored as 0.1.
                            If pipe_length < 0.1 Then pipe_length = 0.1
                            SetPipeLength(usek, Math.Round(pipe_length, 2))
                        End If
                    Else
                        pipe_length = LengthOfPolyline(usek.GraphicObject.Vertexes)
                        If pipe_length < 0.1 Then pipe_length = 0.1
                        SetPipeLength(usek, Math.Round(pipe_length, 2))
                    End If
                    'slope recalculation
                    Dim up_level As Double = GetPipeUpstreamLevel(usek, False)
                    Dim dn_level As Double = GetPipeDownstreamLevel(usek, False)
                    ' Integer.MaxValue is the marker the level getters use for a missing value, so
                    ' the slope is left untouched unless both levels exist. The length test guards
                    ' against a stored length of zero or less taken from the attribute.
                    If up_level <> Integer.MaxValue AndAlso dn_level <> Integer.MaxValue AndAlso pipe_length > 0D Then
                        ' Rise over run scaled by 1000. A downstream end higher than the upstream
                        ' end yields a negative slope, which later capacity code feeds to the
                        ' calculator through Abs.
                        Dim pipe_slope As Double = 1000D * ((up_level - dn_level) / pipe_length)
                        SetPipeSlope(usek, Math.Round(pipe_slope, 2))
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:RecomputePipeValuesOfSlopeAndLength", ex, "")
        End Try
    End Sub

    'Recalculation of pipe profile values with usage of HydrComp
    Public Sub GlobalRecomputePipeValuesByHydraVyp(ByVal vyp_drsnost_typ As Integer, ByVal what_to_recompute As Integer)
        ' Batch hydraulic pass over all pipes. what_to_recompute = 1 writes full-pipe capacity, 2
        ' writes uniform-flow results at the stored real flow, and 3 writes silting parameters at
        ' a reduced flow. vyp_drsnost_typ picks the calculation author through
        ' SetCalculationSettings. Pipes with a missing slope, profile or (in modes 2 and 3) flow
        ' are skipped silently.
        Try
            Dim featTab As IFeatureTable = sellaTiaService.Table("k_usek")
            If featTab.Features.Count = 0 Then Exit Sub
            ' If the column check fails, the whole run is abandoned before any pipe is touched.
            If Not CheckPipeColumnsExist(what_to_recompute) Then Exit Sub
            ' Used only in mode 3, where the flow used for silting is the real flow divided by
            ' this ratio; 0.9 m3/s with the default ratio 3.0 becomes 0.3.
            Dim minimum_flow_ratio As Double = 3.0
            If what_to_recompute = 3 Then
                ' A cancelled dialog returns an empty string and keeps 3.0. Text that does not
                ' parse also falls back to 3.0, and so does a zero, which would otherwise divide
                ' by zero at the q_skut_minimum step. Negative ratios are accepted as typed.
                Dim sNewVal As String = InputBox("Zadejte poměr intenzit dešťů výpočtové periodicity a s periodictou 5", "Pro výpočet minimálního sklonu", minimum_flow_ratio.ToString, -1, -1)
                If sNewVal.Length > 0 Then
                    If Double.TryParse(sNewVal, minimum_flow_ratio) = False Then minimum_flow_ratio = 3.0
                End If
                If minimum_flow_ratio = 0D Then minimum_flow_ratio = 3.0
            End If
            ' Profile outline arrays declared once and passed to GetPipeProfileCharacteristics for
            ' each pipe; they matter only for user-defined profiles (type 0).
            Dim profile_definice_x() As Double = New Double() {}
            Dim profile_definice_y() As Double = New Double() {}
            Dim q_skut As Double = 0D
            Dim q_skut_minimum As Double = 0D
            Dim v_skut As Double = 0D
            Dim h_skut As Double = 0D
            Dim b_skut As Double = 0D
            Dim s_skut As Double = 0D
            Dim r_skut As Double = 0D
            Dim fr_nedostatecny As Double = 0D
            Dim tu_nedostatecny As Double = 0D
            Dim i_nedostatecny As Double = 0D

            ' Per-pipe gate: reset to True for every pipe and cleared only when a mode that needs
            ' the real flow cannot read it.
            Dim boolEval_q_skut As Boolean = False

            Dim max_val As Integer = featTab.Features.Count - 1
            Dim curr_val As Integer = 0
            sellaTiaService.ProgressValue(curr_val)

            For i As Integer = 0 To max_val
                If CInt(100 * i / (max_val + 1)) <> curr_val Then
                    curr_val = CInt(100 * i / (max_val + 1))
                    sellaTiaService.ProgressValue(curr_val)
                End If

                boolEval_q_skut = True

                Dim usek As IFeature = featTab.Features.Item(i)
                If usek IsNot Nothing Then
                    'get case-dependent attributes
                    If what_to_recompute = 2 OrElse what_to_recompute = 3 Then
                        'search only one attributes - nowadays we use 25-Qt
                        q_skut = GetPipeRealFlow(usek)
                        ' A missing flow skips the pipe in modes 2 and 3; mode 1 never reads the
                        ' flow.
                        If q_skut = Integer.MaxValue Then
                            boolEval_q_skut = False
                        End If
                    End If

                    'get constant pipe attributes
                    If boolEval_q_skut Then
                        Dim pipe_slope As Double = GetPipeSlope(usek, True)

                        ' Slope is stored in per mille and converted to m/m for the calculator, so
                        ' 5 becomes 0.005. Calls below pass Abs(pipe_slope), which computes
                        ' reverse-sloped pipes with the magnitude of their slope.
                        If pipe_slope <> Integer.MaxValue Then
                            pipe_slope = pipe_slope / 1000

                            Dim profile_typ As Integer
                            Dim profile_geometrie As enumWKBGeometry
                            Dim profile_sirka As Double
                            Dim profile_vyska As Double
                            Dim profile_drsnost As Double
                            Dim profile_kapacita_q As Double
                            Dim profile_kapacita_v As Double
                            Dim b_siltation As Boolean = False

                            ' Only pipes whose profile type, size, outline and roughness can be
                            ' resolved reach the calculation.
                            If GetPipeProfileCharacteristics(usek, profile_typ, profile_sirka, profile_vyska, profile_geometrie, profile_definice_x, profile_definice_y, profile_drsnost) Then
                                Select Case what_to_recompute
                                    Case 1
                                        ' Outputs are zeroed before each call so that a previous
                                        ' pipe's results cannot be written to this pipe through
                                        ' the ByRef parameters.
                                        profile_kapacita_q = 0D
                                        profile_kapacita_v = 0D
                                        'Compute and SET CAPACITY ATTRIBUTES 
                                        b_siltation = GetAttributesOfProfile_Capacity(vyp_drsnost_typ, profile_typ, profile_sirka, profile_vyska, profile_geometrie, profile_definice_x, profile_definice_y, Abs(pipe_slope), profile_drsnost, profile_kapacita_q, profile_kapacita_v)
                                        ' b_siltation is only the calculator's success flag here;
                                        ' attributes are written only when the library reports
                                        ' success.
                                        If b_siltation Then
                                            SetPipeCapacityFlow(usek, Math.Round(profile_kapacita_q, 4))
                                            SetPipeCapacityVelocity(usek, Math.Round(profile_kapacita_v, 3))
                                        End If
                                    Case 2
                                        v_skut = 0D
                                        h_skut = 0D
                                        b_skut = 0D
                                        s_skut = 0D
                                        r_skut = 0D
                                        'Compute and SET UNIFORM-FLOW ATTRIBUTES BY FLOW
                                        b_siltation = GetAttributesOfProfile_UniformFlow_ByFlow(vyp_drsnost_typ, profile_typ, profile_sirka, profile_vyska, profile_geometrie, profile_definice_x, profile_definice_y, Abs(pipe_slope), profile_drsnost, q_skut, v_skut, h_skut, b_skut, s_skut, r_skut)
                                        If b_siltation Then
                                            SetPipeRealVelocity(usek, Math.Round(v_skut, 4))
                                            SetPipeRealWaterLevel(usek, Math.Round(h_skut, 3))
                                            SetPipeRealWaterLevelWidth(usek, Math.Round(b_skut, 3))
                                            SetPipeRealWaterLevelArea(usek, Math.Round(s_skut, 5))
                                            SetPipeRealWaterLevelHydraulicRadius(usek, Math.Round(r_skut, 3))
                                            ' Froude number and shear stress are derived from the
                                            ' just-computed velocity, width, area and hydraulic
                                            ' radius, and are stored without the rounding applied
                                            ' to the other results.
                                            Dim fr_skut As Double = GetFroudeNumber(v_skut, b_skut, s_skut)
                                            Dim tu_skut As Double = GetShearStress(r_skut, Abs(pipe_slope))
                                            SetPipeRealFroudeNumber(usek, fr_skut)
                                            SetPipeRealShearStress(usek, tu_skut)
                                        End If
                                    Case 3
                                        q_skut_minimum = q_skut / minimum_flow_ratio
                                        v_skut = 0D
                                        h_skut = 0D
                                        r_skut = 0D
                                        tu_nedostatecny = 0D
                                        i_nedostatecny = 0D
                                        'Compute and SET SILTING ATTRIBUTES BY FLOW
                                        If ComputePipeSiltingParameters(vyp_drsnost_typ, profile_typ, profile_sirka, profile_vyska, profile_geometrie, profile_definice_x, profile_definice_y, Abs(pipe_slope), profile_drsnost, q_skut_minimum, v_skut, h_skut, r_skut, tu_nedostatecny, i_nedostatecny) Then
                                            SetPipeSiltingParam_Flow(usek, Math.Round(q_skut_minimum, 4))
                                            SetPipeSiltingParam_Velocity(usek, Math.Round(v_skut, 4))
                                            SetPipeSiltingParam_WaterLevel(usek, Math.Round(h_skut, 3))
                                            SetPipeSiltingParam_HydraulicRadius(usek, Math.Round(r_skut, 3))
                                            SetPipeSiltingParam_ShearStress(usek, Math.Round(tu_nedostatecny, 2))
                                            ' The minimum slope comes back in m/m and is stored in
                                            ' per mille; 0.00407 becomes 4.07.
                                            SetPipeSiltingParam_MinSlope(usek, Math.Round(1000D * i_nedostatecny, 2))
                                        End If
                                End Select
                            End If
                        End If
                    End If
                End If
            Next
            ' The table is handed back once after the loop, so an exception part-way through skips
            ' this assignment.
            sellaTiaService.Table("k_usek") = featTab
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:GlobalRecomputePipeValuesByHydrComp", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Single-pipe version of mode 1 of GlobalRecomputePipeValuesByHydraVyp, computing capacity
    ''' flow and velocity for one pipe with the given author code. Nothing is written if slope,
    ''' profile or the calculation is unavailable.
    ''' </summary>
    Friend Sub RecomputePipeValuesOfCapacityFlowAndVelocity(ByVal usek As IFeature, ByVal vyp_drsnost_typ As Integer)
        Try
            If usek IsNot Nothing Then
                Dim pipe_slope As Double = GetPipeSlope(usek, True)
                If pipe_slope <> Integer.MaxValue Then
                    pipe_slope = pipe_slope / 1000

                    Dim profile_typ As Integer
                    Dim profile_geometrie As enumWKBGeometry
                    Dim profile_sirka As Double
                    Dim profile_vyska As Double
                    Dim profile_definice_x() As Double = New Double() {}
                    Dim profile_definice_y() As Double = New Double() {}
                    Dim profile_drsnost As Double
                    Dim profile_kapacita_q As Double
                    Dim profile_kapacita_v As Double

                    If GetPipeProfileCharacteristics(usek, profile_typ, profile_sirka, profile_vyska, profile_geometrie, profile_definice_x, profile_definice_y, profile_drsnost) Then
                        profile_kapacita_q = 0D
                        profile_kapacita_v = 0D
                        'Compute and SET CAPACITY ATTRIBUTES 
                        If GetAttributesOfProfile_Capacity(vyp_drsnost_typ, profile_typ, profile_sirka, profile_vyska, profile_geometrie, profile_definice_x, profile_definice_y, Abs(pipe_slope), profile_drsnost, profile_kapacita_q, profile_kapacita_v) Then
                            SetPipeCapacityFlow(usek, Math.Round(profile_kapacita_q, 4))
                            SetPipeCapacityVelocity(usek, Math.Round(profile_kapacita_v, 3))
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:RecomputePipeValuesOfCapacityFlowAndVelocity", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the water depth below terrain for every node in "k_uzel". If the column check
    ''' with code 4 fails, it exits before touching any node.
    ''' </summary>
    Public Sub GlobalRecomputeNodeWaterDepth()
        Try
            Dim featTab As IFeatureTable = sellaTiaService.Table("k_uzel")
            If featTab.Features.Count > 0 Then
                If Not CheckNodeColumnsExist(4) Then Exit Sub
                Dim max_val As Integer = featTab.Features.Count - 1
                Dim curr_val As Integer = 0
                sellaTiaService.ProgressValue(curr_val)
                For i As Integer = 0 To max_val
                    If CInt(100 * i / (max_val + 1)) <> curr_val Then
                        curr_val = CInt(100 * i / (max_val + 1))
                        sellaTiaService.ProgressValue(curr_val)
                    End If
                    RecomputeNodeWaterDepth(featTab.Features(i))
                Next
                sellaTiaService.Table("k_uzel") = featTab
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:GlobalRecomputeNodeWaterDepth", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Depth is terrain level minus maximum water level, rounded to 2 decimals: terrain 245.30 with
    ''' maximum level 244.85 gives 0.45, and a level above terrain gives a negative depth. Disabled
    ''' nodes, and nodes missing either value, are left unchanged.
    ''' </summary>
    Private Sub RecomputeNodeWaterDepth(ByVal uzel As IFeature)
        Try
            If uzel IsNot Nothing AndAlso uzel.Enabled Then
                Dim uzel_tery_down As Double = GetNodeTerrainLevel(uzel)
                If uzel_tery_down <> Integer.MaxValue Then
                    Dim uzel_hladina_max_down As Double = GetNodeMaxWaterLevel(uzel)
                    If uzel_hladina_max_down <> Integer.MaxValue Then
                        Dim up_depth As Double = uzel_tery_down - uzel_hladina_max_down
                        SetNodeWaterDepth(uzel, Math.Round(up_depth, 2))
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:RecomputePipeWaterDepth", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Pipe counterpart of GlobalRecomputeNodeWaterDepth, gated by pipe column check code 5.
    ''' </summary>
    Public Sub GlobalRecomputePipeWaterDepth()
        Try
            Dim featTab As IFeatureTable = sellaTiaService.Table("k_usek")
            If featTab.Features.Count > 0 Then
                If Not CheckPipeColumnsExist(5) Then Exit Sub
                Dim max_val As Integer = featTab.Features.Count - 1
                Dim curr_val As Integer = 0
                sellaTiaService.ProgressValue(curr_val)
                For i As Integer = 0 To max_val
                    If CInt(100 * i / (max_val + 1)) <> curr_val Then
                        curr_val = CInt(100 * i / (max_val + 1))
                        sellaTiaService.ProgressValue(curr_val)
                    End If
                    RecomputePipeWaterDepth(featTab.Features(i))
                Next
                sellaTiaService.Table("k_usek") = featTab
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:GlobalRecomputePipeWaterDepth", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' For each enabled, connected pipe, the terrain of each end node is paired with the pipe's own
    ''' maximum water level at that end. Both depths are written, together with the smaller of the
    ''' two. Example: terrain 250.0 and 249.0 with levels 248.8 and 248.5 give 1.20 upstream, 0.50
    ''' downstream and 0.50 minimum.
    ''' </summary>
    Private Sub RecomputePipeWaterDepth(ByVal usek As IFeature)
        Try
            If usek IsNot Nothing AndAlso usek.Enabled Then
                If usek.FromConnection IsNot Nothing AndAlso (usek.FromConnection.FeatureID.Length > 0) Then
                    Dim uzel_up As IFeature = GetPipeUpstreamNode(usek)
                    Dim uzel_dn As IFeature = GetPipeDownstreamNode(usek)
                    If uzel_up IsNot Nothing AndAlso uzel_dn IsNot Nothing Then
                        Dim uzel_up_tery As Double = GetNodeTerrainLevel(uzel_up)
                        Dim uzel_dn_tery As Double = GetNodeTerrainLevel(uzel_dn)
                        If uzel_up_tery <> Integer.MaxValue AndAlso uzel_dn_tery <> Integer.MaxValue Then
                            Dim uzel_up_max_hladina As Double = GetPipeMaxUpstreamWaterLevel(usek)
                            Dim uzel_dn_max_hladina As Double = GetPipeMaxDownstreamWaterLevel(usek)
                            If uzel_up_max_hladina <> Integer.MaxValue AndAlso uzel_dn_max_hladina <> Integer.MaxValue Then
                                Dim i_pr_hloubka As Double = uzel_up_tery - uzel_up_max_hladina
                                Dim i_zp_hloubka As Double = uzel_dn_tery - uzel_dn_max_hladina
                                SetPipeUpstreamWaterDepth(usek, Math.Round(i_pr_hloubka, 2))
                                SetPipeDownstreamWaterDepth(usek, Math.Round(i_zp_hloubka, 2))
                                ' The minimum uses the unrounded depths and is rounded only
                                ' afterwards.
                                SetPipeMinWaterDepth(usek, Math.Round(Math.Min(i_pr_hloubka, i_zp_hloubka), 2))
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:RecomputePipeWaterDepth", ex, "")
        End Try
    End Sub

    'Recalculation length, slope and time of concentration of selected catchments
    Public Sub GlobalRecomputeCatchmentLengthSlopeToc()
        ' Recomputes flow length, slope and time of concentration for every catchment in "povodi",
        ' gated by catchment column check code 1.
        Try
            Dim featTab As IFeatureTable = sellaTiaService.Table("povodi")
            If featTab.Features.Count > 0 Then
                If Not CheckCatchmentColumnsExist(1) Then Exit Sub
                Dim max_val As Integer = featTab.Features.Count - 1
                Dim curr_val As Integer = 0
                sellaTiaService.ProgressValue(curr_val)
                For i As Integer = 0 To max_val
                    If CInt(100 * i / (max_val + 1)) <> curr_val Then
                        curr_val = CInt(100 * i / (max_val + 1))
                        sellaTiaService.ProgressValue(curr_val)
                    End If
                    RecomputeCatchmentLengthSlopeToc(featTab.Features(i))
                Next
                sellaTiaService.Table("povodi") = featTab
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:GlobalRecomputeCatchmentLengthAndSlope", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Flow length is the largest plan distance from the connected node's first vertex to any
    ''' vertex of the catchment outline. Slope is the rise from the node's terrain level to that
    ''' vertex's Z divided by the length. Time of concentration is 0.0194*L^0.77*slope^-0.385.
    ''' Example: L = 400 and a rise of 4.0 give slope 0.01, stored as 10.0 per mille, and a time of
    ''' about 11.52.
    ''' </summary>
    Private Sub RecomputeCatchmentLengthSlopeToc(ByVal povodi As IFeature)
        Try
            If povodi IsNot Nothing Then
                If povodi.Enabled Then
                    Dim uzel As IFeature = GetCatchmentConnectedNode(povodi)
                    If uzel IsNot Nothing Then
                        ' Vertex count turned into the last index for the loop; a catchment with
                        ' no vertices is skipped.
                        Dim num_of_vertexes As Integer = povodi.GraphicObject.NumberOfVertexes
                        If num_of_vertexes > 0 Then
                            num_of_vertexes = num_of_vertexes - 1
                            Dim max_ind As Integer = -1
                            Dim max_L As Double = 0
                            Dim act_L As Double = 0
                            Dim arrP As List(Of unEdPoint) = povodi.GraphicObject.Vertexes
                            For i As Integer = 0 To num_of_vertexes
                                act_L = PointToPointDistance(uzel.GraphicObject.Vertexes(0), arrP(i), False)
                                ' Strict comparison, so when several vertices tie at the maximum
                                ' distance the first one is kept.
                                If act_L > max_L Then
                                    max_L = act_L
                                    max_ind = i
                                End If
                            Next
                            ' Requires a farthest vertex at a positive distance; a zero length
                            ' would make the slope division fail.
                            If max_ind > -1 AndAlso max_L > 0.0 Then
                                Dim dh_up As Double = GetNodeTerrainLevel(uzel)
                                If dh_up <> Integer.MaxValue Then
                                    Dim dh_povodi As Double = arrP(max_ind).Z
                                    If dh_povodi <> Integer.MaxValue Then
                                        Dim skl_povodi As Double = (dh_povodi - dh_up) / max_L
                                        ' The floor keeps the negative power finite. A flat
                                        ' catchment, or one whose far vertex lies below the node,
                                        ' would otherwise give a zero or negative slope, so for
                                        ' example -0.002 is raised to 0.0005 and stored as 0.5.
                                        If skl_povodi < 0.0005 Then skl_povodi = 0.0005
                                        Dim doba_kon As Double = 0.0194 * Pow(max_L, 0.77) * Pow(skl_povodi, -0.385)
                                        SetCatchmentLength(povodi, Math.Round(max_L, 2))
                                        ' Length, slope and time are written together, and only
                                        ' when every input was available; the slope is stored in
                                        ' per mille.
                                        SetCatchmentSlope(povodi, Math.Round(skl_povodi * 1000, 1))
                                        SetCatchmentTimeOfConcentration(povodi, Math.Round(doba_kon, 3))
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:RecomputeCatchmentLengthSlopeToc", ex, "")
        End Try
    End Sub

    'Summary values to node - connected catchment area
    Public Function GlobalSumToNode_ConnectedArea() As Integer
        ' Writes each enabled node's summed connected catchment area to delta_plocha_povodi, then
        ' starts the network walk that accumulates it downstream into sum_plocha_povodi. Returns
        ' the walk's result code: 0 when it finishes, 2 when no start nodes exist, and higher
        ' codes for data errors. The function also returns 0 if an exception is caught.
        GlobalSumToNode_ConnectedArea = 0
        Try
            CheckNodeColumnsExist(1)
            Dim curr_val As Integer = 0
            Dim node_area As Double = 0D
            Dim act_area As Double = 0D
            Dim selectedNode As IFeature
            Dim listCatch As List(Of IFeature) = New List(Of IFeature)
            selectedNode = Nothing
            Dim listNode As List(Of IFeature) = sellaTiaService.Table("k_uzel").SelectFeatures("ENABLED=True")
            Dim max_val As Integer = listNode.Count - 1
            sellaTiaService.ProgressValue(curr_val)
            For i As Integer = 0 To max_val
                selectedNode = listNode(i)
                node_area = 0D
                listCatch = GetNodeConnectedCatchments(selectedNode)
                If listCatch IsNot Nothing AndAlso listCatch.Count > 0 Then
                    For j As Integer = 0 To listCatch.Count - 1
                        act_area = GetCatchmentArea(listCatch.Item(j))
                        ' A catchment with a missing area contributes 0 instead of breaking the
                        ' sum.
                        If act_area = Integer.MaxValue Then act_area = 0D
                        node_area = node_area + act_area
                    Next
                End If
                ' A value is written for every enabled node, including 0 for nodes with no
                ' catchment, so the later summing never meets a stale increment on an enabled
                ' node.
                selectedNode.DataRow("delta_plocha_povodi") = node_area
                curr_val = CInt(100 * i / (max_val + 1))
                sellaTiaService.ProgressValue(curr_val)
            Next
            GlobalSumToNode_ConnectedArea = GlobalOverSystemRecomputeOrder(enumOverSystemFunction.SumOverNodes, "delta_plocha_povodi", "sum_plocha_povodi")
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:GlobalSumToNode_ConnectedArea", ex, "")
        End Try
    End Function

    'Summary values to link - local area
    Public Function GlobalSumToLink_ConnectedArea() As Integer
        ' Spreads each enabled catchment's area over the enabled pipes whose c_povodi names it, in
        ' proportion to pipe length, then accumulates the result downstream over links. Example:
        ' an area of 2.0 served by pipes of 30 m and 70 m gives 0.6 and 1.4.
        GlobalSumToLink_ConnectedArea = 0
        Try
            CheckPipeColumnsExist(4)
            ' The area lies on the pipes here: the manholes add none of their own to the sums.
            CheckNodeColumnsExist(1)
            For Each node As IFeature In sellaTiaService.Table("k_uzel").SelectFeatures("ENABLED=True")
                node.DataRow("delta_plocha_povodi") = 0D
            Next
            Dim i_num As Integer = 0
            Dim curr_val As Integer = 0
            Dim cat_area As Double = 0D
            Dim tot_len As Double = 0D
            Dim lin_len As Double = 0D
            Dim listLink As List(Of IFeature) = New List(Of IFeature)
            Dim actCatch As String = String.Empty
            Dim listCatch As List(Of IFeature) = sellaTiaService.Table("povodi").SelectFeatures("ENABLED=True")
            Dim max_cat As Integer = listCatch.Count - 1
            sellaTiaService.ProgressValue(curr_val)
            For j As Integer = 0 To max_cat
                actCatch = listCatch.Item(j).sellaTiaID
                ' The catchment ID is inserted between quotes in the filter string, so only pipes
                ' whose c_povodi equals that ID exactly are selected.
                listLink = sellaTiaService.Table("k_usek").SelectFeatures(String.Format("ENABLED=True and c_povodi='{0}'", actCatch))
                If listLink IsNot Nothing AndAlso listLink.Count > 0 Then
                    cat_area = GetCatchmentArea(listCatch.Item(j))
                    If cat_area = Integer.MaxValue Then cat_area = 0D
                    tot_len = 0D
                    i_num = listLink.Count - 1
                    'all links of act_catch must ENABLED = True
                    For i As Integer = 0 To i_num
                        lin_len = GetPipeLength(listLink.Item(i), False)
                        If lin_len = Integer.MaxValue Then lin_len = 0D
                        tot_len = tot_len + lin_len
                    Next
                    For i As Integer = 0 To i_num
                        ' If every pipe length is missing or zero, the total is 0 and each pipe
                        ' gets 0, which avoids division by zero.
                        If tot_len <> 0D Then
                            lin_len = GetPipeLength(listLink.Item(i), False)
                            lin_len = cat_area * (lin_len / tot_len)
                        Else
                            lin_len = 0D
                        End If
                        listLink.Item(i).DataRow("delta_plocha_povodi") = lin_len
                    Next
                End If
                ' Progress here counts catchments, not pipes.
                curr_val = CInt(100 * j / (max_cat + 1))
                sellaTiaService.ProgressValue(curr_val)
            Next
            ' Links carry the increments in this mode, so the walk runs with SumOverLinks while
            ' reading and writing the same column names as the node variant.
            GlobalSumToLink_ConnectedArea = GlobalOverSystemRecomputeOrder(enumOverSystemFunction.SumOverLinks, "delta_plocha_povodi", "sum_plocha_povodi")
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:GlobalSumToLink_ConnectedArea", ex, "")
        End Try
    End Function

    'Summary values to node - connected inflow to node
    Public Function GlobalSumToNode_ConnectedLocalInflow(Optional ByVal boolWithSumary As Boolean = True) As Integer
        ' Sums the values of the inflow features connected to each enabled node into
        ' delta_q_uzlovy_vtok. With boolWithSumary False it stops there, leaving the summed column
        ' untouched and returning 0.
        GlobalSumToNode_ConnectedLocalInflow = 0
        Try
            CheckNodeColumnsExist(2)
            Dim curr_val As Integer = 0
            Dim node_flow As Double = 0D
            Dim act_flow As Double = 0D
            Dim selectedNode As IFeature
            Dim listInflow As List(Of IFeature) = New List(Of IFeature)
            selectedNode = Nothing
            Dim listNode As List(Of IFeature) = sellaTiaService.Table("k_uzel").SelectFeatures("ENABLED=True")
            Dim max_val As Integer = listNode.Count - 1
            sellaTiaService.ProgressValue(curr_val)
            For i As Integer = 0 To max_val
                selectedNode = listNode(i)
                node_flow = 0D
                listInflow = GetNodeConnectedNodeInflows(selectedNode)
                If listInflow IsNot Nothing AndAlso listInflow.Count > 0 Then
                    For j As Integer = 0 To listInflow.Count - 1
                        act_flow = GetNodeInflowValue(listInflow.Item(j))
                        ' An inflow feature with a missing value adds 0.
                        If act_flow = Integer.MaxValue Then act_flow = 0D
                        node_flow = node_flow + act_flow
                    Next
                End If
                selectedNode.DataRow("delta_q_uzlovy_vtok") = node_flow
                curr_val = CInt(100 * i / (max_val + 1))
                sellaTiaService.ProgressValue(curr_val)
            Next
            If boolWithSumary Then
                ' The downstream total goes to sum_q_uzlovy_vtok.
                GlobalSumToNode_ConnectedLocalInflow = GlobalOverSystemRecomputeOrder(enumOverSystemFunction.SumOverNodes, "delta_q_uzlovy_vtok", "sum_q_uzlovy_vtok")
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:GlobalSumToNode_ConnectedLocalInflow", ex, "")
        End Try
    End Function

    'Summary values to node - connected inhabitants
    Public Function GlobalSumToNode_ConnectedInhabitants() As Integer
        ' Same pattern as the area routine, using the inhabitant count of the connected
        ' catchments: delta_obyvatel_povodi is written per node, then accumulated into
        ' sum_obyvatel_povodi.
        GlobalSumToNode_ConnectedInhabitants = 0
        Try
            CheckNodeColumnsExist(3)
            Dim curr_val As Integer = 0
            Dim node_inhab As Double = 0D
            Dim act_inhab As Double = 0D
            Dim selectedNode As IFeature
            Dim listInhab As List(Of IFeature) = New List(Of IFeature)
            selectedNode = Nothing
            Dim listNode As List(Of IFeature) = sellaTiaService.Table("k_uzel").SelectFeatures("ENABLED=True")
            Dim max_val As Integer = listNode.Count - 1
            sellaTiaService.ProgressValue(curr_val)
            For i As Integer = 0 To max_val
                selectedNode = listNode(i)
                node_inhab = 0D
                listInhab = GetNodeConnectedCatchments(selectedNode)
                If listInhab IsNot Nothing AndAlso listInhab.Count > 0 Then
                    For j As Integer = 0 To listInhab.Count - 1
                        act_inhab = GetCatchmentInhabitant(listInhab.Item(j))
                        ' A missing inhabitant count adds 0.
                        If act_inhab = Integer.MaxValue Then act_inhab = 0D
                        node_inhab = node_inhab + act_inhab
                    Next
                End If
                selectedNode.DataRow("delta_obyvatel_povodi") = node_inhab
                curr_val = CInt(100 * i / (max_val + 1))
                sellaTiaService.ProgressValue(curr_val)
            Next
            GlobalSumToNode_ConnectedInhabitants = GlobalOverSystemRecomputeOrder(enumOverSystemFunction.SumOverNodes, "delta_obyvatel_povodi", "sum_obyvatel_povodi")
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:GlobalSumToNode_ConnectedInhabitants", ex, "")
        End Try
    End Function

    ''' <summary>
    ''' Runs the downstream walk from every input node returned by GetListOfInputUpstreamNodes.
    ''' Return codes: 0 means the walk completed, 1 means the last start node was left waiting for
    ''' unvisited inflows, 2 means there were no start nodes or a downstream node was missing, and 3
    ''' to 9 are the data errors listed in UpdateSummaryDictionaryOfLink.
    ''' </summary>
    Public Function GlobalOverSystemRecomputeOrder(ByVal run_function As enumOverSystemFunction, Optional ByVal sum_from As String = "", Optional ByVal sum_to As String = "") As Integer
        Dim boolVal As Integer = 0
        Try
            OverSystem_Function = run_function
            ' Only the summing modes get fresh dictionaries and column names. Under RationalMethod
            ' these fields keep whatever the previous run left in them.
            If OverSystem_Function = enumOverSystemFunction.SumOverNodes OrElse OverSystem_Function = enumOverSystemFunction.SumOverLinks Then
                SumDict_Node = New Dictionary(Of String, Double)
                SumDict_Link = New Dictionary(Of String, Double)
                OverSystem_Sum_From = sum_from
                OverSystem_Sum_To = sum_to
            End If
            ' The walk treats Selected as its visited marker and expects every feature to start
            ' unselected, so this call must come before the first FlowThroughNode.
            ClearSelectionOfBrararexStructureData()

            Dim listInput As List(Of IFeature) = GetListOfInputUpstreamNodes(True)

            If listInput Is Nothing OrElse listInput.Count = 0 Then
                Return 2
            End If

            Dim max_val As Integer = listInput.Count - 1
            Dim curr_val As Integer = 0
            sellaTiaService.ProgressValue(curr_val)
            For i As Integer = 0 To max_val
                If listInput(i) IsNot Nothing Then
                    boolVal = FlowThroughNode(listInput(i))
                    ' Codes 0 and 1 let the loop continue with the next start node, because 1 only
                    ' means that branch must wait for another inflow. Any code above 1 stops the
                    ' whole run.
                    If boolVal > 1 Then Exit For
                End If
                curr_val = CInt(100 * i / (max_val + 1))
                sellaTiaService.ProgressValue(curr_val)
            Next
            ' Redraws once after the walk, so that features now marked Selected become visible.
            sellaTiaService.Redraw()
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:GlobalOverSystemRecomputeOrder", ex, "")
        End Try
        Return boolVal
    End Function

    ''' <summary>
    ''' Visits a node and then follows its outgoing conduits. The node is processed only after every
    ''' incoming edge feature is Selected; until then it returns 1, and the last arriving branch
    ''' completes it. Once processed, it stores the node total, divides it among the outgoing links
    ''' and recurses into each link through FlowThroughLine. Recursion depth therefore grows with
    ''' the longest flow path.
    ''' </summary>
    Friend Function FlowThroughNode(ByVal node As IFeature) As Integer
        'RETURN VALUES
        'boolVal = 0: OK
        'boolVal = 1: data error: selected = true
        'boolVal = 2: data error: selected = false and node value not defined (dictionary missing)
        FlowThroughNode = 0
        Try
            'test real inflows to node
            Dim upstream_conduits As List(Of IFeature) = Nothing
            ' Only features whose parent table is an edge type count as conduits; other upstream
            ' features are ignored.
            Dim listUp As List(Of IFeature) = sellaTiaService.GetListOfUpstreamFeatures(node)
            If listUp IsNot Nothing AndAlso listUp.Count > 0 Then
                For i As Integer = 0 To listUp.Count - 1
                    If listUp.Item(i).Parent.FeatureType = enumFeatureType.Edge Then
                        If upstream_conduits Is Nothing Then upstream_conduits = New List(Of IFeature)
                        upstream_conduits.Add(listUp.Item(i))
                    End If
                Next
            End If

            'Testing error situation 1
            'If all inputs to node are defined and selected = True then we compute sum of the node upstream input values
            'If no inputs to node then summary value for node = 0 (computing)
            'If any inputs to node is not defined and selected = False then wait on another iteration picking of the node
            If upstream_conduits IsNot Nothing AndAlso upstream_conduits.Count > 0 Then
                ' Example: at a junction with two inflow pipes, the walk arriving along the first
                ' pipe finds the second still unselected and returns 1. The arrival along the
                ' second pipe then sees both selected and processes the node exactly once, which
                ' matters because the dictionaries below reject duplicate keys.
                For i As Integer = 0 To upstream_conduits.Count - 1
                    If upstream_conduits(i).Selected = False Then
                        Return 1
                    End If
                Next
            End If

            'Computation of node value in this step
            'In this step can be all inputs of node selected = True and node value must be computed and add to dictionary
            If FlowThroughNode = 0 Then
                If OverSystem_Function <> enumOverSystemFunction.NotSet Then
                    If OverSystem_Function = enumOverSystemFunction.RationalMethod Then
                        ' At this point every upstream conduit already has an entry in
                        ' SumDict_Link, which the node update reads.
                        UpdateSummaryRationalMethod_DictionaryOfNode(node, upstream_conduits)
                    Else
                        UpdateSummaryDictionaryOfNode(node, upstream_conduits)
                    End If
                End If
            End If

            'test real outflows from node
            Dim downstream_conduits As List(Of IFeature) = Nothing
            ' listUp is reused to hold the downstream neighbours.
            listUp = sellaTiaService.GetListOfDownstreamFeatures(node)
            If listUp IsNot Nothing AndAlso listUp.Count > 0 Then
                For i As Integer = 0 To listUp.Count - 1
                    If listUp.Item(i).Parent.FeatureType = enumFeatureType.Edge Then
                        If downstream_conduits Is Nothing Then downstream_conduits = New List(Of IFeature)
                        downstream_conduits.Add(listUp.Item(i))
                    End If
                Next
            End If

            If downstream_conduits IsNot Nothing AndAlso downstream_conduits.Count > 0 Then
                'In this step can be all downstream conduits of node selected = false and value of links will compute
                'In this step an windmill-situation testing must provide: if node is valve then we add value only to one unselected conduit
                'There is no test before because a forward data error is none in this situation
                If node.SubType = 199 AndAlso downstream_conduits.Count = 1 AndAlso downstream_conduits(0).FromConnection.FeatureID.Equals(node.sellaTiaID) = False Then
                    node.Selected = True
                Else
                    If OverSystem_Function <> enumOverSystemFunction.NotSet Then
                        ' A nonzero code from the link update, for example a data error found in
                        ' the node layout, stops the walk below this node.
                        FlowThroughNode = UpdateSummaryDictionaryOfLink(node, downstream_conduits)
                    End If
                End If
                'call flowthroughline(downstream_conduits) if it is possible
                If FlowThroughNode = 0 Then
                    For i As Integer = 0 To downstream_conduits.Count - 1
                        ' Only codes above 1 leave the loop. A 1 returned from one branch is
                        ' replaced by the next branch's result, so the node returns the code of
                        ' the last branch it followed.
                        FlowThroughNode = FlowThroughLine(downstream_conduits(i))
                        If FlowThroughNode > 1 Then Exit For
                    Next
                End If
            End If
            ' Releases the local lists; the features themselves are untouched.
            downstream_conduits = Nothing
            upstream_conduits = Nothing
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:FlowThroughNode", ex, "")
        End Try
    End Function
    ''' <summary>
    ''' Visits one conduit: it waits while any enabled subtype-199 node pointing at this line is
    ''' still unselected, adds the line's own increment, marks the line Selected and continues at
    ''' its downstream node. The walk ends with code 2 when that node cannot be found.
    ''' </summary>
    Private Function FlowThroughLine(ByVal line As IFeature) As Integer
        'RETURN VALUES
        'boolVal = 0: OK
        'boolVal = 1: data error: selected = false and node value not defined (dictionary missing)
        'boolVal = 2: data error: downstream node does not exist
        FlowThroughLine = 0
        Try
            'Testing error situation 1
            'If downstream node of the line have unselected inputs then FlowThroughLine return=true
            Dim listNode As List(Of IFeature) = sellaTiaService.Table("k_uzel").SelectFeatures(String.Format("ENABLED=True AND SUB_TYPE=199 AND TO_FEATURE='{0}' AND TO_FEATURE_ID='{1}'", line.Parent.Name, line.sellaTiaID))
            If listNode IsNot Nothing AndAlso listNode.Count > 0 Then
                For i As Integer = 0 To listNode.Count - 1
                    If listNode(i).Selected = False Then Return 1
                Next
            End If

            'Computation of line value in this step
            'In this step can be selected = true
            If FlowThroughLine = 0 Then
                If OverSystem_Function = enumOverSystemFunction.SumOverLinks OrElse OverSystem_Function = enumOverSystemFunction.SumOverNodesAndLinks Then
                    ' The stored share of the upstream node total is combined with the line's own
                    ' column values, when its table has them.
                    ComputeSummaryOverLink(line)
                ElseIf OverSystem_Function = enumOverSystemFunction.RationalMethod Then
                    ComputeSummaryRationalMethod_OverLink(line)
                End If

                ' The line must be marked before recursing, because the downstream node's inflow
                ' test checks exactly this flag.
                line.Selected = True
                Dim node_dn As IFeature = GetPipeDownstreamNode(line)
                If node_dn IsNot Nothing Then
                    FlowThroughLine = FlowThroughNode(node_dn)
                Else
                    ' A pipe without a downstream node ends the run with code 2 and an error
                    ' entry.
                    FlowThroughLine = 2
                    GlobalWriteError("sellaTiaObvebexCalculation:FlowThroughLine", Nothing, String.Format("data error: object does not exist"))
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:FlowThroughLine", ex, "")
        End Try
    End Function

    ''' <summary>
    ''' Node total = sum of the SumDict_Link entries of all upstream conduits, stored under the node
    ''' ID; with no upstream conduits the total is 0. Example: inflow links holding 0.8 and 0.7 give
    ''' 1.5 before the node's own increment is added. Dictionary.Add raises an exception for a node
    ''' ID that already has an entry, and the Catch only logs it.
    ''' </summary>
    Private Sub UpdateSummaryDictionaryOfNode(ByVal node As IFeature, ByVal ListOfUpstreamLinks As List(Of IFeature))
        Try
            'call updatesummaryonnode or the complex value is added on the node dictionary here
            'or initialize node dictionary by the sum of values of upstream links

            Dim dblSum As Double = 0D

            'update sum value of node (otok obemu vody, plochy povodí) (summary of the node inflow)
            If ListOfUpstreamLinks IsNot Nothing AndAlso ListOfUpstreamLinks.Count > 0 Then
                For i As Integer = 0 To ListOfUpstreamLinks.Count - 1
                    ' An upstream conduit without an entry raises KeyNotFoundException, and the
                    ' Catch logs it; the node entry is then never added, so later reads of this
                    ' node fail as well.
                    dblSum += SumDict_Link(ListOfUpstreamLinks(i).sellaTiaID)
                Next
            End If
            'relizace akumulace sumy na vystup z uzlu/ troubami napojenymi na uzel (primo L, nejspise za ramec mereni)
            SumDict_Node.Add(node.sellaTiaID, dblSum)
            'add updated value on node feature
            If OverSystem_Function = enumOverSystemFunction.SumOverNodes OrElse OverSystem_Function = enumOverSystemFunction.SumOverLinks Then
                ' In the summing modes the node's own increment is then added by
                ' ComputeSummaryOverNode.
                ComputeSummaryOverNode(node)
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:UpdateSummaryDictionaryOfNode", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Adds the node's own increment from the OverSystem_Sum_From column to its dictionary total,
    ''' treating DBNull as 0. The result is stored back in the dictionary, so the outgoing links are
    ''' split from it, and written to the OverSystem_Sum_To column. Example: inflow 1.5 plus local
    ''' 0.3 gives 1.8 in both places.
    ''' </summary>
    Private Sub ComputeSummaryOverNode(ByVal node As IFeature)
        Try
            Dim dSumVal As Double = SumDict_Node(node.sellaTiaID)
            If Not node.DataRow(OverSystem_Sum_From).GetType Is GetType(DBNull) Then dSumVal += CDbl(node.DataRow(OverSystem_Sum_From))
            SumDict_Node(node.sellaTiaID) = dSumVal
            node.DataRow(OverSystem_Sum_To) = dSumVal
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:ComputeSummaryOverNode", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Checks that the outgoing structures of a node are consistent, then gives each outgoing link
    ''' its share of the node total. A weir or pump node must have the matching subtype range and
    ''' must not mix weirs with pumps. The first rule that fails sets the code, which stops the
    ''' walk. Links get a share only when a code is still 0.
    ''' </summary>
    Private Function UpdateSummaryDictionaryOfLink(ByVal node As IFeature, ByVal ListOfDownstreamLinks As List(Of IFeature)) As Integer
        'RETURN VALUES
        'boolVal = 0: OK
        'boolVal = 2: data error: node or downstream links missing
        'boolVal = 3: data error: weir and pump in node
        'boolVal = 4: data error: bad node subtype
        'boolVal = 5: data error: no pipe/orifice leading out
        'boolVal = 6: data error: no weir in overflow node
        'boolVal = 7: data error: more than one weir-to-be-designed in node
        'boolVal = 8: data error: more than one pump of type pumping-whole-inflow in node
        'boolVal = 9: data error: more than one outflow/throttle pipe for weir-to-be-designed in node
        Dim boolVal As Integer = 0
        Try
            'Testing error situation 1
            If node Is Nothing OrElse ListOfDownstreamLinks Is Nothing OrElse ListOfDownstreamLinks.Count = 0 Then
                Return 2
            End If

            'get the actual sum from node
            Dim dblSum As Double = 0D
            ' RationalMethod keeps its own bookkeeping, so the summing dictionary is read only in
            ' the other modes; a missing node entry raises an exception here.
            If OverSystem_Function <> enumOverSystemFunction.RationalMethod Then
                dblSum = SumDict_Node(node.sellaTiaID)
            End If

            'pohon linkem
            Dim num_of_links As Integer = ListOfDownstreamLinks.Count - 1
            ' boolA marks which outgoing links receive a share of the node total; its indices
            ' follow ListOfDownstreamLinks.
            Dim boolA(num_of_links) As Boolean
            Dim num_of_positive_links As Integer = 0
            Dim listWeirs As List(Of Integer) = Nothing
            Dim listOrifices As List(Of Integer) = Nothing
            Dim listPumps As List(Of Integer) = Nothing
            Dim listPipes As List(Of Integer) = Nothing

            'vyjimka pro vodote ktere se muzou zacinat na odtokovem feature, uzel nesmi obsahovat jine vypocitane pritoky z horni casti site jako jsou kanaly
            '21-09-2021rozšíření kvůli koncovým uzlům území, nebudeme řešit jako vyjimku ale kontrolu springling pipe!
            If num_of_links = 0 AndAlso String.Equals(ListOfDownstreamLinks(0).Parent.Name, "k_usek") Then
                boolA(0) = True
                listPipes = New List(Of Integer)
                listPipes.Add(0)
                num_of_positive_links = 1
            Else

                Dim link_elevation(num_of_links) As Double
                ' Slot 0 passes the node invert level into the helper, which reads it before it
                ' overwrites the array with the per-link connection levels.
                link_elevation(0) = GetNodeInvertLevel(node)

                ' The helper fills boolA and the per-kind index lists. A list left as Nothing
                ' means the node has no link of that kind.
                num_of_positive_links = GetSupportForUpdateSummaryFromListOfFeatures(ListOfDownstreamLinks, boolA, link_elevation, listWeirs, listOrifices, listPumps, listPipes)

                ' Weir present: checked in order for several designable weirs (7), too many other
                ' outlets (9), a pump as well (3), a subtype outside 230 to 238 (4), and no pipe
                ' or orifice outlet (5).
                If listWeirs IsNot Nothing Then
                    num_of_links = listWeirs.Count - 1
                    'To je kontroverze: Pod uzlem nesmí existovat vodojem - vyjímku lze udělat někam tam, ale "budoucí" stav může být problém.
                    'Přece jen uzel je pro vodojem kontrolní bod a potřebuje mít možnost hledat hodnotu "všech jeho otoků" bez ohledu na jeho polohu
                    'vodojem může být v "derivaci" až "za" uzlem. Výjimku lze dělat na hodnotu vyřazení z počítaní sumy samozřejmě 
                    '(nevím je nastaveno vyřazení v grafické výstavbě uzel?)
                    Dim p_sum As Integer = 0
                    For i As Integer = 0 To num_of_links
                        Dim p_type As Integer = GetWeirComputationType(ListOfDownstreamLinks(listWeirs(i)))
                        ' Weirs whose computation type is 1, 2 or 3 are counted as to-be-designed;
                        ' more than one of them in a node is an error.
                        If 1 <= p_type AndAlso p_type <= 3 Then
                            p_sum += 1
                        End If
                    Next
                    If p_sum > 1 Then
                        boolVal = 7
                        GlobalWriteError("sellaTiaObvebexCalculation:UpdateSummaryDictionaryOfLink", Nothing, String.Format("data error: more than one weir-to-be-designed in node ({0})", node.sellaTiaID))
                    ElseIf p_sum = 1 AndAlso ListOfDownstreamLinks.Count > 2 Then
                        boolVal = 9
                        GlobalWriteError("sellaTiaObvebexCalculation:UpdateSummaryDictionaryOfLink", Nothing, String.Format("data error: more than one outflow/throttle pipe for weir-to-be-designed in node ({0})", node.sellaTiaID))
                    ElseIf listPumps IsNot Nothing Then
                        boolVal = 3
                        GlobalWriteError("sellaTiaObvebexCalculation:UpdateSummaryDictionaryOfLink", Nothing, String.Format("data error: weir and pump in node ({0})", node.sellaTiaID))
                    ElseIf Not (230 <= node.SubType AndAlso node.SubType < 239) Then
                        boolVal = 4
                        GlobalWriteError("sellaTiaObvebexCalculation:UpdateSummaryDictionaryOfLink", Nothing, String.Format("data error: bad node.subtype ({0})", node.sellaTiaID))
                    ElseIf listPipes Is Nothing AndAlso listOrifices Is Nothing Then
                        boolVal = 5
                        GlobalWriteError("sellaTiaObvebexCalculation:UpdateSummaryDictionaryOfLink", Nothing, String.Format("data error: no pipe/orifice leading out ({0})", node.sellaTiaID))
                    End If
                ElseIf listPumps IsNot Nothing Then
                    ' No weir but a pump: more than one pump of computation type 1 gives 8, and a
                    ' subtype outside 240 to 248 gives 4.
                    num_of_links = listPumps.Count - 1
                    Dim c_sum As Integer = 0
                    For i As Integer = 0 To num_of_links
                        If GetPumpComputationType(ListOfDownstreamLinks(listPumps(i))) = 1 Then
                            c_sum += 1
                        End If
                    Next
                    If c_sum > 1 Then
                        boolVal = 8
                        GlobalWriteError("sellaTiaObvebexCalculation:UpdateSummaryDictionaryOfLink", Nothing, String.Format("data error: more than one pump of type pumping-whole-inflow in node ({0})", node.sellaTiaID))
                    ElseIf listWeirs IsNot Nothing Then
                        boolVal = 3
                        GlobalWriteError("sellaTiaObvebexCalculation:UpdateSummaryDictionaryOfLink", Nothing, String.Format("data error: weir and pump in node ({0})", node.sellaTiaID))
                    ElseIf Not (240 <= node.SubType AndAlso node.SubType < 249) Then
                        boolVal = 4
                        GlobalWriteError("sellaTiaObvebexCalculation:UpdateSummaryDictionaryOfLink", Nothing, String.Format("data error: bad node.subtype ({0})", node.sellaTiaID))
                    End If
                ElseIf listPipes Is Nothing AndAlso listOrifices Is Nothing Then
                    boolVal = 5
                    GlobalWriteError("sellaTiaObvebexCalculation:UpdateSummaryDictionaryOfLink", Nothing, String.Format("data error: no pipe/orifice leading out ({0})", node.sellaTiaID))
                End If

                ' Second check from the subtype side: a node in 230 to 238 must actually contain a
                ' weir, and a node in 240 to 248 must not contain one.
                If boolVal = 0 Then
                    If 230 <= node.SubType AndAlso node.SubType < 239 Then
                        If listWeirs Is Nothing Then
                            boolVal = 6
                            GlobalWriteError("sellaTiaObvebexCalculation:UpdateSummaryDictionaryOfLink", Nothing, String.Format("data error: no weir in owerflow node ({0})", node.sellaTiaID))
                        ElseIf listPumps IsNot Nothing Then
                            boolVal = 3
                            GlobalWriteError("sellaTiaObvebexCalculation:UpdateSummaryDictionaryOfLink", Nothing, String.Format("data error: weir and pump in node ({0})", node.sellaTiaID))
                        ElseIf listPipes Is Nothing AndAlso listOrifices Is Nothing Then
                            boolVal = 5
                            GlobalWriteError("sellaTiaObvebexCalculation:UpdateSummaryDictionaryOfLink", Nothing, String.Format("data error: no pipe/orifice leading out ({0})", node.sellaTiaID))
                        End If
                    ElseIf 240 <= node.SubType AndAlso node.SubType < 249 Then
                        If listWeirs IsNot Nothing Then
                            boolVal = 3
                            GlobalWriteError("sellaTiaObvebexCalculation:UpdateSummaryDictionaryOfLink", Nothing, String.Format("data error: weir and pump in node ({0})", node.sellaTiaID))
                        End If
                    End If
                End If
            End If

            If boolVal = 0 Then
                ' If no link qualified in the first pass, all links are checked again against the
                ' node invert; in that pass orifices are compared by crest level, pumps always
                ' qualify, and weirs and unknown tables never do.
                If num_of_positive_links = 0 Then num_of_positive_links = CheckLinkElevationForUpdateSummaryDictionaryOfLink(GetNodeInvertLevel(node), ListOfDownstreamLinks, boolA)
                If OverSystem_Function = enumOverSystemFunction.RationalMethod Then
                    UpdateSummaryRationalMethod_DictionaryOfLink(node, ListOfDownstreamLinks)
                Else
                    ' Summing modes split the total equally among the qualifying links.
                    UpdateSummaryDictionaryOfLink_Inner(dblSum, num_of_positive_links, boolA, ListOfDownstreamLinks)
                End If
            End If

        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:UpdateSummaryDictionaryOfLink", ex, "")
        End Try
        Return boolVal
    End Function
    ''' <summary>
    ''' Gives each qualifying link an equal share of the node total and every other link 0. Example:
    ''' a total of 3.0 with three links of which two qualify gives 1.5, 1.5 and 0. When none
    ''' qualify, every link gets 0 and the total goes no further. Dictionary.Add raises an exception
    ''' for a link that already has an entry.
    ''' </summary>
    Private Sub UpdateSummaryDictionaryOfLink_Inner(ByVal dblSum As Double, ByVal num_of_links As Integer, ByVal boolArray() As Boolean, ByVal ListOfDownstreamLinks As List(Of IFeature))
        Try
            Dim DictVal As Double
            For i As Integer = 0 To ListOfDownstreamLinks.Count - 1
                If boolArray(i) AndAlso num_of_links > 0 Then
                    DictVal = dblSum / num_of_links
                    SumDict_Link.Add(ListOfDownstreamLinks(i).sellaTiaID, DictVal)
                Else
                    DictVal = 0D
                    SumDict_Link.Add(ListOfDownstreamLinks(i).sellaTiaID, DictVal)
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:UpdateSummaryDictionaryOfLink_Inner", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Adds the link's own increment, when its table has the From column and the value is not
    ''' DBNull, to its share. The result is stored in the dictionary for the downstream node and
    ''' written to the To column when the table has one. Tables without these columns pass the share
    ''' through unchanged.
    ''' </summary>
    Private Sub ComputeSummaryOverLink(ByVal link As IFeature)
        Try
            Dim dSumVal As Double = SumDict_Link(link.sellaTiaID)
            If link.Parent.DataTable.Columns.Contains(OverSystem_Sum_From) Then
                If Not link.DataRow(OverSystem_Sum_From).GetType Is GetType(DBNull) Then dSumVal += CDbl(link.DataRow(OverSystem_Sum_From))
            End If
            SumDict_Link(link.sellaTiaID) = dSumVal
            If link.Parent.DataTable.Columns.Contains(OverSystem_Sum_To) Then
                link.DataRow(OverSystem_Sum_To) = dSumVal
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:ComputeSummaryOverLink", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Marks each outgoing link whose connection level lies no more than
    ''' FlowThroughSystemBottomLevelDifference above the node level and returns how many were
    ''' marked. Pipes use their upstream level, or the node level when it is missing; orifices use
    ''' their crest level; pumps use the node level and so pass whenever the threshold is not
    ''' negative. Weirs and unknown tables get Double.MaxValue and never pass.
    ''' </summary>
    Friend Function CheckLinkElevationForUpdateSummaryDictionaryOfLink(ByVal node_level As Double, ByVal ListOfDownstreamLinks As List(Of IFeature), ByRef boolArray() As Boolean) As Integer
        CheckLinkElevationForUpdateSummaryDictionaryOfLink = 0
        Try
            'kotevní bod vytvoří uzel
            'kotevní bod vytvoří potrubí
            'kotevní bod vytvoří přeliv
            'the mathematical explosion will be the result of comparison
            If node_level = Integer.MaxValue Then node_level = 0D
            Dim num_of_links As Integer = ListOfDownstreamLinks.Count - 1
            Dim dblArr(num_of_links) As Double
            For i As Integer = 0 To num_of_links
                If String.Equals(ListOfDownstreamLinks(i).Parent.Name, "k_preliv") Then
                    dblArr(i) = Double.MaxValue
                ElseIf String.Equals(ListOfDownstreamLinks(i).Parent.Name, "k_otvor") Then
                    dblArr(i) = GetWeirCrestLevel(ListOfDownstreamLinks(i))
                ElseIf String.Equals(ListOfDownstreamLinks(i).Parent.Name, "k_cerpadlo") Then
                    dblArr(i) = node_level
                ElseIf String.Equals(ListOfDownstreamLinks(i).Parent.Name, "k_usek") Then
                    dblArr(i) = GetPipeUpstreamLevel(ListOfDownstreamLinks(i), False)
                    If dblArr(i) = Integer.MaxValue Then dblArr(i) = node_level
                Else
                    dblArr(i) = Double.MaxValue
                End If
            Next
            'decision
            For i As Integer = 0 To num_of_links
                ' Written as Not (difference > threshold), so a level below the node, or exactly
                ' at the threshold, qualifies. For example, a pipe 0.03 above the node qualifies
                ' only when the threshold is at least 0.03.
                If Not (dblArr(i) - node_level > FlowThroughSystemBottomLevelDifference) Then
                    boolArray(i) = True
                    CheckLinkElevationForUpdateSummaryDictionaryOfLink += 1
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:CheckLinkElevationForUpdateSummaryDictionaryOfLink", ex, "")
        End Try
    End Function

    ''' <summary>
    ''' Classifies each outgoing link by its table name into index lists for weirs, orifices, pumps
    ''' and pipes, created on first use. It records connection levels and marks the links that take
    ''' flow, and returns their count. Weirs are listed only when their computation type is above -1
    ''' and are never marked; pumps are always marked; orifices and pipes are marked by the same
    ''' level test as CheckLinkElevationForUpdateSummaryDictionaryOfLink.
    ''' </summary>
    Friend Function GetSupportForUpdateSummaryFromListOfFeatures(ByVal ListOfDownstreamLinks As List(Of IFeature), ByRef boolArray() As Boolean, ByRef connection_elevation() As Double, ByRef weirs As List(Of Integer), ByRef orifices As List(Of Integer), ByRef pumps As List(Of Integer), ByRef pipes As List(Of Integer)) As Integer
        GetSupportForUpdateSummaryFromListOfFeatures = 0
        Try
            ' Slot 0 carries the node invert in; a missing invert counts as 0, and the loop then
            ' overwrites the slot.
            Dim dLevel As Double = connection_elevation(0)
            If dLevel = Integer.MaxValue Then dLevel = 0D
            For i As Integer = 0 To ListOfDownstreamLinks.Count - 1
                ' Every slot is reset first, so a link from an unrecognised table ends with
                ' Double.MaxValue and unmarked.
                connection_elevation(i) = Double.MaxValue
                boolArray(i) = False
                If String.Equals(ListOfDownstreamLinks(i).Parent.Name, "k_preliv") Then
                    connection_elevation(i) = GetWeirCrestLevel(ListOfDownstreamLinks(i))
                    If GetWeirComputationType(ListOfDownstreamLinks(i)) > -1 Then
                        If weirs Is Nothing Then weirs = New List(Of Integer)
                        weirs.Add(i)
                    End If
                ElseIf String.Equals(ListOfDownstreamLinks(i).Parent.Name, "k_otvor") Then
                    connection_elevation(i) = GetWeirCrestLevel(ListOfDownstreamLinks(i))
                    If Not (connection_elevation(i) - dLevel > FlowThroughSystemBottomLevelDifference) Then boolArray(i) = True
                    If orifices Is Nothing Then orifices = New List(Of Integer)
                    orifices.Add(i)
                ElseIf String.Equals(ListOfDownstreamLinks(i).Parent.Name, "k_cerpadlo") Then
                    connection_elevation(i) = dLevel
                    boolArray(i) = True
                    If pumps Is Nothing Then pumps = New List(Of Integer)
                    pumps.Add(i)
                ElseIf String.Equals(ListOfDownstreamLinks(i).Parent.Name, "k_usek") Then
                    connection_elevation(i) = GetPipeUpstreamLevel(ListOfDownstreamLinks(i), False)
                    If connection_elevation(i) = Integer.MaxValue Then connection_elevation(i) = dLevel
                    If Not (connection_elevation(i) - dLevel > FlowThroughSystemBottomLevelDifference) Then boolArray(i) = True
                    If pipes Is Nothing Then pipes = New List(Of Integer)
                    pipes.Add(i)
                End If
                If boolArray(i) Then GetSupportForUpdateSummaryFromListOfFeatures += 1
            Next
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:GetSupportForUpdateSummaryFromListOfFeatures", ex, "")
        End Try

    End Function

    'Compute calculation according to selected hydraulic authors
    Friend Function GetAttributesOfProfile_Capacity( _
        ByVal vyp_drsnost_typ As Integer, _
        ByVal c_typ As Integer, _
        ByVal sirka As Double, _
        ByVal vyska As Double, _
        ByVal wkbType As Integer, _
        ByVal x() As Double, _
        ByVal y() As Double, _
        ByVal sklon As Double, _
        ByVal drsnost As Double, _
        ByRef Qkap As Double, _
        ByRef Vkap As Double) As Boolean

        ' Full-profile capacity flow and velocity at the given slope. Like every wrapper below, it
        ' sets the author and roughness, then the geometry, then dispatches on c_typ: 0 user
        ' outline, 1 circle, 2 egg, 3 mouth, 4 rectangle. Any other code returns False and leaves
        ' Qkap and Vkap as the caller set them.
        SetCalculationSettings(vyp_drsnost_typ, drsnost)
        ' User outlines are always passed as polygon geometry, whatever geometry type the caller
        ' supplied.
        If c_typ = 0 AndAlso wkbType <> enumWKBGeometry.WKBPolygon Then
            SetProfileParameters(c_typ, sirka, vyska, enumWKBGeometry.WKBPolygon, x, y)
        Else
            SetProfileParameters(c_typ, sirka, vyska, wkbType, x, y)
        End If
        Select Case c_typ
            Case 0
                GetAttributesOfProfile_Capacity = oProfile.Calculation.User.Capacity_GetValues(sklon, Qkap, Vkap)
            Case 1
                GetAttributesOfProfile_Capacity = oProfile.Calculation.Circle.Capacity_GetValues(sklon, Qkap, Vkap)
            Case 2
                GetAttributesOfProfile_Capacity = oProfile.Calculation.Egg.Capacity_GetValues(sklon, Qkap, Vkap)
            Case 3
                GetAttributesOfProfile_Capacity = oProfile.Calculation.Mouth.Capacity_GetValues(sklon, Qkap, Vkap)
            Case 4
                GetAttributesOfProfile_Capacity = oProfile.Calculation.Rectangle.Capacity_GetValues(sklon, Qkap, Vkap)
            Case Else
                GetAttributesOfProfile_Capacity = False
        End Select
    End Function
    Friend Function GetAttributesOfProfile_UniformFlow_ByFlow( _
        ByVal vyp_drsnost_typ As Integer, _
        ByVal c_typ As Integer, _
        ByVal sirka As Double, _
        ByVal vyska As Double, _
        ByVal wkbType As Integer, _
        ByVal x() As Double, _
        ByVal y() As Double, _
        ByVal sklon As Double, _
        ByVal drsnost As Double, _
        ByVal Qskut As Double, _
        ByRef Vskut As Double, _
        ByRef Hskut As Double, _
        ByRef Bskut As Double, _
        ByRef Sskut As Double, _
        ByRef Rskut As Double) As Boolean

        ' Uniform flow for a given discharge and slope. The library returns water depth, velocity,
        ' water surface width, flow area and hydraulic radius through the ByRef outputs, which the
        ' pipe routines store as the real-flow attributes.
        SetCalculationSettings(vyp_drsnost_typ, drsnost)
        If c_typ = 0 AndAlso wkbType <> enumWKBGeometry.WKBPolygon Then
            SetProfileParameters(c_typ, sirka, vyska, enumWKBGeometry.WKBPolygon, x, y)
        Else
            SetProfileParameters(c_typ, sirka, vyska, wkbType, x, y)
        End If

        Select Case c_typ
            Case 0
                GetAttributesOfProfile_UniformFlow_ByFlow = oProfile.Calculation.User.UniformFlow_GetValuesByFlowAndSlope(sklon, Qskut, Hskut, Vskut, Bskut, Sskut, Rskut)
            Case 1
                GetAttributesOfProfile_UniformFlow_ByFlow = oProfile.Calculation.Circle.UniformFlow_GetValuesByFlowAndSlope(sklon, Qskut, Hskut, Vskut, Bskut, Sskut, Rskut)
            Case 2
                GetAttributesOfProfile_UniformFlow_ByFlow = oProfile.Calculation.Egg.UniformFlow_GetValuesByFlowAndSlope(sklon, Qskut, Hskut, Vskut, Bskut, Sskut, Rskut)
            Case 3
                GetAttributesOfProfile_UniformFlow_ByFlow = oProfile.Calculation.Mouth.UniformFlow_GetValuesByFlowAndSlope(sklon, Qskut, Hskut, Vskut, Bskut, Sskut, Rskut)
            Case 4
                GetAttributesOfProfile_UniformFlow_ByFlow = oProfile.Calculation.Rectangle.UniformFlow_GetValuesByFlowAndSlope(sklon, Qskut, Hskut, Vskut, Bskut, Sskut, Rskut)
            Case Else
                GetAttributesOfProfile_UniformFlow_ByFlow = False
        End Select
    End Function
    Friend Function GetAttributesOfProfile_UniformFlow_ByWaterDepth( _
        ByVal vyp_drsnost_typ As Integer, _
        ByVal c_typ As Integer, _
        ByVal sirka As Double, _
        ByVal vyska As Double, _
        ByVal wkbType As Integer, _
        ByVal x() As Double, _
        ByVal y() As Double, _
        ByVal sklon As Double, _
        ByVal drsnost As Double, _
        ByVal Hskut As Double, _
        ByRef Qskut As Double, _
        ByRef Vskut As Double, _
        ByRef Bskut As Double, _
        ByRef Sskut As Double, _
        ByRef Rskut As Double) As Boolean

        ' Inverse of the by-flow variant: for a given water depth and slope it returns discharge,
        ' velocity, width, area and hydraulic radius.
        SetCalculationSettings(vyp_drsnost_typ, drsnost)
        If c_typ = 0 AndAlso wkbType <> enumWKBGeometry.WKBPolygon Then
            SetProfileParameters(c_typ, sirka, vyska, enumWKBGeometry.WKBPolygon, x, y)
        Else
            SetProfileParameters(c_typ, sirka, vyska, wkbType, x, y)
        End If

        Select Case c_typ
            Case 0
                GetAttributesOfProfile_UniformFlow_ByWaterDepth = oProfile.Calculation.User.UniformFlow_GetValuesByWaterDepthAndSlope(sklon, Hskut, Qskut, Vskut, Bskut, Sskut, Rskut)
            Case 1
                GetAttributesOfProfile_UniformFlow_ByWaterDepth = oProfile.Calculation.Circle.UniformFlow_GetValuesByWaterDepthAndSlope(sklon, Hskut, Qskut, Vskut, Bskut, Sskut, Rskut)
            Case 2
                GetAttributesOfProfile_UniformFlow_ByWaterDepth = oProfile.Calculation.Egg.UniformFlow_GetValuesByWaterDepthAndSlope(sklon, Hskut, Qskut, Vskut, Bskut, Sskut, Rskut)
            Case 3
                GetAttributesOfProfile_UniformFlow_ByWaterDepth = oProfile.Calculation.Mouth.UniformFlow_GetValuesByWaterDepthAndSlope(sklon, Hskut, Qskut, Vskut, Bskut, Sskut, Rskut)
            Case 4
                GetAttributesOfProfile_UniformFlow_ByWaterDepth = oProfile.Calculation.Rectangle.UniformFlow_GetValuesByWaterDepthAndSlope(sklon, Hskut, Qskut, Vskut, Bskut, Sskut, Rskut)
            Case Else
                GetAttributesOfProfile_UniformFlow_ByWaterDepth = False
        End Select
    End Function

    'GetProfileCharacteristics_Capacity_GetValues
    Friend Function GetProfileCharacteristics_Capacity_GetValues( _
    ByVal vyp_drsnost_typ As Integer, _
    ByVal c_typ As Integer, _
    ByVal sirka As Double, _
    ByVal vyska As Double, _
    ByVal wkbType As Integer, _
    ByVal x() As Double, _
    ByVal y() As Double, _
    ByVal drsnost As Double, _
    ByRef S As Double, _
    ByRef R As Double) As Boolean

        ' Asks the calculator for the profile characteristics S and R without a slope;
        ' CalcPipeByFlow uses them as flow area and hydraulic radius when a pipe runs under
        ' pressure.
        SetCalculationSettings(vyp_drsnost_typ, drsnost)
        If c_typ = 0 AndAlso wkbType <> enumWKBGeometry.WKBPolygon Then
            SetProfileParameters(c_typ, sirka, vyska, enumWKBGeometry.WKBPolygon, x, y)
        Else
            SetProfileParameters(c_typ, sirka, vyska, wkbType, x, y)
        End If

        Select Case c_typ
            Case 0
                GetProfileCharacteristics_Capacity_GetValues = oProfile.Calculation.User.ProfileCharacteristics_Capacity_GetValues(S, R)
            Case 1
                GetProfileCharacteristics_Capacity_GetValues = oProfile.Calculation.Circle.ProfileCharacteristics_Capacity_GetValues(S, R)
            Case 2
                GetProfileCharacteristics_Capacity_GetValues = oProfile.Calculation.Egg.ProfileCharacteristics_Capacity_GetValues(S, R)
            Case 3
                GetProfileCharacteristics_Capacity_GetValues = oProfile.Calculation.Mouth.ProfileCharacteristics_Capacity_GetValues(S, R)
            Case 4
                GetProfileCharacteristics_Capacity_GetValues = oProfile.Calculation.Rectangle.ProfileCharacteristics_Capacity_GetValues(S, R)
            Case Else
                GetProfileCharacteristics_Capacity_GetValues = False
        End Select
    End Function

    'GetProfileCharacteristics_GetAllCurves
    Friend Function GetProfileCharacteristics_GetAllCurves( _
        ByVal vyp_drsnost_typ As Integer, _
        ByVal c_typ As Integer, _
        ByVal sirka As Double, _
        ByVal vyska As Double, _
        ByVal wkbType As Integer, _
        ByVal x() As Double, _
        ByVal y() As Double, _
        ByVal drsnost As Double, _
        ByRef arrH() As Double, _
        ByRef arrW() As Double, _
        ByRef arrS() As Double, _
        ByRef arrP() As Double, _
        ByRef arrR() As Double) As Boolean

        SetCalculationSettings(vyp_drsnost_typ, drsnost)
        If c_typ = 0 AndAlso wkbType <> enumWKBGeometry.WKBPolygon Then
            SetProfileParameters(c_typ, sirka, vyska, enumWKBGeometry.WKBPolygon, x, y)
        Else
            SetProfileParameters(c_typ, sirka, vyska, wkbType, x, y)
        End If

        ' The 0.05 height step is set on the factory and also passed to the curve call, so the
        ' returned arrays are sampled at this spacing.
        Dim dblKroky As Double = 0.05
        oProfile.Factory.HeightStep = dblKroky
        Select Case c_typ
            Case 0
                GetProfileCharacteristics_GetAllCurves = oProfile.Calculation.User.ProfileCharacteristics_GetAllCurves(arrH, arrW, arrS, arrP, arrR, dblKroky)
            Case 1
                GetProfileCharacteristics_GetAllCurves = oProfile.Calculation.Circle.ProfileCharacteristics_GetAllCurves(arrH, arrW, arrS, arrP, arrR, dblKroky)
            Case 2
                GetProfileCharacteristics_GetAllCurves = oProfile.Calculation.Egg.ProfileCharacteristics_GetAllCurves(arrH, arrW, arrS, arrP, arrR, dblKroky)
            Case 3
                GetProfileCharacteristics_GetAllCurves = oProfile.Calculation.Mouth.ProfileCharacteristics_GetAllCurves(arrH, arrW, arrS, arrP, arrR, dblKroky)
            Case 4
                GetProfileCharacteristics_GetAllCurves = oProfile.Calculation.Rectangle.ProfileCharacteristics_GetAllCurves(arrH, arrW, arrS, arrP, arrR, dblKroky)
            Case Else
                GetProfileCharacteristics_GetAllCurves = False
        End Select
    End Function

    'GetHydraulicCharacteristics_GetAllCurves
    Friend Function GetHydraulicCharacteristics_GetAllCurves( _
                ByVal vyp_drsnost_typ As Integer, _
                ByVal c_typ As Integer, _
                ByVal sirka As Double, _
                ByVal vyska As Double, _
                ByVal wkbType As Integer, _
                ByVal x() As Double, _
                ByVal y() As Double, _
                ByVal drsnost As Double, _
                ByVal sklon As Double, _
                ByRef arrH() As Double, _
                ByRef arrV() As Double, _
                ByRef arrQ() As Double) As Boolean

        SetCalculationSettings(vyp_drsnost_typ, drsnost)
        If c_typ = 0 AndAlso wkbType <> enumWKBGeometry.WKBPolygon Then
            SetProfileParameters(c_typ, sirka, vyska, enumWKBGeometry.WKBPolygon, x, y)
        Else
            SetProfileParameters(c_typ, sirka, vyska, wkbType, x, y)
        End If
        ' Same 0.05 height step as for the profile curves, so the depth, velocity and discharge
        ' curves line up with them.
        Dim dblKroky As Double = 0.05
        oProfile.Factory.HeightStep = dblKroky
        Select Case c_typ
            Case 0
                GetHydraulicCharacteristics_GetAllCurves = oProfile.Calculation.User.HydraulicCharacteristics_GetAllCurves(sklon, arrH, arrV, arrQ, dblKroky)
            Case 1
                GetHydraulicCharacteristics_GetAllCurves = oProfile.Calculation.Circle.HydraulicCharacteristics_GetAllCurves(sklon, arrH, arrV, arrQ, dblKroky)
            Case 2
                GetHydraulicCharacteristics_GetAllCurves = oProfile.Calculation.Egg.HydraulicCharacteristics_GetAllCurves(sklon, arrH, arrV, arrQ, dblKroky)
            Case 3
                GetHydraulicCharacteristics_GetAllCurves = oProfile.Calculation.Mouth.HydraulicCharacteristics_GetAllCurves(sklon, arrH, arrV, arrQ, dblKroky)
            Case 4
                GetHydraulicCharacteristics_GetAllCurves = oProfile.Calculation.Rectangle.HydraulicCharacteristics_GetAllCurves(sklon, arrH, arrV, arrQ, dblKroky)
            Case Else
                GetHydraulicCharacteristics_GetAllCurves = False
        End Select
    End Function

    Friend Function GetAttributesOfProfile_PressureFlow_ByFlow( _
                ByVal vyp_drsnost_typ As Integer, _
                ByVal c_typ As Integer, _
                ByVal sirka As Double, _
                ByVal vyska As Double, _
                ByVal wkbType As Integer, _
                ByVal x() As Double, _
                ByVal y() As Double, _
                ByVal sklon As Double, _
                ByVal delka As Double, _
                ByVal drsnost As Double, _
                ByVal V_in As Double, _
                ByVal Qskut As Double, _
                ByVal H_out As Double, _
                ByRef H_in As Double, _
                ByRef V_out As Double) As Boolean

        GetAttributesOfProfile_PressureFlow_ByFlow = False
        ' Factor passed to the calculator as Kf for both pressure-flow wrappers; only these two
        ' calls set Kf, and it keeps its value for later calculations on the shared oProfile.
        Dim dSoucinitelNeprimostiPro_H_in As Double = 1.5

        SetCalculationSettings(vyp_drsnost_typ, drsnost, dSoucinitelNeprimostiPro_H_in)
        If c_typ = 0 AndAlso wkbType <> enumWKBGeometry.WKBPolygon Then
            SetProfileParameters(c_typ, sirka, vyska, enumWKBGeometry.WKBPolygon, x, y)
        Else
            SetProfileParameters(c_typ, sirka, vyska, wkbType, x, y)
        End If

        Dim S_in As Double = 0D
        Dim B_in As Double = 0D
        Dim V_tr As Double = 0D
        Dim V_st As Double = 0D

        Select Case c_typ
            Case 0
                ' The library call fills S_in, B_in, V_tr and V_st along with the outlet velocity;
                ' they feed the inlet head balance below.
                GetAttributesOfProfile_PressureFlow_ByFlow = oProfile.Calculation.User.PressureFlow_GetValuesByFlowAndLength(delka, Qskut, V_in, S_in, V_out, B_in, V_tr, V_st)
            Case 1
                GetAttributesOfProfile_PressureFlow_ByFlow = oProfile.Calculation.Circle.PressureFlow_GetValuesByFlowAndLength(delka, Qskut, V_in, S_in, V_out, B_in, V_tr, V_st)
            Case 2
                GetAttributesOfProfile_PressureFlow_ByFlow = oProfile.Calculation.Egg.PressureFlow_GetValuesByFlowAndLength(delka, Qskut, V_in, S_in, V_out, B_in, V_tr, V_st)
            Case 3
                GetAttributesOfProfile_PressureFlow_ByFlow = oProfile.Calculation.Mouth.PressureFlow_GetValuesByFlowAndLength(delka, Qskut, V_in, S_in, V_out, B_in, V_tr, V_st)
            Case 4
                GetAttributesOfProfile_PressureFlow_ByFlow = oProfile.Calculation.Rectangle.PressureFlow_GetValuesByFlowAndLength(delka, Qskut, V_in, S_in, V_out, B_in, V_tr, V_st)
        End Select
        ' Inlet head = outlet head + B_in + V_tr + V_st - S_in - slope*length. Example: outlet
        ' 1.00, B_in 0.05, V_tr 0.20, V_st 0.10, S_in 0.03, and slope 0.004 over 50 m (0.20) give
        ' 1.00 + 0.35 - 0.03 - 0.20 = 1.12. This runs even when the library call returned False.
        Dim dZtraty As Double = sklon * delka
        H_in = H_out + B_in + V_tr + V_st - S_in - dZtraty
    End Function
    Friend Function GetAttributesOfProfile_PressureFlow_ByWaterDepth( _
            ByVal vyp_drsnost_typ As Integer, _
            ByVal c_typ As Integer, _
            ByVal sirka As Double, _
            ByVal vyska As Double, _
            ByVal wkbType As Integer, _
            ByVal x() As Double, _
            ByVal y() As Double, _
            ByVal sklon As Double, _
            ByVal delka As Double, _
            ByVal drsnost As Double, _
            ByVal H_in As Double, _
            ByVal H_out As Double, _
            ByVal V_in As Double, _
            ByRef Qskut As Double, _
            ByRef V_out As Double) As Boolean

        ' Given inlet and outlet heads, returns the discharge and outlet velocity the library
        ' computes for a pressurised pipe of the given slope and length.
        GetAttributesOfProfile_PressureFlow_ByWaterDepth = False
        Dim dSoucinitelNeprimostiPro_H_in As Double = 1.5

        SetCalculationSettings(vyp_drsnost_typ, drsnost, dSoucinitelNeprimostiPro_H_in)
        If c_typ = 0 AndAlso wkbType <> enumWKBGeometry.WKBPolygon Then
            SetProfileParameters(c_typ, sirka, vyska, enumWKBGeometry.WKBPolygon, x, y)
        Else
            SetProfileParameters(c_typ, sirka, vyska, wkbType, x, y)
        End If

        Dim S_in As Double = 0D
        Dim B_in As Double = 0D
        Dim V_tr As Double = 0D
        Dim V_st As Double = 0D

        Select Case c_typ
            Case 0
                GetAttributesOfProfile_PressureFlow_ByWaterDepth = oProfile.Calculation.User.GetValuesByWaterDepthAndSlopeAndLength(sklon, delka, H_in, H_out, V_in, S_in, Qskut, V_out, B_in, V_tr, V_st)
            Case 1
                GetAttributesOfProfile_PressureFlow_ByWaterDepth = oProfile.Calculation.Circle.GetValuesByWaterDepthAndSlopeAndLength(sklon, delka, H_in, H_out, V_in, S_in, Qskut, V_out, B_in, V_tr, V_st)
            Case 2
                GetAttributesOfProfile_PressureFlow_ByWaterDepth = oProfile.Calculation.Egg.GetValuesByWaterDepthAndSlopeAndLength(sklon, delka, H_in, H_out, V_in, S_in, Qskut, V_out, B_in, V_tr, V_st)
            Case 3
                GetAttributesOfProfile_PressureFlow_ByWaterDepth = oProfile.Calculation.Mouth.GetValuesByWaterDepthAndSlopeAndLength(sklon, delka, H_in, H_out, V_in, S_in, Qskut, V_out, B_in, V_tr, V_st)
            Case 4
                GetAttributesOfProfile_PressureFlow_ByWaterDepth = oProfile.Calculation.Rectangle.GetValuesByWaterDepthAndSlopeAndLength(sklon, delka, H_in, H_out, V_in, S_in, Qskut, V_out, B_in, V_tr, V_st)
        End Select
    End Function

    'set calculation approach
    Private Sub SetCalculationSettings(ByVal vyp_drsnost_typ As Integer, Optional ByVal drsnost As Double = Double.NaN, Optional ByVal kf As Double = Double.NaN)
        ' Maps the author code to a calculator author: 0 Colebrook, 1 Manning, 2 Pavlovski. Any
        ' other code leaves the previous author in place. Roughness and Kf are changed only when
        ' they are passed.
        If vyp_drsnost_typ = 0 Then 'staré MATH výpočet
            oProfile.Calculation.Author = CalcAuthor.Colebrook
        ElseIf vyp_drsnost_typ = 1 Then 'tabulková hodnota
            'POZOR tabulková drsnost je definována jako kst=1/ksk
            If drsnost <> Double.NaN AndAlso drsnost > 1D Then drsnost = 1D / drsnost
            oProfile.Calculation.Author = CalcAuthor.Manning
        ElseIf vyp_drsnost_typ = 2 Then 'pouze hc je drsnost
            'POZOR 25-45-65 drsnost je definována jako kst=1/ksk
            If drsnost <> Double.NaN AndAlso drsnost > 1D Then drsnost = 1D / drsnost
            oProfile.Calculation.Author = CalcAuthor.Pavlovski
        End If
        If Not Double.IsNaN(drsnost) Then oProfile.Calculation.Roughness = drsnost
        If Not Double.IsNaN(kf) Then oProfile.Calculation.Kf = kf
    End Sub
    ''' <summary>
    ''' Sets only the size that each shape uses: the circle takes the height as its diameter, egg
    ''' and mouth take the width, the rectangle takes both, and a user profile takes its outline.
    ''' Unknown codes change nothing.
    ''' </summary>
    Private Sub SetProfileParameters(ByVal c_typ As Integer, ByVal sirka As Double, ByVal vyska As Double, ByVal wkbType As Integer, ByVal x() As Double, ByVal y() As Double)
        Select Case c_typ
            Case 0 'USER
                'definice uzivateleho profilu
                oProfile.Calculation.User.SetProfileDefinition(x, y)
            Case 1 'CIRCLE
                'SET Diameter
                oProfile.Calculation.Circle.Diameter = vyska
            Case 2 'EGG
                'SET Width
                oProfile.Calculation.Egg.Width = sirka
            Case 3 'MOUTH
                'SET Width
                oProfile.Calculation.Mouth.Width = sirka
            Case 4 'RECTANGLE
                'SET Height/Width
                oProfile.Calculation.Rectangle.Height = vyska
                oProfile.Calculation.Rectangle.Width = sirka
        End Select
    End Sub
    'get values of contact pipe by flow
    Friend Function GetFlowAttributesInNode_ByDischarge( _
            ByVal node As IFeature, _
            ByVal min_sklon As Double, _
            ByVal max_drsnost As Double, _
            ByVal q_skut As Double, _
            ByRef v_skut As Double, _
            ByRef h_skut As Double) As Boolean

        ' Treats the node as a rectangular channel of the node width and a height of at least that
        ' width, then runs uniform flow at the given slope and roughness with the global author.
        ' Example: width 1.0 and rm_h 0.8 give a 1.0 by 1.0 section. A DBNull in rm_h makes CDbl
        ' throw, and with no Try here the exception reaches the caller.
        Dim c_profil_typ As Integer = 4
        Dim c_width As Double = GetNodeWidth(node)
        Dim c_height As Double = CDbl(node.DataRow("rm_h"))
        If c_height < c_width Then c_height = c_width
        Dim wkbType As Integer = 1
        Dim x() As Double = New Double() {}
        Dim y() As Double = New Double() {}

        Dim b_skut As Double
        Dim s_skut As Double
        Dim r_skut As Double

        If GetAttributesOfProfile_UniformFlow_ByFlow(HydraulicCalculationAuthor, c_profil_typ, c_width, c_height, wkbType, x, y, min_sklon, max_drsnost, q_skut, v_skut, h_skut, b_skut, s_skut, r_skut) Then
            GetFlowAttributesInNode_ByDischarge = True
        Else
            GetFlowAttributesInNode_ByDischarge = False
        End If
    End Function

    'get dimension of profile
    Friend Function GetDesignProfileSize( _
        ByVal vyp_drsnost_typ As Integer, _
        ByVal c_typ As Integer, _
        ByVal wkbType As enumWKBGeometry, _
        ByVal x() As Double, _
        ByVal y() As Double, _
        ByVal sklon As Double, _
        ByVal drsnost As Double, _
        ByVal Qskut As Double, _
        ByRef nazev As String, _
         ByRef sirka As Double, _
        ByRef vyska As Double) As Boolean
        ' Picks the first size that carries Qskut. For standard types it walks the list in file
        ' order and returns the first entry whose capacity is strictly greater than Qskut, with
        ' name, width and height set from that entry. For a user outline it grows the polygon in
        ' 0.1 m steps. It returns False when nothing fits, in which case the outputs hold the last
        ' size tried.
        Try
            ' The profile list loads on first use from brararex_profile_list.xml in the
            ' application folder.
            If ListOfProfileTypesAndDefs Is Nothing Then LoadDesignProfileList(My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "brararex_profile_list.xml"))
            If ListOfProfileTypesAndDefs IsNot Nothing AndAlso ListOfProfileTypesAndDefs.Count > 0 Then
                Dim q_kap As Double = 0D
                Dim v_kap As Double = 0D
                If c_typ = 0 Then
                    Dim xx() As Double
                    Dim yy() As Double
                    Dim add_buffer As Double = 0D
                    ' Eleven attempts with offsets of 0.0, 0.1, up to 1.0 m; the first attempt
                    ' tests the outline as given.
                    For i As Integer = 0 To 10
                        ' Fresh copies for each attempt, so offsets do not compound: attempt 3
                        ' grows the original outline by 0.3, not by 0.1+0.2+0.3.
                        ReDim xx(x.Length - 1)
                        ReDim yy(x.Length - 1)
                        x.CopyTo(xx, 0)
                        y.CopyTo(yy, 0)
                        add_buffer = (i / 10)
                        If ClipperLibrary_BufferPolygon(xx, yy, add_buffer) Then
                            oProfile.Calculation.User.SetProfileDefinition(xx, yy)
                            ' The outline is read back from the calculator, so width, height and
                            ' capacity are all measured on the polygon as the library holds it.
                            oProfile.Calculation.User.GetProfileDefinition(xx, yy)
                            sellaTiaObvebexMain.CommonData.GetProfileShapeWidthAndHeight(xx, yy, wkbType, sirka, vyska)
                            'get capacity of profile
                            nazev = String.Format("{0:0}/{1:0}", 1000 * sirka, 1000 * vyska)
                            q_kap = 0D
                            v_kap = 0D
                            If GetAttributesOfProfile_Capacity(vyp_drsnost_typ, c_typ, sirka, vyska, wkbType, xx, yy, Abs(sklon), drsnost, q_kap, v_kap) Then
                                If Qskut < q_kap Then
                                    Return True
                                End If
                            End If
                        End If
                    Next
                Else
                    ' c_typ indexes the loaded list directly; a code beyond the loaded types
                    ' raises an exception, which is logged, and the function returns False.
                    If ListOfProfileTypesAndDefs(c_typ) IsNot Nothing AndAlso ListOfProfileTypesAndDefs(c_typ).Count > 0 Then
                        For i As Integer = 0 To ListOfProfileTypesAndDefs(c_typ).Count - 1
                            nazev = ListOfProfileTypesAndDefs(c_typ)(i).name
                            sirka = ListOfProfileTypesAndDefs(c_typ)(i).width
                            vyska = ListOfProfileTypesAndDefs(c_typ)(i).height
                            'get capacity of profile
                            q_kap = 0D
                            v_kap = 0D
                            If GetAttributesOfProfile_Capacity(vyp_drsnost_typ, c_typ, sirka, vyska, wkbType, x, y, Abs(sklon), drsnost, q_kap, v_kap) Then
                                If Qskut < q_kap Then
                                    Return True
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:GetDesignProfileSize", ex, "")
        End Try
        Return False
    End Function

    Friend Function IsInProfileList( _
        ByVal profile_name As String, _
        ByRef profile_type As Integer, _
        ByRef width As Double, _
        ByRef height As Double) As Boolean
        ' Case-sensitive exact name lookup over all types in index order; the first match sets the
        ' type code, width and height. When there is no match, the ByRef outputs are left
        ' unchanged and the function returns False.
        Try
            If ListOfProfileTypesAndDefs Is Nothing Then LoadDesignProfileList(My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "brararex_profile_list.xml"))
            If ListOfProfileTypesAndDefs IsNot Nothing AndAlso ListOfProfileTypesAndDefs.Count > 0 Then
                For i As Integer = 0 To ListOfProfileTypesAndDefs.Count - 1
                    If ListOfProfileTypesAndDefs(i) IsNot Nothing AndAlso ListOfProfileTypesAndDefs(i).Count > 0 Then
                        For j As Integer = 0 To ListOfProfileTypesAndDefs(i).Count - 1
                            If ListOfProfileTypesAndDefs(i)(j).name.Equals(profile_name) Then
                                profile_type = i
                                width = ListOfProfileTypesAndDefs(i)(j).width
                                height = ListOfProfileTypesAndDefs(i)(j).height
                                Return True
                            End If
                        Next
                    End If
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:IsInProfileList", ex, "")
        End Try
        Return False
    End Function
    Friend Function GetNextInProfileList(ByVal height As Double, Optional ByVal profile_type As Integer = 1) As Double
        ' Returns the first height in file order that is strictly greater than the given one, or
        ' the given height when none is. Example with heights 0.3, 0.4, 0.5: input 0.4 returns
        ' 0.5, and input 0.6 returns 0.6. Profile type 1 is searched unless another type is given.
        GetNextInProfileList = height
        Try
            If ListOfProfileTypesAndDefs Is Nothing Then LoadDesignProfileList(My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "brararex_profile_list.xml"))
            If ListOfProfileTypesAndDefs IsNot Nothing AndAlso ListOfProfileTypesAndDefs.Count > 0 Then
                If ListOfProfileTypesAndDefs(profile_type) IsNot Nothing AndAlso ListOfProfileTypesAndDefs(profile_type).Count > 0 Then
                    For i As Integer = 0 To ListOfProfileTypesAndDefs(profile_type).Count - 1
                        If ListOfProfileTypesAndDefs(profile_type)(i).height > height Then
                            Return ListOfProfileTypesAndDefs(profile_type)(i).height
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:GetNextInProfileList", ex, "")
        End Try
    End Function

    'Outflow from opening in wall
    Friend Function GetOutflowFromOpeningInWall_ByWaterDepth(ByVal c_typ As Integer, ByVal sirka As Double, ByVal vyska As Double, ByVal wkbType As Integer, ByVal x() As Double, ByVal y() As Double, ByVal Hskut As Double, ByRef Qskut As Double) As Boolean
        ' Discharge through a wall opening, taken from the uniform-flow-by-depth calculation with
        ' fixed settings: author code 1 with roughness 0.014, and the fixed slope below. Shape
        ' dispatch is the same as in the other wrappers.
        SetCalculationSettings(1, 0.014)
        If c_typ = 0 AndAlso wkbType <> enumWKBGeometry.WKBPolygon Then
            SetProfileParameters(c_typ, sirka, vyska, enumWKBGeometry.WKBPolygon, x, y)
        Else
            SetProfileParameters(c_typ, sirka, vyska, wkbType, x, y)
        End If

        Dim dSklon As Double = 0.0001
        ' Velocity, width, area and radius are required by the library call and then discarded.
        Dim dV As Double, dB As Double, dS As Double, dR As Double
        Select Case c_typ
            Case 0
                GetOutflowFromOpeningInWall_ByWaterDepth = oProfile.Calculation.User.UniformFlow_GetValuesByWaterDepthAndSlope(dSklon, Hskut, Qskut, dV, dB, dS, dR)
            Case 1
                GetOutflowFromOpeningInWall_ByWaterDepth = oProfile.Calculation.Circle.UniformFlow_GetValuesByWaterDepthAndSlope(dSklon, Hskut, Qskut, dV, dB, dS, dR)
            Case 2
                GetOutflowFromOpeningInWall_ByWaterDepth = oProfile.Calculation.Egg.UniformFlow_GetValuesByWaterDepthAndSlope(dSklon, Hskut, Qskut, dV, dB, dS, dR)
            Case 3
                GetOutflowFromOpeningInWall_ByWaterDepth = oProfile.Calculation.Mouth.UniformFlow_GetValuesByWaterDepthAndSlope(dSklon, Hskut, Qskut, dV, dB, dS, dR)
            Case 4
                GetOutflowFromOpeningInWall_ByWaterDepth = oProfile.Calculation.Rectangle.UniformFlow_GetValuesByWaterDepthAndSlope(dSklon, Hskut, Qskut, dV, dB, dS, dR)
            Case Else
                GetOutflowFromOpeningInWall_ByWaterDepth = False
        End Select
    End Function

    ''' <summary>
    ''' Sizes a pipe for a flow. GetDesignProfileSize chooses the first size that carries qskut and
    ''' overwrites the local width and height. Capacity is then recomputed for that size, and name,
    ''' size, capacity flow and velocity are written. Returns False without changing the pipe when
    ''' slope, profile, sizing or the capacity calculation is unavailable.
    ''' </summary>
    Friend Function DesignPipeByFlow(ByVal link As IFeature, ByVal qskut As Double) As Boolean
        'Kontrola korektnosti vstupních dat
        Dim L_sklon As Double = GetPipeSlope(link, False)
        If L_sklon = Integer.MaxValue Then Return False
        L_sklon /= 1000.0 ' [‰] -> [m/m]

        Dim L_profil_typ As Integer
        Dim L_profil_sirka As Double
        Dim L_profil_vyska As Double
        Dim L_profil_geometrie As enumWKBGeometry
        Dim L_profil_x() As Double = New Double() {}
        Dim L_profil_y() As Double = New Double() {}
        Dim L_profil_drsnost As Double

        If GetPipeProfileCharacteristics(link, L_profil_typ, L_profil_sirka, L_profil_vyska, L_profil_geometrie, L_profil_x, L_profil_y, L_profil_drsnost) Then
            Dim p_nazev As String = String.Empty
            If GetDesignProfileSize(HydraulicCalculationAuthor, L_profil_typ, L_profil_geometrie, L_profil_x, L_profil_y, Math.Abs(L_sklon), L_profil_drsnost, qskut, p_nazev, L_profil_sirka, L_profil_vyska) Then
                Dim L_Qkap As Double = 0D
                Dim L_Vkap As Double = 0D
                If GetAttributesOfProfile_Capacity(HydraulicCalculationAuthor, L_profil_typ, L_profil_sirka, L_profil_vyska, L_profil_geometrie, L_profil_x, L_profil_y, Math.Abs(L_sklon), L_profil_drsnost, L_Qkap, L_Vkap) Then
                    SetPipeProfileName(link, p_nazev)
                    SetPipeProfileWidth(link, Math.Round(L_profil_sirka, 3))
                    SetPipeProfileHeight(link, Math.Round(L_profil_vyska, 3))
                    'SET PipeCapacityFlow [m3/s]
                    SetPipeCapacityFlow(link, Math.Round(L_Qkap, 3))
                    'SET PipeCapacityVelocity [m/s]
                    SetPipeCapacityVelocity(link, Math.Round(L_Vkap, 3))
                    Return True
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Computes capacity first and stores it. When capacity is at least qskut, it runs uniform flow
    ''' and returns depth, velocity, Froude number and shear stress. Otherwise it treats the pipe as
    ''' pressurised with the outlet head set to the profile height, returns the required inlet head
    ''' in h_in, and reports the full height as the depth. Returns False when slope, profile or the
    ''' flow calculation is unavailable.
    ''' </summary>
    Friend Function CalcPipeByFlow(ByVal link As IFeature, ByVal qskut As Double, ByRef vskut As Double, ByRef hskut As Double, ByRef fr_skut As Double, ByRef tu_skut As Double, ByRef h_in As Double, Optional ByVal v_in As Double = 0D) As Boolean
        Try
            'Kontrola korektnosti vstupních dat
            Dim L_sklon As Double = GetPipeSlope(link, False)
            If L_sklon = Integer.MaxValue Then Return False
            L_sklon /= 1000.0 ' [‰] -> [m/m]

            Dim L_profil_typ As Integer
            Dim L_profil_sirka As Double
            Dim L_profil_vyska As Double
            Dim L_profil_geometrie As enumWKBGeometry
            Dim L_profil_x() As Double = New Double() {}
            Dim L_profil_y() As Double = New Double() {}
            Dim L_profil_drsnost As Double

            If Not GetPipeProfileCharacteristics(link, L_profil_typ, L_profil_sirka, L_profil_vyska, L_profil_geometrie, L_profil_x, L_profil_y, L_profil_drsnost) Then Return False

            Dim L_B_kap As Double = 0D
            Dim L_S_kap As Double = 0D
            Dim L_R_kap As Double = 0D
            ' Starts at Integer.MaxValue, so unless the capacity call lowers it the uniform-flow
            ' branch below is taken.
            Dim L_Qkap As Double = Integer.MaxValue
            Dim L_Vkap As Double = 0D
            '1-1. Výpočet kapacity zadaného profilu
            If GetAttributesOfProfile_Capacity(HydraulicCalculationAuthor, L_profil_typ, L_profil_sirka, L_profil_vyska, L_profil_geometrie, L_profil_x, L_profil_y, Math.Abs(L_sklon), L_profil_drsnost, L_Qkap, L_Vkap) Then
                'SET PipeCapacityFlow [m3/s]
                SetPipeCapacityFlow(link, Math.Round(L_Qkap, 4))
                'SET PipeCapacityVelocity [m/s]
                SetPipeCapacityVelocity(link, Math.Round(L_Vkap, 3))
            End If

            '2-1. Pokud je kapacita profilu větší než aktuální průtok Q -> výsledky odpovídají uniformnímu proudění
            If L_Qkap >= qskut Then
                If GetAttributesOfProfile_UniformFlow_ByFlow(HydraulicCalculationAuthor, L_profil_typ, L_profil_sirka, L_profil_vyska, L_profil_geometrie, L_profil_x, L_profil_y, Math.Abs(L_sklon), L_profil_drsnost, qskut, vskut, hskut, L_B_kap, L_S_kap, L_R_kap) Then
                    'SET PipeCapacityFlow [m3/s]
                    SetPipeCapacityFlow(link, Math.Round(L_Qkap, 4))
                    fr_skut = GetFroudeNumber(vskut, L_B_kap, L_S_kap)
                    'SET PipeSiltingParam_ShearStress []
                    tu_skut = GetShearStress(L_R_kap, Math.Abs(L_sklon))
                    Return True
                End If
            Else
                ' In the pressurised case the outlet head is the full profile height, and that
                ' same height is reported as the water depth.
                Dim L_hsize As Double = L_profil_vyska
                Dim L_delka As Double = GetPipeLength(link, False)
                If GetAttributesOfProfile_PressureFlow_ByFlow(HydraulicCalculationAuthor, L_profil_typ, L_profil_sirka, L_profil_vyska, L_profil_geometrie, L_profil_x, L_profil_y, Math.Abs(L_sklon), L_delka, L_profil_drsnost, v_in, qskut, L_hsize, h_in, vskut) Then
                    hskut = L_hsize
                    If GetProfileCharacteristics_Capacity_GetValues(HydraulicCalculationAuthor, L_profil_typ, L_profil_sirka, L_profil_vyska, L_profil_geometrie, L_profil_x, L_profil_y, L_profil_drsnost, L_S_kap, L_R_kap) Then
                        ' A pressurised pipe has no free surface, so the profile width and the
                        ' full area from the characteristics call stand in for width and area in
                        ' the Froude number.
                        fr_skut = GetFroudeNumber(vskut, L_profil_sirka, L_S_kap)
                        tu_skut = GetShearStress(L_R_kap, Math.Abs(L_sklon))
                    End If
                    Return True
                End If
            End If

        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:CalcPipeByFlow", ex, "")
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Enlarges a pipe profile to at least profile_height. A user outline is offset outward by half
    ''' the missing height plus 0.005 m: current 0.8 and target 1.0 give 0.105, making the outline
    ''' about 0.21 taller. Standard types take the first list entry whose height reaches the target.
    ''' Nothing is written when the list, slope, profile or capacity is unavailable.
    ''' </summary>
    Friend Sub AdjustPipeProfileToHeight(ByVal link As IFeature, ByVal profile_height As Double)
        If ListOfProfileTypesAndDefs Is Nothing Then LoadDesignProfileList(My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "brararex_profile_list.xml"))
        If ListOfProfileTypesAndDefs IsNot Nothing AndAlso ListOfProfileTypesAndDefs.Count > 0 Then
            'get slope
            Dim L_sklon As Double = GetPipeSlope(link, False)
            If L_sklon <> Integer.MaxValue Then
                L_sklon /= 1000.0 ' [‰] -> [m/m]

                'get current profile values
                Dim L_profil_typ As Integer
                Dim L_profil_sirka As Double
                Dim L_profil_vyska As Double
                Dim L_profil_geometrie As enumWKBGeometry
                Dim L_profil_x() As Double = New Double() {}
                Dim L_profil_y() As Double = New Double() {}
                Dim L_profil_drsnost As Double

                If GetPipeProfileCharacteristics(link, L_profil_typ, L_profil_sirka, L_profil_vyska, L_profil_geometrie, L_profil_x, L_profil_y, L_profil_drsnost) Then
                    Dim p_nazev As String = String.Empty
                    Dim L_Qkap As Double = 0D
                    Dim L_Vkap As Double = 0D

                    If L_profil_typ = 0 Then
                        'user profile
                        Dim new_x(L_profil_x.Length - 1) As Double
                        Dim new_y(L_profil_x.Length - 1) As Double
                        L_profil_x.CopyTo(new_x, 0)
                        L_profil_y.CopyTo(new_y, 0)
                        ' Half of the difference, because the offset grows the outline on every
                        ' side, top and bottom included. The extra 0.005 m pushes the result just
                        ' past the target.
                        Dim add_buffer As Double = 0.005 + (profile_height - L_profil_vyska) / 2
                        If ClipperLibrary_BufferPolygon(new_x, new_y, add_buffer) Then
                            oProfile.Calculation.User.SetProfileDefinition(new_x, new_y)
                            oProfile.Calculation.User.GetProfileDefinition(new_x, new_y)
                            sellaTiaObvebexMain.CommonData.GetProfileShapeWidthAndHeight(new_x, new_y, L_profil_geometrie, L_profil_sirka, L_profil_vyska)
                            p_nazev = String.Format("{0:0}/{1:0}", 1000 * L_profil_sirka, 1000 * L_profil_vyska)
                            'count of capacity for new profile
                            If GetAttributesOfProfile_Capacity(HydraulicCalculationAuthor, L_profil_typ, L_profil_sirka, L_profil_vyska, L_profil_geometrie, new_x, new_y, Math.Abs(L_sklon), L_profil_drsnost, L_Qkap, L_Vkap) Then
                                'SET ProfileName
                                SetPipeProfileName(link, p_nazev)
                                'SET ProfileWidth
                                SetPipeProfileWidth(link, Math.Round(L_profil_sirka, 3))
                                'SET ProfileHeight
                                SetPipeProfileHeight(link, Math.Round(L_profil_vyska, 3))
                                'SET PipeCapacityFlow [m3/s]
                                SetPipeCapacityFlow(link, Math.Round(L_Qkap, 3))
                                'SET PipeCapacityVelocity [m/s]
                                SetPipeCapacityVelocity(link, Math.Round(L_Vkap, 3))
                            End If
                        End If
                    Else
                        If ListOfProfileTypesAndDefs(L_profil_typ) IsNot Nothing AndAlso ListOfProfileTypesAndDefs(L_profil_typ).Count > 0 Then
                            For i As Integer = 0 To ListOfProfileTypesAndDefs(L_profil_typ).Count - 1
                                ' Uses at least, not strictly more: with heights 0.8, 1.0, 1.2 and
                                ' a target of 1.0, the 1.0 entry is chosen.
                                If ListOfProfileTypesAndDefs(L_profil_typ)(i).height >= profile_height Then
                                    p_nazev = ListOfProfileTypesAndDefs(L_profil_typ)(i).name
                                    L_profil_sirka = ListOfProfileTypesAndDefs(L_profil_typ)(i).width
                                    L_profil_vyska = ListOfProfileTypesAndDefs(L_profil_typ)(i).height
                                    ' A failed capacity calculation ends the search without
                                    ' writing anything, rather than trying the next larger entry.
                                    If Not GetAttributesOfProfile_Capacity(HydraulicCalculationAuthor, L_profil_typ, L_profil_sirka, L_profil_vyska, L_profil_geometrie, L_profil_x, L_profil_y, Math.Abs(L_sklon), L_profil_drsnost, L_Qkap, L_Vkap) Then Exit For
                                    'SET ProfileName
                                    SetPipeProfileName(link, p_nazev)
                                    'SET ProfileWidth
                                    SetPipeProfileWidth(link, Math.Round(L_profil_sirka, 3))
                                    'SET ProfileHeight
                                    SetPipeProfileHeight(link, Math.Round(L_profil_vyska, 3))
                                    'SET PipeCapacityFlow [m3/s]
                                    SetPipeCapacityFlow(link, Math.Round(L_Qkap, 3))
                                    'SET PipeCapacityVelocity [m/s]
                                    SetPipeCapacityVelocity(link, Math.Round(L_Vkap, 3))
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    'Overflow trough weir
    Friend Function GetOverflow_ByCrestLengthAndWaterDepth(ByVal overflow_type As Integer, ByVal crest_length As Double, ByVal h_overflow As Double, ByVal v_in As Double) As Double
        'INPUT
        'crest_length [m], h_overflow[m]
        'OUTPUT
        'Q = [m3/s]
        GetOverflow_ByCrestLengthAndWaterDepth = 0D
        ' Type 1: Q = 0.42*L*sqrt(19.62)*h^1.5. Example: a 2 m crest with h = 0.2 gives
        ' 0.84*4.429*0.0894, about 0.333 m3/s. Types other than 1 and 2 return 0.
        If overflow_type = 1 Then
            Dim pomcs_muvc As Double = 0.42
            GetOverflow_ByCrestLengthAndWaterDepth = pomcs_muvc * crest_length * Math.Sqrt(19.62) * (h_overflow ^ 1.5)
        ElseIf overflow_type = 2 Then
            ' Type 2 adds a velocity head v^2/19.62 to the overflow height and subtracts its own
            ' contribution. With v_in = 0 this reduces to 0.447*L*sqrt(19.62)*h^1.5, since
            ' 2/3*0.67 is about 0.447.
            Dim V_uvc As Double = (v_in ^ 2) / 19.62
            Dim pomCs_dubc As Double = 0.67
            GetOverflow_ByCrestLengthAndWaterDepth = (2 / 3) * pomCs_dubc * crest_length * Math.Sqrt(19.62) * ((h_overflow + V_uvc) ^ 1.5 - V_uvc ^ 1.5)
        End If
    End Function
    Friend Function GetCrestLength_ByOverflowAndWaterDepth(ByVal overflow_type As Integer, ByVal q_overflow As Double, ByVal h_overflow As Double, ByVal v_in As Double) As Double
        'INPUT
        'Q = [m3/s]
        'OUTPUT
        'crest_length [m], h_overflow[m]
        GetCrestLength_ByOverflowAndWaterDepth = 0D
        ' Inverse of the type 1 formula for the crest length. A non-positive overflow height
        ' returns 0 instead of dividing by zero; 0.333 m3/s at h = 0.2 gives about 2.0 m.
        If overflow_type = 1 Then
            Dim pomcs_muvc As Double = 0.42
            If h_overflow > 0D Then GetCrestLength_ByOverflowAndWaterDepth = q_overflow / (pomcs_muvc * Math.Sqrt(19.62) * (h_overflow ^ 1.5))
        ElseIf overflow_type = 2 Then
            Dim V_uvc As Double = (v_in ^ 2) / 19.62
            Dim pomCs_dubc As Double = 0.67
            ' Inverse of the type 2 formula, solving the same expression for the crest length.
            GetCrestLength_ByOverflowAndWaterDepth = q_overflow / ((2 / 3) * pomCs_dubc * Math.Sqrt(19.62) * ((h_overflow + V_uvc) ^ 1.5 - V_uvc ^ 1.5))
        End If
    End Function

    'Compute siltation parameters of pipe
    Friend Function ComputePipeSiltingParameters( _
        ByVal vyp_drsnost_typ As Integer, _
        ByVal c_profil_typ As Integer, _
        ByVal dSirka As Double, _
        ByVal dVyska As Double, _
        ByVal wkbType As Integer, _
        ByVal x() As Double, _
        ByVal y() As Double, _
        ByVal dSklon As Double, _
        ByVal dDrsnost As Double, _
        ByVal q_imin As Double, _
        ByRef v_imin As Double, _
        ByRef h_imin As Double, _
        ByRef r_imin As Double, _
        ByRef tu_imin As Double, _
        ByRef i_imin As Double) As Boolean

        ' Runs uniform flow at the reduced silting flow, then derives the shear stress from the
        ' resulting hydraulic radius and slope, and the minimum slope from that radius. Returns
        ' False and leaves the stress and slope outputs unchanged when the flow calculation fails.
        Dim B_imin As Double = 0D
        Dim S_imin As Double = 0D

        If GetAttributesOfProfile_UniformFlow_ByFlow(vyp_drsnost_typ, c_profil_typ, dSirka, dVyska, wkbType, x, y, Math.Abs(dSklon), dDrsnost, q_imin, v_imin, h_imin, B_imin, S_imin, r_imin) Then
            'call ShearStress
            tu_imin = GetShearStress(r_imin, dSklon)
            i_imin = GetMinimalSlope_ByHydraulicRadius(r_imin)
            Return True
        End If
        Return False
    End Function

    'Shear (granular) stress between water and channel wall
    Friend Function GetShearStress(ByVal Rskut As Double, ByVal sklon As Double) As Double
        ' Shear stress = 1003*g*R*slope, with g taken from the calculator. If g is 9.81, then R =
        ' 0.1 at slope 0.005 gives about 4.92.
        GetShearStress = 1003 * oProfile.Calculation.g * Rskut * sklon
    End Function
    'Minimal slope for given Rmin to achieve shear stress conditions
    Friend Function GetMinimalSlope_ByHydraulicRadius(ByVal Rmin As Double) As Double
        ' The slope at which GetShearStress would return exactly 4 for this radius. If g is 9.81,
        ' R = 0.1 gives 4/984, about 0.00407. A zero radius divides by zero.
        GetMinimalSlope_ByHydraulicRadius = 4 / (1003 * oProfile.Calculation.g * Rmin)
    End Function
    'Minimal slope for sewer pipes by approximation
    Friend Function GetMinimalSlope_ByApproximation(ByVal profile_width As Double) As Double
        ' Returns 1631/(1000*width); a width of 0.3 gives about 5.44. A zero width divides by
        ' zero.
        GetMinimalSlope_ByApproximation = 1631 / (1000 * profile_width)
    End Function

    'Water surface (hydraulic) parameters
    Friend Function GetFroudeNumber(ByVal Vskut As Double, ByVal Bskut As Double, ByVal Sskut As Double) As Double
        ' Mean depth = area / surface width, and Fr = V / sqrt(g * mean depth). A zero width or
        ' depth returns 0 instead of failing. If g is 9.81: V 1.2, area 0.05 and width 0.25 give
        ' depth 0.2 and Fr of about 0.857.
        Dim dblY As Double = 0D
        If Bskut <> 0D Then dblY = Sskut / Bskut
        Dim dblFr As Double = 0D
        If dblY <> 0D Then dblFr = Vskut / Math.Sqrt(oProfile.Calculation.g * dblY)
        Return dblFr
    End Function

    ''' <summary>
    ''' Builds ListOfProfileTypesAndDefs from an XML file whose root must be profile_list. A missing
    ''' file leaves the list Nothing, so the next caller tries again; a wrong root shows an error
    ''' box on every such attempt.
    ''' </summary>
    Private Sub LoadDesignProfileList(ByVal strFileName As String)
        Try
            If My.Computer.FileSystem.FileExists(strFileName) Then
                Dim doc As New System.Xml.XmlDocument
                doc.Load(strFileName)
                Dim root As System.Xml.XmlNode = doc.DocumentElement
                If Not String.Equals(root.Name, "profile_list") Then
                    MessageBox.Show("File: " & strFileName & vbNewLine & "does not contain definition of BraraRex profile list!", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    'begin the definition of profile list
                    ListOfProfileTypesAndDefs = New List(Of List(Of structProfileDef))
                    ' An empty placeholder at index 0, so profile type codes 1 to 4 index the list
                    ' directly and the user type 0 finds no standard sizes.
                    ListOfProfileTypesAndDefs.Add(New List(Of structProfileDef))
                    Dim sel_profile_type As System.Xml.XmlNode
                    Dim pipe_item As System.Xml.XmlNodeList
                    Dim strVal As String = String.Empty
                    ' One list is added per type even when its section is missing or empty, so a
                    ' successful load always holds five entries.
                    For i As Integer = 1 To 4
                        Dim ListOfProfiles As New List(Of structProfileDef)
                        sel_profile_type = root.SelectSingleNode("profile_type_" & i)
                        If sel_profile_type IsNot Nothing AndAlso sel_profile_type.HasChildNodes Then
                            pipe_item = sel_profile_type.SelectNodes("item")
                            For j As Integer = 0 To pipe_item.Count - 1
                                Dim actPipeDef As New structProfileDef
                                actPipeDef.name = GetElementAttributeValue(pipe_item.Item(j), "name")
                                strVal = GetElementAttributeValue(pipe_item.Item(j), "width")
                                ' Attribute text goes through StringToNumber before CDbl. A value
                                ' that still fails conversion raises an exception, which is logged
                                ' and leaves only the types loaded so far.
                                strVal = StringToNumber(strVal)
                                actPipeDef.width = CDbl(strVal)
                                strVal = GetElementAttributeValue(pipe_item.Item(j), "height")
                                strVal = StringToNumber(strVal)
                                actPipeDef.height = CDbl(strVal)
                                ListOfProfiles.Add(actPipeDef)
                            Next
                        End If
                        ListOfProfileTypesAndDefs.Add(ListOfProfiles)
                    Next
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexSpreadsheetTableXML:LoadDesignProfileList", ex, "")
        End Try
    End Sub

    'CLIPPER LIBRARY: function to transform polygon to inner buffer of polygon and add buffer to width and height of new polygon.
    Public Function ClipperLibrary_BufferPolygon(ByRef subj_polygon_x() As Double, ByRef subj_polygon_y() As Double, ByVal buffer As Double) As Boolean
        '- buffer: 1 [m] = 1000 coordinate systemic units
        '- buffer: -0.1 [m] = -100 coordinate systemic units
        '- buffer: 0.001 [m] = 1 coordinate systemic units
        Try
            '1) Prepare initial and result list of polygons
            Dim list_of_polygons As New List(Of List(Of ClipperLib.IntPoint))
            '2) Add initial polygon to the list
            list_of_polygons.Add(TransformList(subj_polygon_x, subj_polygon_y))
            '3) Get result list of polygons
            If buffer = 0D Then Return True

            ' The buffer is scaled to the same integer units as the vertices, so 0.1 m becomes
            ' 100. Miter joins keep corners sharp, with a limit of 10 on how far a sharp corner
            ' may extend.
            Dim new_list_of_polygons As List(Of List(Of ClipperLib.IntPoint)) = ClipperLib.Clipper.OffsetPolygons(list_of_polygons, buffer * clipperlib_scale, ClipperLib.JoinType.jtMiter, 10)
            ' Exactly one result polygon is required; several polygons or none cannot be written
            ' back into a single x/y array pair.
            If new_list_of_polygons.Count = 1 Then
                '4) Transform value to initial format
                TransformList(new_list_of_polygons(0), subj_polygon_x, subj_polygon_y)
                Return True
            End If
            Return False
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexCalculation:ClipperLibrary_BufferPolygon", ex, "")
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Converts parallel x and y arrays into ClipperLib integer points; empty or Nothing input
    ''' gives an empty list. The y array must be at least as long as the x array.
    ''' </summary>
    Private Function TransformList(ByVal vertexes_x() As Double, ByVal vertexes_y() As Double) As List(Of ClipperLib.IntPoint)
        Dim resList As New List(Of ClipperLib.IntPoint)
        If vertexes_x IsNot Nothing AndAlso vertexes_x.Count > 0 Then
            For i As Integer = 0 To vertexes_x.Count - 1
                resList.Add(TransformPoint(vertexes_x(i), vertexes_y(i)))
            Next
        End If
        Return resList
    End Function
    ''' <summary>
    ''' Resizes the ByRef arrays to the result's vertex count and fills them; empty or Nothing input
    ''' leaves the arrays as they were.
    ''' </summary>
    Private Sub TransformList(ByVal vertexes As List(Of ClipperLib.IntPoint), ByRef vertexes_x() As Double, ByRef vertexes_y() As Double)
        If vertexes IsNot Nothing AndAlso vertexes.Count > 0 Then
            Dim max_ind As Integer = vertexes.Count - 1
            ReDim vertexes_x(max_ind)
            ReDim vertexes_y(max_ind)
            For i As Integer = 0 To max_ind
                TransformPoint(vertexes(i), vertexes_x(i), vertexes_y(i))
            Next
        End If
    End Sub
    Private Function TransformPoint(ByVal vertex_x As Double, ByVal vertex_y As Double) As ClipperLib.IntPoint
        ' CLng rounds to the nearest integer and sends exact halves to the even neighbour, so
        ' 0.0125 m becomes 12 units, not 13.
        Return New ClipperLib.IntPoint(CLng(clipperlib_scale * vertex_x), CLng(clipperlib_scale * vertex_y))
    End Function
    Private Sub TransformPoint(ByVal vertex As ClipperLib.IntPoint, ByRef vertex_x As Double, ByRef vertex_y As Double)
        ' Division by the scale yields Double, so 123 units become 0.123 m.
        vertex_x = vertex.X / clipperlib_scale
        vertex_y = vertex.Y / clipperlib_scale
    End Sub
    'END CLIPPER LIBRARY
End Module
