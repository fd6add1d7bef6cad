' Partial Windows Forms class with batch edits to the network tables: house connection elevations,
' riders between the end nodes of selected pipes, fictive retention tanks for catchments, and
' reversing or re-lengthening selected pipes. Each edit reads its numeric settings from text boxes
' and writes a fallback default back when parsing fails. It then walks the features from
' sellaTiaService.Table, moving the progress bar as it goes. Levels come from and go to the
' sellaTiaObvebexAttributes getters and setters, which use Int32.MaxValue for a missing value.
' Each edit catches any exception and logs it through GlobalWriteError, so the first failure ends
' the whole batch.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports sellaTia
Imports sellaTia.TypeLib
Imports sellaTia.Common
Imports sellaTia.Brararex.Kanal.sellaTiaObvebexMain
Imports sellaTia.Brararex.Kanal.sellaTiaObvebexAttributes
Imports sellaTia.Brararex.Kanal.sellaTiaObvebexMath
Imports System.Xml.XPath
Imports System.Drawing.Printing
Imports System.Math

Partial Friend Class sellaTiaObvebexTools
    Inherits System.Windows.Forms.Form

#Region "Method - AddElevationHouseConnection"
    ''' <summary>
    ''' Sets levels on each subtype-50 connection pipe and its two nodes. The downstream node sits
    ''' on a main pipe, reached through its ToConnection, and the upstream node is the connection's
    ''' far end. Levels on the main pipe are interpolated at the point where the connection joins
    ''' it. The connection's slope and its meeting point with the main pipe's circle then give the
    ''' connection's end levels. The Finally block also runs after the early Exit Sub lines, so the
    ''' progress bar always closes and the status line always reads as done.
    ''' </summary>
    Private Sub AddElevationHouseConnection()
        Try

            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_filling_house_connection_elevations"))
            sellaTiaService.StartProgress()

            ' Exits when the pipe table is empty, before the user is asked anything.
            Dim pipeTable As IFeatureTable = sellaTiaService.Table("k_usek")
            If pipeTable.Features.Count < 1 Then Exit Sub

            ' The prompt text is held in whereClause and then replaced by the filter. A Yes answer
            ' limits the run to selected pipes.
            Dim whereClause As String = UpdateLanguageOfTextItem("prompt_for_selected_pipes_only")
            If MessageBox.Show(whereClause, UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                whereClause = "SUB_TYPE = 50 AND ENABLED = True AND SELECTED = True"
            Else
                whereClause = "SUB_TYPE = 50 AND ENABLED = True"
            End If

            Dim pipes As List(Of IFeature) = pipeTable.SelectFeatures(whereClause)
            If pipes Is Nothing OrElse pipes.Count < 1 Then Exit Sub

            ' These are whole numbers with defaults 100, 20 and 400. Both slope bounds are divided
            ' by 1000 below, so 20 gives a slope fraction of 0.02.
            Dim defaultDN As Int32 = 100
            Dim minSlope As Int32 = 20
            Dim maxSlope As Int32 = 400
            If Not Int32.TryParse(txtHCDefaultDN.Text, defaultDN) Then
                defaultDN = 100
                txtHCDefaultDN.Text = defaultDN.ToString
            End If
            If Not Int32.TryParse(txtHCMinSlope.Text, minSlope) Then
                minSlope = 20
                txtHCMinSlope.Text = minSlope.ToString
            End If
            If Not Int32.TryParse(txtHCMaxSlope.Text, maxSlope) Then
                maxSlope = 400
                txtHCMaxSlope.Text = maxSlope.ToString
            End If

            ' These variables are reused across loop passes, and several of them change meaning
            ' within one pass. PipeLength holds the main pipe's length first and the connection's
            ' length later.
            Dim UpstreamNodeTerrain As Double = 0R
            Dim UpstreamNodeInvert As Double = 0R
            Dim PipeLength As Double = 0R
            Dim PipeHeight As Double = 0R
            Dim HC_PipeHeight As Double = 0R
            Dim DayCurve_RelativeAddress As Double = 0R
            Dim DayCurve_AbsoluteAddress As Double = 0R
            Dim GroundCurve_RelativeAddress As Double = 0R
            Dim GroundCurve_AbsoluteAddress As Double = 0R
            Dim DayCurve_SegmentAddress As Double = 0R
            Dim GroundCurve_SegmentAddress As Double = 0R
            Dim HC_Slope As Double = 0R

            Dim HC_Node As IFeature = Nothing
            Dim HC_Pipe As IFeature = Nothing
            Dim UpstreamNode As IFeature = Nothing

            For ix As Int32 = 0 To pipes.Count - 1

                ' Progress runs from 0 up to just under 100. For pass 3 of 8, CInt(37.5) rounds to
                ' even and gives 38.
                Dim Percent As Int32 = CInt(100 * ix / (pipes.Count))
                sellaTiaService.ProgressValue(Percent)

                ' Skips connections whose downstream node is missing or disabled, or whose node
                ' has no valid ToConnection with a non-negative address on a main pipe.
                HC_Node = GetPipeDownstreamNode(pipes(ix))
                If HC_Node Is Nothing Then Continue For
                If HC_Node.Enabled = False Then Continue For
                If HC_Node.ToConnection Is Nothing Then Continue For
                If HC_Node.ToConnection.IsValid = False Then Continue For
                If HC_Node.ToConnection.FeatureAddress < 0.0F Then Continue For

                ' The main pipe is the feature named by the node's ToConnection. All later
                ' interpolation happens along this pipe.
                HC_Pipe = pipeTable.Feature(HC_Node.ToConnection.FeatureID)
                If HC_Pipe Is Nothing Then Continue For
                If HC_Pipe.Enabled = False Then Continue For

                ' These are the main pipe's length, profile height and the two levels at its ends.
                ' Every value must be known, and the length must be positive, because it is the
                ' divisor in the interpolation position.
                PipeLength = GetPipeLength(HC_Pipe, False)
                PipeHeight = GetPipeProfileHeight(HC_Pipe)
                UpstreamNodeTerrain = GetPipeUpstreamLevel(HC_Pipe, False)
                UpstreamNodeInvert = GetPipeDownstreamLevel(HC_Pipe, False)
                If PipeLength = Int32.MaxValue OrElse PipeLength <= 0.0R Then Continue For
                If UpstreamNodeTerrain = Int32.MaxValue Then Continue For
                If UpstreamNodeInvert = Int32.MaxValue Then Continue For

                ' The connection's upstream node gets terrain and invert filled in below when they
                ' are missing, so it must exist and be enabled.
                UpstreamNode = GetPipeUpstreamNode(pipes(ix))
                If UpstreamNode Is Nothing Then Continue For
                If UpstreamNode.Enabled = False Then Continue For

                ' The connection node is always switched to subtype 199 before its levels are
                ' written.
                If HC_Node.SubType <> 199 Then HC_Node.SubType = 199
                ' FeatureAddress is read as a percentage of the main pipe length. An address of 25
                ' on a 40 m pipe gives a position of 10. The level at that position, between the
                ' main pipe's two end levels, becomes the connection node's invert.
                DayCurve_AbsoluteAddress = LinearInterpolation(0R, UpstreamNodeTerrain, PipeLength, UpstreamNodeInvert, PipeLength * HC_Node.ToConnection.FeatureAddress / 100.0R)
                SetNodeInvertLevel(HC_Node, DayCurve_AbsoluteAddress)

                ' Terrain at the connection node is interpolated the same way, from the terrain of
                ' the main pipe's two end nodes. If either is missing, Int32.MaxValue is written,
                ' and the terrain stays unknown.
                UpstreamNodeTerrain = GetNodeTerrainLevel(GetPipeUpstreamNode(HC_Pipe))
                UpstreamNodeInvert = GetNodeTerrainLevel(GetPipeDownstreamNode(HC_Pipe))
                If UpstreamNodeTerrain <> Int32.MaxValue AndAlso UpstreamNodeInvert <> Int32.MaxValue Then
                    GroundCurve_AbsoluteAddress = LinearInterpolation(0R, UpstreamNodeTerrain, PipeLength, UpstreamNodeInvert, PipeLength * HC_Node.ToConnection.FeatureAddress / 100.0R)
                Else
                    GroundCurve_AbsoluteAddress = Int32.MaxValue
                End If
                SetNodeTerrainLevel(HC_Node, GroundCurve_AbsoluteAddress)

                ' A missing terrain on the upper node takes the interpolated terrain of the
                ' connection node, which may itself still be Int32.MaxValue.
                UpstreamNodeTerrain = GetNodeTerrainLevel(UpstreamNode)
                If UpstreamNodeTerrain = Int32.MaxValue Then
                    UpstreamNodeTerrain = GroundCurve_AbsoluteAddress
                    SetNodeTerrainLevel(UpstreamNode, GroundCurve_AbsoluteAddress)
                End If
                ' A missing upper invert defaults to 2 below the known terrain, so terrain 302.00
                ' gives 300.00.
                UpstreamNodeInvert = GetNodeInvertLevel(UpstreamNode)
                If UpstreamNodeInvert = Int32.MaxValue AndAlso UpstreamNodeTerrain <> Int32.MaxValue Then
                    UpstreamNodeInvert = UpstreamNodeTerrain - 2R
                    SetNodeInvertLevel(UpstreamNode, UpstreamNodeInvert)
                End If

                ' A connection with no profile height gets a circular profile of defaultDN. The
                ' height is then taken as defaultDN / 1000, so 100 gives 0.10.
                HC_PipeHeight = GetPipeProfileHeight(pipes(ix))
                If HC_PipeHeight = Int32.MaxValue Then
                    SetPipeProfile_Circle(pipes(ix), defaultDN)
                    HC_PipeHeight = defaultDN / 1000.0R
                End If

                If UpstreamNodeInvert <> Int32.MaxValue Then
                    ' From here PipeLength is the connection's own plan length along its vertices.
                    ' A missing main pipe height counts as 0, so the slope is measured down to the
                    ' main pipe invert.
                    PipeLength = LengthOfPolyline(pipes(ix).GraphicObject.Vertexes)
                    If PipeHeight = Int32.MaxValue Then PipeHeight = 0.0R
                    ' Slope as a fraction, from the upper node invert down to the main pipe axis
                    ' over the connection's polyline length. Invert 301.00, main invert 299.80 and
                    ' height 0.40 give an axis of 300.00, and over 25 a slope of 0.04. The slope is
                    ' kept between minSlope / 1000 and maxSlope / 1000. Without an upper invert,
                    ' minSlope / 1000 is used instead: 20 gives 0.02.
                    HC_Slope = (UpstreamNodeInvert - (DayCurve_AbsoluteAddress + PipeHeight / 2.0R)) / PipeLength
                    HC_Slope = Max(minSlope / 1000.0R, Min(maxSlope / 1000.0R, HC_Slope))
                Else
                    HC_Slope = minSlope / 1000.0R
                End If

                ' With a known main pipe height, the helper gives three offsets above the main
                ' pipe invert. These are the connection invert where it meets the pipe, its axis
                ' level, and a ground-side level, and each one is turned into an absolute level
                ' here. DayCurve_SegmentAddress and GroundCurve_SegmentAddress are passed ByRef,
                ' so their values from the last pass are overwritten.
                If PipeHeight <> Int32.MaxValue Then
                    DayCurve_RelativeAddress = CalculateHouseConnectionIntersectionWithPipe(PipeHeight, HC_PipeHeight, HC_Slope, DayCurve_SegmentAddress, GroundCurve_SegmentAddress)
                    GroundCurve_RelativeAddress = DayCurve_AbsoluteAddress + DayCurve_RelativeAddress
                    GroundCurve_SegmentAddress = DayCurve_AbsoluteAddress + GroundCurve_SegmentAddress
                    DayCurve_SegmentAddress = DayCurve_AbsoluteAddress + DayCurve_SegmentAddress
                Else
                    ' Without a main pipe height, the connection's end invert is set equal to the
                    ' main pipe invert, and its axis sits half the connection height above it.
                    GroundCurve_RelativeAddress = DayCurve_AbsoluteAddress
                    GroundCurve_SegmentAddress = DayCurve_AbsoluteAddress
                    DayCurve_SegmentAddress = DayCurve_AbsoluteAddress + HC_PipeHeight / 2.0R
                End If

                ' The connection's downstream level and the Z of its last vertex get the same
                ' value, which keeps the attribute and the geometry in step.
                SetPipeDownstreamLevel(pipes(ix), GroundCurve_SegmentAddress)
                pipes(ix).GraphicObject.Vertexes(pipes(ix).GraphicObject.Vertexes.Count - 1).Z = GroundCurve_SegmentAddress

                ' A stored length, if present, takes the place of the plan length. Otherwise the
                ' polyline length is computed and saved on the pipe, so the slope projection below
                ' always has a length.
                PipeLength = GetPipeLength(pipes(ix), True)
                If PipeLength = Int32.MaxValue Then
                    PipeLength = LengthOfPolyline(pipes(ix).GraphicObject.Vertexes)
                    SetPipeLength(pipes(ix), PipeLength)
                End If

                ' Projects the connection's upstream invert: the level where it meets the main
                ' pipe, plus slope times length. For example, 300.025 + 0.02 * 12 gives 300.265.
                GroundCurve_SegmentAddress = GroundCurve_RelativeAddress + HC_Slope * PipeLength
                Dim minCoverLayer As Double = minSlope / 100.0R
                Dim maxCoverLayer As Double = maxSlope / 100.0R

                ' If the upper node had no invert, it takes the projected level, and so do the
                ' pipe start and its first vertex.
                If UpstreamNodeInvert = Int32.MaxValue Then
                    SetNodeInvertLevel(UpstreamNode, GroundCurve_SegmentAddress)
                    SetPipeUpstreamLevel(pipes(ix), GroundCurve_SegmentAddress)
                    pipes(ix).GraphicObject.Vertexes(0).Z = GroundCurve_SegmentAddress
                ElseIf Abs(UpstreamNodeInvert - GroundCurve_SegmentAddress) < 0.001 Then
                    SetPipeUpstreamLevel(pipes(ix), Int32.MaxValue)
                    pipes(ix).GraphicObject.Vertexes(0).Z = GroundCurve_SegmentAddress
                ElseIf UpstreamNodeInvert < GroundCurve_SegmentAddress Then
                    SetPipeUpstreamLevel(pipes(ix), GroundCurve_SegmentAddress)
                    pipes(ix).GraphicObject.Vertexes(0).Z = GroundCurve_SegmentAddress
                Else
                    ' A node invert above the projected level puts the projected value on the
                    ' attribute, but the first vertex takes the node's higher invert.
                    SetPipeUpstreamLevel(pipes(ix), GroundCurve_SegmentAddress)
                    pipes(ix).GraphicObject.Vertexes(0).Z = UpstreamNodeInvert
                End If

            Next

        Catch ex As Exception
            ' Any exception stops the loop. Pipes already handled keep their new levels.
            GlobalWriteError("sellaTiaObvebexTools:AddElevationHouseConnection", ex, "")
        Finally
            sellaTiaService.EndProgress()
            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_house_connection_elevations_filled"))
        End Try
    End Sub

    ''' <summary>
    ''' Finds where a sloped connection line meets a circle of the main pipe's radius. It does this
    ''' twice: once for the connection axis through offset 0, and once for a line moved down by half
    ''' the connection diameter. Both intersection x values and the return value are raised by the
    ''' radius, so the caller can add them directly to the main pipe invert.
    ''' </summary>
    Private Function CalculateHouseConnectionIntersectionWithPipe(ByVal pipe_diameter As Double, ByVal hc_diameter As Double, ByVal hc_slope As Double, ByRef pipe_x_hs_axis As Double, ByRef pipe_x_hs_invert As Double) As Double

        ' direction_a is the line direction the intersection helper takes, computed from the
        ' points (0,0) and (1,hc_slope).
        Dim direction_a As Double = Inner_SmernicePrimky(0.0R, 0.0R, 1.0R, hc_slope)
        Dim p1 As Double = 0R
        Dim p1_x As Double = 0R
        Dim p2 As Double = 0R
        Dim p2_x As Double = 0R

        ' Of the two intersection points, p1 is used when p1 is positive and p2 otherwise. This
        ' choice is repeated for the second line below.
        IntersectionOfLineAndCircle(pipe_diameter / 2.0, direction_a, 0.0, p1, p1_x, p2, p2_x)
        If p1 > 0 Then
            pipe_x_hs_axis = p1_x
        Else
            pipe_x_hs_axis = p2_x
        End If

        ' The offset is the connection half diameter projected through the line's angle. For a
        ' direction value of 0.02, cos(atan(0.02)) is about 0.9998, so a 0.15 connection gives an
        ' offset of about -0.075.
        Dim direction_angle As Double = Atan(direction_a)
        Dim HC_offset As Double = -1.0R * (hc_diameter / 2.0R) * Cos(direction_angle)
        IntersectionOfLineAndCircle(pipe_diameter / 2.0, direction_a, HC_offset, p1, p1_x, p2, p2_x)
        Dim pipe_first_point_y As Double = HC_offset
        If p1 > 0 Then
            pipe_x_hs_invert = p1_x
        Else
            pipe_x_hs_invert = p2_x
        End If
        ' The return value does not depend on the intersections. With a 0.40 main pipe and an
        ' offset of -0.075, it is 0.20 - 0.075 = 0.125.
        Dim pipe_x_ground_level As Double = pipe_first_point_y + pipe_diameter / 2.0
        pipe_x_hs_invert += (pipe_diameter / 2.0)
        pipe_x_hs_axis += (pipe_diameter / 2.0)

        Return pipe_x_ground_level
    End Function
#End Region

#Region "Method - AddRiders"
    ''' <summary>
    ''' Adds one new pipe, a rider, for each selected enabled pipe. The rider runs straight between
    ''' the first vertices of the pipe's two end nodes. Its end levels are the node terrains minus a
    ''' minimum depth, and the downstream end is lowered further when needed to hold a minimum
    ''' slope. The original pipe is not changed.
    ''' </summary>
    Private Sub AddRiders()
        Try

            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_adding_riders"))
            sellaTiaService.StartProgress()

            Dim pipeTable As IFeatureTable = sellaTiaService.Table("k_usek")
            Dim pipes As List(Of IFeature) = pipeTable.SelectFeatures("ENABLED = True AND SELECTED = True")
            If pipes Is Nothing OrElse pipes.Count < 1 Then Exit Sub

            Dim minDepth As Single = 0.0F
            Dim minSlope As Single = 0.0F
            Dim DN As Int32 = 0
            Dim material As String = Nothing
            ' StringToNumber is applied before parsing. Defaults are a depth of 1.35, a slope of
            ' 10 (per mille, since it is divided by 1000 below) and a DN of 150.
            If Not Single.TryParse(sellaTiaObvebexMain.StringToNumber(txtRidersMinDepth.Text), minDepth) Then
                minDepth = 1.35F
                txtRidersMinDepth.Text = minDepth.ToString
            End If
            If Not Single.TryParse(sellaTiaObvebexMain.StringToNumber(txtRidersMinSlope.Text), minSlope) Then
                minSlope = 10.0F
                txtRidersMinSlope.Text = minSlope.ToString
            End If
            If Not Int32.TryParse(txtRiderDN.Text, DN) Then
                DN = 150
                txtRiderDN.Text = DN.ToString
            End If
            material = txtRiderMaterial.Text

            Dim UpstreamNodeTerrain As Double = 0R
            Dim DownstreamNodeTerrain As Double = 0R
            Dim RiderLength As Double = 0R
            Dim RiderSlope As Double = 0R
            Dim DownstreamNodeInvertMin As Double = 0R

            Dim UpstreamNode As IFeature = Nothing
            Dim DownstreamNode As IFeature = Nothing
            Dim RiderPipe As IFeature = Nothing

            For ix As Int32 = 0 To pipes.Count - 1

                Dim Percent As Int32 = CInt(100 * ix / (pipes.Count))
                sellaTiaService.ProgressValue(Percent)

                UpstreamNode = GetPipeUpstreamNode(pipes(ix))
                DownstreamNode = GetPipeDownstreamNode(pipes(ix))
                If UpstreamNode Is Nothing Then Continue For
                If UpstreamNode.Enabled = False Then Continue For
                If DownstreamNode Is Nothing Then Continue For
                If DownstreamNode.Enabled = False Then Continue For

                ' Both terrains must be known, because they set the rider's levels.
                UpstreamNodeTerrain = GetNodeTerrainLevel(UpstreamNode)
                DownstreamNodeTerrain = GetNodeTerrainLevel(DownstreamNode)
                If UpstreamNodeTerrain = Int32.MaxValue OrElse DownstreamNodeTerrain = Int32.MaxValue Then Continue For
                ' Terrain 302.00 and 301.90 with a depth of 1.35 give 300.65 and 300.55.
                UpstreamNodeTerrain -= minDepth
                DownstreamNodeTerrain -= minDepth
                ' Rider length is the straight plan distance between the nodes, not the length of
                ' the existing pipe.
                RiderLength = PointToPointDistance(UpstreamNode.GraphicObject.Vertexes(0), DownstreamNode.GraphicObject.Vertexes(0), False)
                ' The downstream level that holds minSlope is taken when it lies lower. Length 50
                ' and slope 10 give 300.65 - 0.5 = 300.15, which replaces 300.55.
                DownstreamNodeInvertMin = UpstreamNodeTerrain - RiderLength * minSlope / 1000.0R
                If DownstreamNodeInvertMin < DownstreamNodeTerrain Then DownstreamNodeTerrain = DownstreamNodeInvertMin
                ' The slope is stored per mille. In the example, 1000 * 0.50 / 50 gives 10.
                RiderSlope = 1000.0R * (UpstreamNodeTerrain - DownstreamNodeTerrain) / RiderLength

                Dim plist As New List(Of unEdPoint)
                plist.Add(New sellaTia.TypeLib.unEdPoint(UpstreamNode.GraphicObject.Vertexes(0)))
                plist.Add(New sellaTia.TypeLib.unEdPoint(DownstreamNode.GraphicObject.Vertexes(0)))
                ' The rider is named RIDER_ followed by the source pipe's ID. A second run adds
                ' another rider with the same name.
                RiderPipe = sellaTiaObvebexMain.CreateNewEdgeFeature(-1, String.Format("RIDER_{0}", pipes(ix).sellaTiaID), plist)
                pipeTable.FeatureAdd(RiderPipe)
                If RiderPipe Is Nothing Then Continue For

                ' The rider is linked to the same two node IDs as its source pipe. Its circular
                ' profile has width and height of DN / 1000, so 150 gives 0.15.
                RiderPipe.SubType = 10
                RiderPipe.FromConnection = sellaTiaObvebexMain.objFactory.GetNewFeatureConnection("k_uzel", UpstreamNode.sellaTiaID)
                RiderPipe.ToConnection = sellaTiaObvebexMain.objFactory.GetNewFeatureConnection("k_uzel", DownstreamNode.sellaTiaID)
                SetPipeLength(RiderPipe, RiderLength)
                SetPipeSlope(RiderPipe, RiderSlope)
                SetPipeUpstreamLevel(RiderPipe, UpstreamNodeTerrain)
                SetPipeDownstreamLevel(RiderPipe, DownstreamNodeTerrain)
                SetPipeMaterialName(RiderPipe, material)
                SetPipeProfileType(RiderPipe, 1)
                SetPipeProfileName(RiderPipe, String.Format("DN{0}", DN))
                SetPipeProfileWidth(RiderPipe, DN / 1000.0R)
                SetPipeProfileHeight(RiderPipe, DN / 1000.0R)
                SetPipeNetType(RiderPipe, 1)
                RiderPipe.DataRow("DATUM") = DateTime.Now

            Next

        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexTools:AddRiders", ex, "")
        Finally
            sellaTiaService.EndProgress()
            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_riders_added"))
        End Try
    End Sub
#End Region

#Region "Method - AddFictiveRetentionTank"
    ''' <summary>
    ''' For each selected enabled catchment, creates a tank node 10 units east of its centroid,
    ''' sized from a retention volume. A pipe is then added from the tank to the node the catchment
    ''' drained into, and the catchment is redirected to the tank. Each skipped catchment is logged,
    ''' so the loop goes on to the next one.
    ''' </summary>
    Private Sub AddFictiveRetentionTank()
        Try

            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_adding_fictive_tanks"))
            sellaTiaService.StartProgress()

            Dim catchmentTable As IFeatureTable = sellaTiaService.Table("povodi")
            Dim catchments As List(Of IFeature) = catchmentTable.SelectFeatures("ENABLED = True AND SELECTED = True")
            If catchments Is Nothing OrElse catchments.Count < 1 Then Exit Sub

            Dim rainfall_intensity As Single = 0.0F
            Dim rainfall_duration As Single = 0.0F
            Dim regulated_discharge As Single = 0.0F
            ' Defaults are an intensity of 76, a duration of 60 and a regulated discharge of 3,
            ' each written back to its text box when the input cannot be read.
            If Not Single.TryParse(StringToNumber(txtFictiveTankRainIntensity.Text), rainfall_intensity) Then
                rainfall_intensity = 76
                txtFictiveTankRainIntensity.Text = rainfall_intensity.ToString
            End If
            If Not Single.TryParse(StringToNumber(txtFictiveTankRainDuration.Text), rainfall_duration) Then
                rainfall_duration = 60
                txtFictiveTankRainDuration.Text = rainfall_duration.ToString
            End If
            If Not Single.TryParse(StringToNumber(txtFictiveTankRegDischarge.Text), regulated_discharge) Then
                regulated_discharge = 3
                txtFictiveTankRegDischarge.Text = regulated_discharge.ToString
            End If

            Dim nodeTable As IFeatureTable = Nothing
            Dim pipeTable As IFeatureTable = Nothing
            Dim sTableReg As IFeatureTable = Nothing
            nodeTable = sellaTiaService.Table("k_uzel")
            pipeTable = sellaTiaService.Table("k_usek")
            sTableReg = sellaTiaService.Table("msm_PasReg")

            Dim terrainpoint As sellaTia.TypeLib.unEdPoint = Nothing
            Dim tankNode As IFeature = Nothing
            Dim fictivePipe As IFeature = Nothing
            Dim downstreamNode As IFeature = Nothing
            Dim catchment_runoff_coeff As Double = 0R
            Dim catchment_area As Double = 0R
            Dim catchment_fictive_volume As Double = 0R
            Dim DownstreamNodeTerrain As Double = 0R
            Dim DownstreamNodeInvert As Double = 0R
            Dim node_width As Double = 0R

            For ix As Int32 = 0 To catchments.Count - 1

                Dim Percent As Int32 = CInt(100 * ix / (catchments.Count))
                sellaTiaService.ProgressValue(Percent)

                ' The runoff coefficient and the area must both be known, because both feed the
                ' volume formula.
                catchment_runoff_coeff = GetCatchmentRunoffCoeff(catchments(ix))
                catchment_area = GetCatchmentArea(catchments(ix))
                If catchment_runoff_coeff = Int32.MaxValue OrElse catchment_area = Int32.MaxValue Then
                    GlobalWriteError("sellaTiaObvebexTools:AddFictiveRetentionTank", Nothing, String.Format("Missing input vales for chatchment '{0}'", catchments(ix).sellaTiaID))
                    Continue For
                End If

                ' Volume is 0.06 times inflow minus regulated outflow, times duration. Intensity
                ' 76, coefficient 0.5, area 2, discharge 3 and duration 60 give 0.06 * (76 - 6) *
                ' 60 = 252. A regulated outflow larger than the inflow gives a negative volume.
                catchment_fictive_volume = 0.06R * (rainfall_intensity * (catchment_runoff_coeff * catchment_area) - regulated_discharge * catchment_area) * rainfall_duration
                terrainpoint = GetCentroidOfPolygon(catchments(ix).GraphicObject.Vertexes)
                terrainpoint.X += 10.0R

                ' The node found here is the catchment's current outlet. The pipe runs to it, and
                ' its levels are copied to the tank.
                downstreamNode = GetCatchmentConnectedNode(catchments(ix))
                If downstreamNode Is Nothing Then
                    GlobalWriteError("sellaTiaObvebexTools:AddFictiveRetentionTank", Nothing, String.Format("Chatchment '{0}' has no connection", catchments(ix).sellaTiaID))
                    Continue For
                End If

                DownstreamNodeTerrain = GetNodeTerrainLevel(downstreamNode)
                DownstreamNodeInvert = GetNodeInvertLevel(downstreamNode)
                If DownstreamNodeTerrain = Int32.MaxValue OrElse DownstreamNodeInvert = Int32.MaxValue Then
                    GlobalWriteError("sellaTiaObvebexTools:AddFictiveRetentionTank", Nothing, String.Format("Missing input vales for node '{0}'", downstreamNode.sellaTiaID))
                    Continue For
                End If

                ' The tank takes the catchment's ID as its name.
                tankNode = sellaTiaObvebexMain.CreateNewPointFeature(-1, catchments(ix).sellaTiaID, terrainpoint)
                nodeTable.FeatureAdd(tankNode)
                If tankNode Is Nothing Then
                    GlobalWriteError("sellaTiaObvebexTools:AddFictiveRetentionTank", Nothing, String.Format("Cannot create new tank '{0}'", catchments(ix).sellaTiaID))
                    Continue For
                End If

                ' The catchment now points at the tank, so its runoff passes through the tank and
                ' then the regulated pipe.
                catchments(ix).ToConnection = sellaTiaObvebexMain.objFactory.GetNewFeatureConnection("k_uzel", tankNode.sellaTiaID)
                ' The presence of the Element_S column switches on the extra fields written by
                ' SetDataOfNewFictiveTank.
                SetDataOfNewFictiveTank(tankNode, catchment_fictive_volume, DownstreamNodeTerrain, DownstreamNodeInvert, node_width, nodeTable.ColumnNames.Contains("Element_S"))
                tankNode.Selected = True

                Dim plist As New List(Of unEdPoint)
                plist.Add(New sellaTia.TypeLib.unEdPoint(tankNode.GraphicObject.Vertexes(0)))
                plist.Add(New sellaTia.TypeLib.unEdPoint(downstreamNode.GraphicObject.Vertexes(0)))
                fictivePipe = sellaTiaObvebexMain.CreateNewEdgeFeature(-1, catchments(ix).sellaTiaID, plist)
                pipeTable.FeatureAdd(fictivePipe)
                If fictivePipe Is Nothing Then
                    GlobalWriteError("sellaTiaObvebexTools:AddFictiveRetentionTank", Nothing, String.Format("Cannot create new pipe '{0}'", catchments(ix).sellaTiaID))
                    Continue For
                End If

                SetDataOfNewFictivePipe(fictivePipe, tankNode, downstreamNode, regulated_discharge * catchment_area, sTableReg)
                fictivePipe.Selected = True

            Next

        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexTools:AddFictiveRetentionTank", ex, "")
        Finally
            sellaTiaService.EndProgress()
            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_fictive_tanks_added"))
        End Try
    End Sub

    ''' <summary>
    ''' Builds a square tank of subtype 212 whose bottom and top match the outlet node's invert and
    ''' terrain. Its geometry relation data is stored under the tank ID.
    ''' </summary>
    Private Sub SetDataOfNewFictiveTank(ByVal new_tank As IFeature, ByVal retention_volume As Double, ByVal terrain_level As Double, ByVal invert_level As Double, ByVal node_width As Double, ByVal use_mu_option As Boolean)
        new_tank.SubType = 212
        SetNodeInvertLevel(new_tank, invert_level)
        SetNodeTerrainLevel(new_tank, terrain_level)
        SetNodeShape(new_tank, 2)
        ' The side length is the square root of volume over depth. A volume of 252 and a depth of
        ' 2.8 give sqrt(90), about 9.49. A depth of zero or less leaves no real side.
        node_width = retention_volume / (terrain_level - invert_level)
        node_width = Sqrt(node_width)
        SetNodeWidth(new_tank, node_width)
        SetNodeLength(new_tank, node_width)
        If use_mu_option Then
            new_tank.DataRow("Element_S") = 11
            SetNodeNote(new_tank, "X")
        End If
        SetNodeNetType(new_tank, 2)
        SetNodeState(new_tank, 2)
        new_tank.DataRow("DATUM") = DateTime.Now
        ' The geometry record gets depth, invert and the side length as both width and length,
        ' matching the attributes set above.
        Dim newData As List(Of List(Of Double)) = CommonData.CreateNewObjectGeometryData((terrain_level - invert_level), invert_level, node_width, node_width)
        CommonData.SetRelationData(new_tank.sellaTiaID, enumDataType.enumObjectGeometry, newData)
    End Sub

    ''' <summary>
    ''' Gives the fictive pipe a fixed DN300 profile, a slope of 9 and a length equal to the
    ''' straight node distance. When the regulation table exists, the pipe also gets a flow
    ''' regulation whose function is named after the discharge value. The function's data is created
    ''' once and shared by later pipes with the same discharge.
    ''' </summary>
    Private Sub SetDataOfNewFictivePipe(ByVal new_pipe As IFeature, ByVal node_from As IFeature, ByVal node_to As IFeature, ByVal reg_discharge As Double, ByVal sTableReg As IFeatureTable)

        new_pipe.SubType = 10
        new_pipe.FromConnection = sellaTiaObvebexMain.objFactory.GetNewFeatureConnection("k_uzel", node_from.sellaTiaID)
        new_pipe.ToConnection = sellaTiaObvebexMain.objFactory.GetNewFeatureConnection("k_uzel", node_to.sellaTiaID)
        SetPipeProfileType(new_pipe, 1)
        SetPipeMaterialName(new_pipe, "kamenina")
        SetPipeProfileName(new_pipe, String.Format("DN300"))
        SetPipeProfileWidth(new_pipe, 0.3R)
        SetPipeProfileHeight(new_pipe, 0.3R)
        Dim pLen As Double = PointToPointDistance(node_from.GraphicObject.Vertexes(0), node_to.GraphicObject.Vertexes(0), False)
        SetPipeLength(new_pipe, pLen)
        SetPipeSlope(new_pipe, 9.0R)
        SetPipeNetType(new_pipe, 2)
        SetPipeState(new_pipe, 2)
        new_pipe.DataRow("DATUM") = DateTime.Now

        If sTableReg Is Nothing = False Then
            ' The discharge is formatted with up to three decimals, so 6 gives REG_6 and 2.5 gives
            ' REG_2.5. Equal discharges map to one function name.
            Dim reg_name As String = String.Format("REG_{0:0.###}", reg_discharge)
            ' c_data is searched for an existing type-3 row with this name, so a matching function
            ' is reused, not created again.
            Dim relation_data As System.Data.DataRow() = sellaTiaService.Table("c_data").DataTable.Select(String.Format("nazev='{0}' AND typ=3", reg_name))
            If relation_data Is Nothing OrElse relation_data.Length < 1 Then
                ' The new relation data holds reg_discharge / 1000 in both entries of its second
                ' row. A discharge of 6 gives 0.006.
                Dim newData As List(Of List(Of Double)) = CommonData.CreateNewRelationData(enumDataType.HQ, 1000.0R, 0.0R, reg_discharge / 1000.0R)
                newData(1)(0) = reg_discharge / 1000.0R
                newData(1)(1) = reg_discharge / 1000.0R
                CommonData.SetRelationData(reg_name, enumDataType.HQ, newData)
            End If

            ' The regulation row links the pipe ID to the function name, with the tank as its
            ' control node. OBJECTID is the next unique value from the table.
            Dim regNewRow As System.Data.DataRow = sTableReg.DataTable.NewRow
            regNewRow("OBJECTID") = sellaTiaObvebexMain.GetAutoincrementUniqueInt32(sTableReg.DataTable, "OBJECTID")
            regNewRow("LinkID") = new_pipe.sellaTiaID
            regNewRow("TypeNo") = 3
            regNewRow("FunctionID") = reg_name
            regNewRow("ControlNodeAID") = node_from.sellaTiaID
            sTableReg.DataTable.Rows.Add(regNewRow)

            new_pipe.DataRow("Element_S") = 11
            SetPipeNote(new_pipe, "X REG")
        End If
    End Sub
#End Region

#Region "Method - ChangeSelectedPipesDirection"
    ''' <summary>
    ''' Reverses each selected pipe by swapping its node connections and its two end levels. Where
    ''' both levels and the length are known, it then recomputes the slope.
    ''' </summary>
    Private Sub ChangeSelectedPipesDirection()
        Try

            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_changing_flow_direction_selected_pipes"))
            sellaTiaService.StartProgress()

            ' An empty selection list gives no message here. Only a Nothing result triggers the
            ' error box.
            Dim pipes As List(Of IFeature) = sellaTiaObvebexLongitudinalSection.GetListOfSelectedFeatures("k_usek")
            If (pipes Is Nothing) = False Then

                ' change all selected pipes
                Dim Percent As Int32 = 0
                Dim UpstreamPipeInvert As Double = 0R
                Dim DownstreamPipeInvert As Double = 0R
                Dim PipeLength As Double = 0R
                Dim PipeSlope As Double = 0R
                For ix As Int32 = 0 To pipes.Count - 1
                    Percent = CInt(100 * ix / (pipes.Count))
                    sellaTiaService.ProgressValue(Percent)

                    ' The levels are read before the swap. Each is then written to the opposite
                    ' end, including Int32.MaxValue when a level is missing.
                    UpstreamPipeInvert = sellaTiaObvebexAttributes.GetPipeUpstreamLevel(pipes(ix), False)
                    DownstreamPipeInvert = sellaTiaObvebexAttributes.GetPipeDownstreamLevel(pipes(ix), False)
                    sellaTiaService.SwapFeatureConnections(pipes(ix))
                    sellaTiaObvebexAttributes.SetPipeUpstreamLevel(pipes(ix), DownstreamPipeInvert)
                    sellaTiaObvebexAttributes.SetPipeDownstreamLevel(pipes(ix), UpstreamPipeInvert)

                    PipeLength = sellaTiaObvebexAttributes.GetPipeLength(pipes(ix), False)
                    If UpstreamPipeInvert <> Int32.MaxValue AndAlso DownstreamPipeInvert <> Int32.MaxValue AndAlso PipeLength <> Int32.MaxValue Then
                        ' Uses the levels from before the swap, so the slope is positive when the
                        ' new upstream end is higher. Old levels of 300.00 upstream and 299.50
                        ' downstream over 50 give -10 per mille.
                        PipeSlope = (DownstreamPipeInvert - UpstreamPipeInvert) / PipeLength * 1000.0R
                        sellaTiaObvebexAttributes.SetPipeSlope(pipes(ix), PipeSlope)
                    End If
                Next

            Else
                MessageBox.Show(String.Format(UpdateLanguageOfTextItem("prompt_no_selection_in_table"), "k_usek"), UpdateLanguageOfTextItem("prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexTools:ChangeSelectedPipesDirection", ex, "")
        Finally
            sellaTiaService.EndProgress()
            sellaTiaService.ClearStatus()
        End Try
    End Sub
#End Region

#Region "Method - ChangeSelectedPipesSetLength"
    ''' <summary>
    ''' Sets every selected pipe to one length from the text box. Both the feature geometry through
    ''' the service and the stored length attribute are updated.
    ''' </summary>
    Private Sub ChangeSelectedPipesSetLength()
        Try

            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_changing_length_selected_pipes"))
            sellaTiaService.StartProgress()

            Dim pipes As List(Of IFeature) = sellaTiaObvebexLongitudinalSection.GetListOfSelectedFeatures("k_usek")
            If (pipes Is Nothing) = False Then

                Dim newLen As Single = 0.0F
                ' Non-numeric input and lengths below 0.1 stop the run before any pipe is changed.
                ' The Finally block still closes the progress bar.
                If Single.TryParse(StringToNumber(txtChangeSelectedPipesSetLength.Text), newLen) = False Then
                    MessageBox.Show(String.Format(UpdateLanguageOfTextItem("prompt_length_not_numeric"), txtChangeSelectedPipesSetLength.Text), UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                ElseIf newLen < 0.1 Then
                    MessageBox.Show(String.Format(UpdateLanguageOfTextItem("prompt_length_too_small"), newLen), UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                ' change all selected pipes
                Dim Percent As Int32 = 0
                For ix As Int32 = 0 To pipes.Count - 1
                    Percent = CInt(100 * ix / (pipes.Count))
                    sellaTiaService.ProgressValue(Percent)
                    ' The geometry and the attribute are set in turn, so both hold the same new
                    ' length.
                    sellaTiaService.SetFeatureLength(pipes(ix), newLen)
                    sellaTiaObvebexAttributes.SetPipeLength(pipes(ix), newLen)
                Next

            Else
                MessageBox.Show(String.Format(UpdateLanguageOfTextItem("prompt_no_selection_in_table"), "k_usek"), UpdateLanguageOfTextItem("prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexTools:ChangeSelectedPipesSetLength", ex, "")
        Finally
            sellaTiaService.EndProgress()
            sellaTiaService.ClearStatus()
        End Try
    End Sub
#End Region

End Class
