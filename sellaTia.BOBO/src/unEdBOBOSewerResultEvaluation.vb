' Turns the simulated time series in the shared TSDataResult dictionary into result attributes on
' the feature tables k_uzel, k_usek, k_otvor, k_cerpadlo and k_preliv. MakeSureFieldsExists adds
' and zeroes the output columns. CreateListOfMPS must run before any MPS evaluation, so that
' ListOfMPS holds one entry per k_usek feature in table order. SewerResultEvaluation then picks
' per-table passes by evaluation type; each pass finds a feature's series by its sellaTiaID and
' writes maxima, volumes and counts. TSTimeResult values are treated as days and scaled to
' seconds, and threshold crossings are counted per event of ListOfEvents from CurrentBaseIndex
' onward.
Imports sellaTia.TypeLib

Module unEdBoboSewerResultEvaluation

  ''' <summary>
  ''' Chooses which passes SewerResultEvaluation runs and which columns and resets
  ''' MakeSureFieldsExists applies. SewerResultEvaluation runs no pass for MPS_TimePeriod.
  ''' </summary>
  Enum enumEvaluationType
    BaseFlow = 0
    StandardExtremEvent = 1
    MPS_Q = 2
    MPS_H = 3
    MPS_V = 4
    MPS_QH = 5
    MPS_QHV = 6
    MPS_LTS = 7
    MPS_TimePeriod = 8
  End Enum


#Region " Evaluation Processing "

  ''' <summary>
  ''' Returns False without doing any work when TSDataResult is Nothing. Each pass returns True when
  ''' it finishes, and bRet is overwritten by every call, so only the last pass run decides the
  ''' result. For MPS_TimePeriod no pass runs and the result stays False. Weir and pump results are
  ''' computed after the link passes, and only when isWeirPumpEvaluation is set.
  ''' </summary>
  Friend Function SewerResultEvaluation(ByVal et As enumEvaluationType, ByVal isWeirPumpEvaluation As Boolean) As Boolean
    Dim bRet As Boolean = False

    If (TSDataResult IsNot Nothing) Then
      unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_analysing_file"))
      unEdService.ProgressValue(0)

      Select Case et
        Case enumEvaluationType.BaseFlow
          bRet = StandardResultEvaluation_Pipe(True)
          bRet = StandardResultEvaluation_Orifice(True)

        Case enumEvaluationType.StandardExtremEvent
          bRet = StandardResultEvaluation_Node()
          bRet = StandardResultEvaluation_Pipe(False)
          bRet = StandardResultEvaluation_Orifice(False)
          If (isWeirPumpEvaluation) Then
            StructureResultEvaluation()
          End If

        Case enumEvaluationType.MPS_Q
          bRet = StandardResultEvaluation_Node()
          bRet = MPSResultEvaluation_Pipe(et)
          If (isWeirPumpEvaluation) Then
            StructureResultEvaluation()
          End If

        Case enumEvaluationType.MPS_H
          bRet = StandardResultEvaluation_Node()
          bRet = MPSResultEvaluation_Pipe(et)
          If (isWeirPumpEvaluation) Then
            StructureResultEvaluation()
          End If

        Case enumEvaluationType.MPS_V
          bRet = StandardResultEvaluation_Node()
          bRet = MPSResultEvaluation_Pipe(et)
          If (isWeirPumpEvaluation) Then
            StructureResultEvaluation()
          End If

        Case enumEvaluationType.MPS_QH
          bRet = StandardResultEvaluation_Node()
          bRet = MPSResultEvaluation_Pipe(et)
          If (isWeirPumpEvaluation) Then
            StructureResultEvaluation()
          End If

        Case enumEvaluationType.MPS_QHV
          bRet = StandardResultEvaluation_Node()
          bRet = MPSResultEvaluation_Pipe(et)
          If (isWeirPumpEvaluation) Then
            StructureResultEvaluation()
          End If

        ' Unlike the other MPS types, MPS_LTS skips the node water-level pass.
        Case enumEvaluationType.MPS_LTS
          bRet = MPSResultEvaluation_Pipe(et)
          If (isWeirPumpEvaluation) Then
            StructureResultEvaluation()
          End If

        Case enumEvaluationType.MPS_TimePeriod
      End Select

      ' The completed-status text and the progress reset appear only when the last pass reported
      ' success.
      If (bRet) Then
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_file_analysed"))
        unEdService.ProgressValue(0)
      End If
    End If
    Return bRet
  End Function

  ''' <summary>
  ''' Writes each k_uzel feature's peak water level, rounded to three decimals. Features with no
  ''' TSDataResult entry, or with an empty or Nothing series, keep their current value.
  ''' </summary>
  Private Function StandardResultEvaluation_Node() As Boolean
    Dim tNodes As IFeatureTable = unEdService.Table("k_uzel")
    Dim fNode As IFeature = Nothing
    Dim structTS As New structTSLocation(enumStructType.Node, String.Empty)
    Dim lstTS As List(Of Single) = Nothing
    Dim last_index As Integer = tNodes.Features.Count - 1
    Dim progress_value As Integer = 0
    Dim index As Integer = -1

    unEdService.ProgressValue(progress_value)

    For i As Integer = 0 To last_index
      ' Progress is a whole percentage of features processed, and it is pushed only when it
      ' changes. For example, with 200 features last_index is 199, and at i = 50 the value is
      ' CInt(100 * 50 / 200) = 25.
      If (CInt(100 * i / (last_index + 1)) <> progress_value) Then progress_value = CInt(100 * i / (last_index + 1)) : unEdService.ProgressValue(progress_value)
      fNode = tNodes.Features(i)
      structTS.StructName = fNode.sellaTiaID
      If (TSDataResult.ContainsKey(structTS)) Then
        ' The series position is looked up once, on the first feature that has an entry, and then
        ' reused for every later feature. So every entry's TSType list must hold its types in the
        ' same order.
        If (index < 0) Then index = TSDataResult(structTS).TSType.IndexOf(enumTSType.MOUSE_NodeWaterLevel)
        If (index > -1) Then
          lstTS = TSDataResult(structTS).TSData(index)
          If (lstTS IsNot Nothing) AndAlso (lstTS.Count > 0) Then SetNodeMaxWaterLevel(fNode, Math.Round(lstTS.Max, 3))
        End If
      End If
    Next

    Return True
  End Function

  ''' <summary>
  ''' Writes discharge and velocity results for every k_usek feature that has a series. Upstream and
  ''' downstream peak water levels are written only when is_baseflow is False. As in the node pass,
  ''' each series index is found on the first matching feature and reused for the rest.
  ''' </summary>
  Private Function StandardResultEvaluation_Pipe(ByVal is_baseflow As Boolean) As Boolean
    Dim tPipes As IFeatureTable = unEdService.Table("k_usek")
    Dim fPipe As IFeature = Nothing
    Dim structTS As New structTSLocation(enumStructType.Link, String.Empty)
    Dim last_index As Integer = tPipes.Features.Count - 1
    Dim progress_value As Integer = 0
    Dim discharge_index As Integer = -1
    Dim velocity_index As Integer = -1
    Dim upstr_waterlevel_index As Integer = -1
    Dim dwnstr_waterlevel_index As Integer = -1

    unEdService.ProgressValue(progress_value)

    For i As Integer = 0 To last_index
      If (CInt(100 * i / (last_index + 1)) <> progress_value) Then progress_value = CInt(100 * i / (last_index + 1)) : unEdService.ProgressValue(progress_value)
      fPipe = tPipes.Features(i)
      structTS.StructName = fPipe.sellaTiaID
      If (TSDataResult.ContainsKey(structTS)) Then
        If (discharge_index < 0) Then discharge_index = TSDataResult(structTS).TSType.IndexOf(enumTSType.MOUSE_LinkDischarge)
        If (discharge_index > -1) Then
          LinkEvaluation_Discharge(TSDataResult(structTS).TSData(discharge_index), fPipe, is_baseflow)
        End If

        If (velocity_index < 0) Then velocity_index = TSDataResult(structTS).TSType.IndexOf(enumTSType.MOUSE_LinkVelocity)
        If (velocity_index > -1) Then
          LinkEvaluation_Velocity(TSDataResult(structTS).TSData(velocity_index), fPipe, is_baseflow)
        End If

        ' For the base-flow run the water-level indices stay at -1 and are never looked up.
        If (Not is_baseflow) Then
          If (upstr_waterlevel_index < 0) Then upstr_waterlevel_index = TSDataResult(structTS).TSType.IndexOf(enumTSType.MOUSE_LinkUpstrWaterLevel)
          If (upstr_waterlevel_index > -1) Then
            LinkEvaluation_WaterLevel(TSDataResult(structTS).TSData(upstr_waterlevel_index), fPipe, True)
          End If

          If (dwnstr_waterlevel_index < 0) Then dwnstr_waterlevel_index = TSDataResult(structTS).TSType.IndexOf(enumTSType.MOUSE_LinkDwnstrWaterLevel)
          If (dwnstr_waterlevel_index > -1) Then
            LinkEvaluation_WaterLevel(TSDataResult(structTS).TSData(dwnstr_waterlevel_index), fPipe, False)
          End If
        End If
      End If
    Next

    Return True
  End Function

  ''' <summary>
  ''' Writes discharge results for k_otvor features. For a non-base-flow run it also writes the
  ''' total volume, integrated from the same discharge series and rounded to one decimal.
  ''' </summary>
  Private Function StandardResultEvaluation_Orifice(ByVal is_baseflow As Boolean) As Boolean
    Dim tOrifices As IFeatureTable = unEdService.Table("k_otvor")
    Dim fOrifice As IFeature = Nothing
    Dim structTS As New structTSLocation(enumStructType.Orifice, String.Empty)
    Dim last_index As Integer = tOrifices.Features.Count - 1
    Dim progress_value As Integer = 0
    Dim discharge_index As Integer = -1
    Dim vol_stored As Single = 0

    unEdService.ProgressValue(progress_value)

    For i As Integer = 0 To last_index
      If (CInt(100 * i / (last_index + 1)) <> progress_value) Then progress_value = CInt(100 * i / (last_index + 1)) : unEdService.ProgressValue(progress_value)
      fOrifice = tOrifices.Features(i)
      structTS.StructName = fOrifice.sellaTiaID
      If (TSDataResult.ContainsKey(structTS)) Then
        If (discharge_index < 0) Then discharge_index = TSDataResult(structTS).TSType.IndexOf(enumTSType.MOUSE_LinkDischarge)
        If (discharge_index > -1) Then
          LinkEvaluation_Discharge(TSDataResult(structTS).TSData(discharge_index), fOrifice, is_baseflow)
          If (Not is_baseflow) Then
            vol_stored = GetAccumulatedVolume(TSDataResult(structTS).TSData(discharge_index))
            SetObjectTotalVolume(fOrifice, Math.Round(vol_stored, 1), True)
          End If
        End If
      End If
    Next

    Return True
  End Function

  ''' <summary>
  ''' Evaluates k_usek features for the MPS type given in et. The pipe's position i is the index
  ''' into ListOfMPS, which is why CreateListOfMPS must have built that list from the same table in
  ''' the same order. The discharge and water-level counters write into the pipe's MPS_Q and MPS_H
  ''' lists, and the velocity counter into its MPS_V list.
  ''' </summary>
  Private Function MPSResultEvaluation_Pipe(ByVal et As enumEvaluationType) As Boolean
    Dim tPipes As IFeatureTable = unEdService.Table("k_usek")
    Dim fPipe As IFeature = Nothing
    Dim structTS As New structTSLocation(enumStructType.Link, String.Empty)
    Dim last_index As Integer = tPipes.Features.Count - 1
    Dim progress_value As Integer = 0
    Dim discharge_index As Integer = -1
    Dim velocity_index As Integer = -1
    Dim upstr_waterlevel_index As Integer = -1
    Dim dwnstr_waterlevel_index As Integer = -1

    unEdService.ProgressValue(progress_value)

    For i As Integer = 0 To last_index
      If (CInt(100 * i / (last_index + 1)) <> progress_value) Then progress_value = CInt(100 * i / (last_index + 1)) : unEdService.ProgressValue(progress_value)
      fPipe = tPipes.Features(i)
      ' Runs before the TSDataResult lookup, so each pipe's three lists grow by one zero per event
      ' even when the pipe has no series.
      LinkMPSEvaluation_UpdateListOfMPSByListOfEvents(i)
      structTS.StructName = fPipe.sellaTiaID
      If (TSDataResult.ContainsKey(structTS)) Then
        Select Case et
          Case enumEvaluationType.MPS_Q
            If (discharge_index < 0) Then discharge_index = TSDataResult(structTS).TSType.IndexOf(enumTSType.MOUSE_LinkDischarge)
            If (discharge_index > -1) Then
              LinkMPSEvaluation_Discharge(TSDataResult(structTS).TSData(discharge_index), fPipe, ListOfMPS(i).MPS_Q)
            End If
          Case enumEvaluationType.MPS_H
            If (upstr_waterlevel_index < 0) Then upstr_waterlevel_index = TSDataResult(structTS).TSType.IndexOf(enumTSType.MOUSE_LinkUpstrWaterLevel)
            If (dwnstr_waterlevel_index < 0) Then dwnstr_waterlevel_index = TSDataResult(structTS).TSType.IndexOf(enumTSType.MOUSE_LinkDwnstrWaterLevel)
            If (upstr_waterlevel_index > -1) AndAlso (dwnstr_waterlevel_index > -1) Then
              ' The water-level check needs both the upstream and the downstream series indices;
              ' if either type is missing, no MPS_H is written.
              LinkMPSEvaluation_WaterLevel(TSDataResult(structTS).TSData(upstr_waterlevel_index), TSDataResult(structTS).TSData(dwnstr_waterlevel_index), fPipe, ListOfMPS(i).MPS_H)
            End If
          Case enumEvaluationType.MPS_V
            If (velocity_index < 0) Then velocity_index = TSDataResult(structTS).TSType.IndexOf(enumTSType.MOUSE_LinkVelocity)
            If (velocity_index > -1) Then
              LinkMPSEvaluation_Velocity(TSDataResult(structTS).TSData(velocity_index), fPipe, ListOfMPS(i).MPS_V)
            End If
          Case enumEvaluationType.MPS_QH
            If (discharge_index < 0) Then discharge_index = TSDataResult(structTS).TSType.IndexOf(enumTSType.MOUSE_LinkDischarge)
            If (discharge_index > -1) Then
              LinkMPSEvaluation_Discharge(TSDataResult(structTS).TSData(discharge_index), fPipe, ListOfMPS(i).MPS_Q)
            End If
            If (upstr_waterlevel_index < 0) Then upstr_waterlevel_index = TSDataResult(structTS).TSType.IndexOf(enumTSType.MOUSE_LinkUpstrWaterLevel)
            If (dwnstr_waterlevel_index < 0) Then dwnstr_waterlevel_index = TSDataResult(structTS).TSType.IndexOf(enumTSType.MOUSE_LinkDwnstrWaterLevel)
            If (upstr_waterlevel_index > -1) AndAlso (dwnstr_waterlevel_index > -1) Then
              LinkMPSEvaluation_WaterLevel(TSDataResult(structTS).TSData(upstr_waterlevel_index), TSDataResult(structTS).TSData(dwnstr_waterlevel_index), fPipe, ListOfMPS(i).MPS_H)
            End If

            ' The type summary reads back the MPS_Q and MPS_H values just written for this pipe,
            ' so it must follow both checks.
            LinkMPSEvaluation_TypeSumary(fPipe)

          Case enumEvaluationType.MPS_QHV, enumEvaluationType.MPS_LTS
            If (discharge_index < 0) Then discharge_index = TSDataResult(structTS).TSType.IndexOf(enumTSType.MOUSE_LinkDischarge)
            If (discharge_index > -1) Then
              LinkMPSEvaluation_Discharge(TSDataResult(structTS).TSData(discharge_index), fPipe, ListOfMPS(i).MPS_Q)
            End If
            If (upstr_waterlevel_index < 0) Then upstr_waterlevel_index = TSDataResult(structTS).TSType.IndexOf(enumTSType.MOUSE_LinkUpstrWaterLevel)
            If (dwnstr_waterlevel_index < 0) Then dwnstr_waterlevel_index = TSDataResult(structTS).TSType.IndexOf(enumTSType.MOUSE_LinkDwnstrWaterLevel)
            If (upstr_waterlevel_index > -1) AndAlso (dwnstr_waterlevel_index > -1) Then
              LinkMPSEvaluation_WaterLevel(TSDataResult(structTS).TSData(upstr_waterlevel_index), TSDataResult(structTS).TSData(dwnstr_waterlevel_index), fPipe, ListOfMPS(i).MPS_H)
            End If

            ' In the MPS_QHV and MPS_LTS branch the velocity check runs after the type summary, so
            ' velocity counts do not affect the stored type code.
            LinkMPSEvaluation_TypeSumary(fPipe)
            If (velocity_index < 0) Then velocity_index = TSDataResult(structTS).TSType.IndexOf(enumTSType.MOUSE_LinkVelocity)
            If (velocity_index > -1) Then
              LinkMPSEvaluation_Velocity(TSDataResult(structTS).TSData(velocity_index), fPipe, ListOfMPS(i).MPS_V)
            End If
        End Select
      End If
    Next

    Return True
  End Function

  ''' <summary>
  ''' The pump table is processed before its emergency overflows, and the weir table before its
  ''' dilution rate and overflow counts. Each step writes separate columns.
  ''' </summary>
  Private Sub StructureResultEvaluation()
    StructureResultEvaluation_PumpWeir("k_cerpadlo")
    StructureResultEvaluation_PumpEmergencyOverflow()
    StructureResultEvaluation_PumpWeir("k_preliv")
    StructureResultEvaluation_Weir()
    StructureResultEvaluation_WeirOverflow()
  End Sub

  ''' <summary>
  ''' Serves both the k_cerpadlo and k_preliv tables. For each feature with a series it writes the
  ''' peak discharge and the total discharged volume. It then integrates the discharge of every
  ''' feature that GetPipeOrificeWeirPumpLeadingInto returns and passes each result to
  ''' SetObjectTotalInflowVolume.
  ''' </summary>
  Private Sub StructureResultEvaluation_PumpWeir(ByVal table_name As String)
    Dim tWeirPumps As IFeatureTable = unEdService.Table(table_name)
    Dim fWeirPump As IFeature = Nothing
    Dim lst_PipeOrificeWeirPump As List(Of IFeature) = Nothing
    Dim structTS As New structTSLocation(enumStructType.Weir, String.Empty)
    ' The structure type of the lookup key must match the table name; otherwise ContainsKey finds
    ' nothing. Any other table name keeps the Weir type set in the constructor.
    If (table_name.Equals("k_cerpadlo")) Then
      structTS.StructType = enumStructType.Pump
    ElseIf (table_name.Equals("k_preliv")) Then
      structTS.StructType = enumStructType.Weir
    End If
    Dim structTSPipeOrificeWeirPump As New structTSLocation(enumStructType.Link, String.Empty)
    Dim last_index As Integer = tWeirPumps.Features.Count - 1
    Dim progress_value As Integer = 0
    Dim discharge_index As Integer = -1
    Dim discharge_index_PipeOrificeWeirPump As Integer = -1
    Dim vol_stored As Single = 0

    unEdService.ProgressValue(progress_value)

    For i As Integer = 0 To last_index
      If (CInt(100 * i / (last_index + 1)) <> progress_value) Then progress_value = CInt(100 * i / (last_index + 1)) : unEdService.ProgressValue(progress_value)
      fWeirPump = tWeirPumps.Features(i)
      structTS.StructName = fWeirPump.sellaTiaID
      If (TSDataResult.ContainsKey(structTS)) Then
        If (discharge_index < 0) Then discharge_index = TSDataResult(structTS).TSType.IndexOf(enumTSType.MOUSE_LinkDischarge)
        If (discharge_index > -1) Then
          LinkEvaluation_Discharge(TSDataResult(structTS).TSData(discharge_index), fWeirPump, False, True)
          vol_stored = GetAccumulatedVolume(TSDataResult(structTS).TSData(discharge_index))
          SetObjectTotalVolume(fWeirPump, Math.Round(vol_stored, 1), True)
        End If
        lst_PipeOrificeWeirPump = GetPipeOrificeWeirPumpLeadingInto(fWeirPump)
        If (lst_PipeOrificeWeirPump IsNot Nothing) AndAlso (lst_PipeOrificeWeirPump.Count > 0) Then
          For j As Integer = 0 To lst_PipeOrificeWeirPump.Count - 1
            structTSPipeOrificeWeirPump.StructName = lst_PipeOrificeWeirPump(j).sellaTiaID
            ' The parent table name of each inflowing feature sets the key type: k_usek becomes
            ' Link, k_preliv becomes Weir, k_cerpadlo becomes Pump and k_otvor becomes Orifice.
            If (lst_PipeOrificeWeirPump(j).Parent.Name = "k_usek") Then
              structTSPipeOrificeWeirPump.StructType = enumStructType.Link
            ElseIf (lst_PipeOrificeWeirPump(j).Parent.Name = "k_preliv") Then
              structTSPipeOrificeWeirPump.StructType = enumStructType.Weir
            ElseIf (lst_PipeOrificeWeirPump(j).Parent.Name = "k_cerpadlo") Then
              structTSPipeOrificeWeirPump.StructType = enumStructType.Pump
            ElseIf (lst_PipeOrificeWeirPump(j).Parent.Name = "k_otvor") Then
              structTSPipeOrificeWeirPump.StructType = enumStructType.Orifice
            End If
            ' Unlike the outer lookup, this index is found again for every inflowing feature,
            ' because those features come from different tables.
            discharge_index_PipeOrificeWeirPump = TSDataResult(structTSPipeOrificeWeirPump).TSType.IndexOf(enumTSType.MOUSE_LinkDischarge)
            If (discharge_index_PipeOrificeWeirPump > -1) Then
              vol_stored = GetAccumulatedVolume(TSDataResult(structTSPipeOrificeWeirPump).TSData(discharge_index_PipeOrificeWeirPump))
              SetObjectTotalInflowVolume(fWeirPump, Math.Round(vol_stored, 1), True)
            End If
          Next
        End If
      End If
    Next
  End Sub

  ''' <summary>
  ''' For each k_cerpadlo feature, checks the outgoing k_usek or k_otvor features returned by
  ''' GetPipeOrificeLeadingFromWeirPump. When an outgoing discharge peaks above MIN_DISCHARGE_VALUE,
  ''' it writes the peak, the total volume, the number of overflows and their duration in hours.
  ''' </summary>
  Private Sub StructureResultEvaluation_PumpEmergencyOverflow()
    Dim tPumps As IFeatureTable = unEdService.Table("k_cerpadlo")
    Dim fPump As IFeature = Nothing
    Dim lst_PipeOrifice As List(Of IFeature) = Nothing
    Dim structTS As New structTSLocation(enumStructType.Link, String.Empty)
    Dim last_index As Integer = tPumps.Features.Count - 1
    Dim progress_value As Integer = 0
    Dim discharge_index As Integer = -1
    Dim maxQ As Single = 0
    Dim limit_Q As Single = MIN_DISCHARGE_VALUE
    Dim lstNumberOfOverflows As New List(Of Integer)
    Dim lstOverflowsTime As New List(Of Double)
    Dim time_limit_saved As Integer

    ' Holds one slot per event from CurrentBaseIndex to the end of ListOfEvents, or a single slot
    ' when there are no events. This is the layout GetOverflowsSpecification expects when it
    ' indexes by j minus CurrentBaseIndex.
    If (ListOfEvents IsNot Nothing) Then
      For j As Integer = CurrentBaseIndex To ListOfEvents.Count - 1
        lstNumberOfOverflows.Add(0)
        lstOverflowsTime.Add(0)
      Next
    Else
      lstNumberOfOverflows.Add(0)
      lstOverflowsTime.Add(0)
    End If

    unEdService.ProgressValue(progress_value)

    ' TimeLimit is shared module state, so its value is saved before being set to 0 and restored
    ' after the loop, leaving it unchanged for later passes.
    time_limit_saved = TimeLimit
    TimeLimit = 0

    For i As Integer = 0 To last_index
      If (CInt(100 * i / (last_index + 1)) <> progress_value) Then progress_value = CInt(100 * i / (last_index + 1)) : unEdService.ProgressValue(progress_value)
      fPump = tPumps.Features(i)
      lst_PipeOrifice = GetPipeOrificeLeadingFromWeirPump(fPump)
      If (lst_PipeOrifice IsNot Nothing) AndAlso (lst_PipeOrifice.Count > 0) Then
        For j As Integer = 0 To lst_PipeOrifice.Count - 1
          structTS.StructName = lst_PipeOrifice(j).sellaTiaID
          If (lst_PipeOrifice(j).Parent.Name = "k_usek") Then
            structTS.StructType = enumStructType.Link
          ElseIf (lst_PipeOrifice(j).Parent.Name = "k_otvor") Then
            structTS.StructType = enumStructType.Orifice
          End If
          If (TSDataResult.ContainsKey(structTS)) Then discharge_index = TSDataResult(structTS).TSType.IndexOf(enumTSType.MOUSE_LinkDischarge) Else discharge_index = -1
          If (discharge_index > -1) Then
            maxQ = TSDataResult(structTS).TSData(discharge_index).Max
            If (maxQ > limit_Q) Then
              SetPumpMaxEmergencyOverflow(fPump, Math.Round(maxQ, 5), True)
              ' maxQ is reused here to hold the accumulated volume, which is rounded to one
              ' decimal rather than five.
              maxQ = GetAccumulatedVolume(TSDataResult(structTS).TSData(discharge_index))
              SetPumpTotalEmergencyOverflowVolume(fPump, Math.Round(maxQ, 1), True)
              ' The counters are cleared for every outgoing feature that overflows, so the values
              ' written reflect only that feature's series.
              For k As Integer = 0 To lstNumberOfOverflows.Count - 1
                lstNumberOfOverflows(k) = 0
                lstOverflowsTime(k) = 0.0
              Next
              GetOverflowsSpecification(TSDataResult(structTS).TSData(discharge_index), lstNumberOfOverflows, lstOverflowsTime)
              SetObjectOverflowCount(fPump, lstNumberOfOverflows.Sum, True)
              ' GetOverflowsSpecification sums durations in seconds, so dividing by 3600 gives
              ' hours; for example, 5400 s gives 1.5.
              SetObjectOverflowTime(fPump, Math.Round(lstOverflowsTime.Sum / 3600, 5), True)
            End If
          End If
        Next
      End If
    Next

    TimeLimit = time_limit_saved
  End Sub

  ''' <summary>
  ''' For each k_preliv feature whose own discharge series exists, computes the continuing flow and
  ''' the summed foul flow of its outgoing k_usek and k_otvor features. From these it derives the
  ''' dilution rate as contFlow / foulFlow - 1. The rate is written only when SetWeirContFlow
  ''' returns True.
  ''' </summary>
  Private Sub StructureResultEvaluation_Weir()
    Dim tWeirs As IFeatureTable = unEdService.Table("k_preliv")
    Dim fWeir As IFeature = Nothing
    Dim lst_PipeOrifice As List(Of IFeature) = Nothing
    Dim structTS As New structTSLocation(enumStructType.Weir, String.Empty)
    Dim structTSPipeOrifice As New structTSLocation(enumStructType.Link, String.Empty)
    Dim last_index As Integer = tWeirs.Features.Count - 1
    Dim progress_value As Integer = 0
    Dim discharge_index As Integer = -1
    Dim discharge_index_PipeOrifice As Integer = -1
    Dim contFlow As Single = 0.0F
    Dim foulFlow As Single = 0.0F
    Dim dilFactor As Single = 0.0F
    Dim tmpF1, tmpF2 As Single
    Dim lstFlow_PipeOrifice As List(Of Single) = Nothing
    Dim first_overrun_index As Integer = 0

    unEdService.ProgressValue(progress_value)

    For i As Integer = 0 To last_index
      If (CInt(100 * i / (last_index + 1)) <> progress_value) Then progress_value = CInt(100 * i / (last_index + 1)) : unEdService.ProgressValue(progress_value)
      fWeir = tWeirs.Features(i)
      structTS.StructName = fWeir.sellaTiaID
      If (TSDataResult.ContainsKey(structTS)) Then
        If (discharge_index < 0) Then discharge_index = TSDataResult(structTS).TSType.IndexOf(enumTSType.MOUSE_LinkDischarge)
        If (discharge_index > -1) Then

          lst_PipeOrifice = GetPipeOrificeLeadingFromWeirPump(fWeir)
          If (lst_PipeOrifice IsNot Nothing) AndAlso (lst_PipeOrifice.Count > 0) Then
            ' The three totals are reset for each weir. When the weir never overruns they stay 0,
            ' and those zeros are still written below.
            contFlow = 0.0F
            foulFlow = 0.0F
            dilFactor = 0.0F
            'first I need to find index of first step when overrun is occured
            first_overrun_index = GetIndexOfFirstOverrun(TSDataResult(structTS).TSData(discharge_index), MIN_DISCHARGE_VALUE)
            ' A value of -1 means the weir discharge never exceeded 0.0001.
            If (first_overrun_index > -1) Then    'so overrun is occured
              For j As Integer = 0 To lst_PipeOrifice.Count - 1
                structTSPipeOrifice.StructName = lst_PipeOrifice(j).sellaTiaID 'the first needed in our case is the Orifice because this is reflection UpstrU
                If (lst_PipeOrifice(j).Parent.Name = "k_usek") Then
                  structTSPipeOrifice.StructType = enumStructType.Link
                ElseIf (lst_PipeOrifice(j).Parent.Name = "k_otvor") Then
                  structTSPipeOrifice.StructType = enumStructType.Orifice
                End If
                If (TSDataResult.ContainsKey(structTSPipeOrifice)) Then discharge_index_PipeOrifice = TSDataResult(structTSPipeOrifice).TSType.IndexOf(enumTSType.MOUSE_LinkDischarge) Else discharge_index_PipeOrifice = -1
                If (discharge_index_PipeOrifice > -1) Then
                  lstFlow_PipeOrifice = TSDataResult(structTSPipeOrifice).TSData(discharge_index_PipeOrifice)
                  ' The continuing flow is read at the first step where the weir discharge exceeds
                  ' 0.0001, moved by WeirDilutionRateTimeStepShift steps. 0 takes that step, 1 the
                  ' next and -1 the previous; any other value interpolates linearly between
                  ' neighbouring steps. A positive shift needs a step after the first overrun, and
                  ' a negative one uses the first step itself when no step precedes it.
                  If (WeirDilutionRateTimeStepShift = 0) Then
                    contFlow += lstFlow_PipeOrifice(first_overrun_index)
                  ElseIf (WeirDilutionRateTimeStepShift > 0) Then
                    If (WeirDilutionRateTimeStepShift = 1) Then
                      contFlow += lstFlow_PipeOrifice(first_overrun_index + 1)
                    Else
                      tmpF1 = lstFlow_PipeOrifice(first_overrun_index)
                      tmpF2 = lstFlow_PipeOrifice(first_overrun_index + 1)
                      ' A shift between 0 and 1, or above 1, extrapolates along the segment from
                      ' the first overrun step to the next one. For example, flows of 2.0 and 4.0
                      ' with a shift of 0.5 give 2.0 + 2.0 * 0.5 = 3.0.
                      contFlow += tmpF1 + (tmpF2 - tmpF1) * WeirDilutionRateTimeStepShift
                    End If
                  Else
                    If (WeirDilutionRateTimeStepShift = -1) Then
                      contFlow += lstFlow_PipeOrifice(Math.Max(first_overrun_index - 1, 0))
                    Else
                      tmpF1 = lstFlow_PipeOrifice(Math.Max(first_overrun_index - 1, 0))
                      tmpF2 = lstFlow_PipeOrifice(first_overrun_index)
                      ' For a shift below 0 other than -1, the weight is 1 + shift, measured from
                      ' the previous step. For example, flows of 2.0 and 4.0 with a shift of -0.5
                      ' give 2.0 + 2.0 * 0.5 = 3.0. When the first overrun is at step 0, both
                      ' values come from step 0.
                      contFlow += tmpF1 + (tmpF2 - tmpF1) * (1 + WeirDilutionRateTimeStepShift)
                    End If
                  End If

                  tmpF1 = GetPipeFoulFlow(lst_PipeOrifice(j))
                  ' Integer.MaxValue is the getter's marker for a missing foul flow, so such
                  ' features add nothing to the foul-flow total.
                  If (tmpF1 <> Integer.MaxValue) Then
                    foulFlow += tmpF1
                  End If
                End If
              Next

              ' A zero foul flow is replaced by 0.00001 so the division below cannot divide by
              ' zero.
              If (foulFlow = 0) Then
                foulFlow = 0.00001
              End If
              ' For example, a continuing flow of 3.0 and a foul flow of 0.5 give a dilution rate
              ' of 3.0 / 0.5 - 1 = 5.0.
              dilFactor = contFlow / foulFlow - 1
            End If

            SetWeirFoulFlow(fWeir, Math.Round(foulFlow, 5))
            If SetWeirContFlow(fWeir, Math.Round(contFlow, 5), True) Then
              SetWeirDilutionRate(fWeir, Math.Round(dilFactor, 1))
            End If
          End If
        End If
      End If
    Next
  End Sub

  ''' <summary>
  ''' Writes the overflow count and total overflow time in hours for each k_preliv feature whose own
  ''' discharge peaks above MIN_DISCHARGE_VALUE. Weirs that stay at or below it keep the zeros set
  ''' by MakeSureFieldsExists_weir. The count lists and the TimeLimit handling follow the same
  ''' pattern as the pump emergency-overflow pass.
  ''' </summary>
  Private Sub StructureResultEvaluation_WeirOverflow()
    Dim tWeirs As IFeatureTable = unEdService.Table("k_preliv")
    Dim fWeir As IFeature = Nothing
    Dim structTS As New structTSLocation(enumStructType.Weir, String.Empty)
    Dim last_index As Integer = tWeirs.Features.Count - 1
    Dim progress_value As Integer = 0
    Dim discharge_index As Integer = -1
    Dim limit_Q As Single = MIN_DISCHARGE_VALUE
    Dim lstNumberOfOverflows As New List(Of Integer)
    Dim lstOverflowsTime As New List(Of Double)
    Dim time_limit_saved As Integer

    If (ListOfEvents IsNot Nothing) Then
      For j As Integer = CurrentBaseIndex To ListOfEvents.Count - 1
        lstNumberOfOverflows.Add(0)
        lstOverflowsTime.Add(0)
      Next
    Else
      lstNumberOfOverflows.Add(0)
      lstOverflowsTime.Add(0)
    End If

    unEdService.ProgressValue(progress_value)

    time_limit_saved = TimeLimit
    TimeLimit = 0
    For i As Integer = 0 To last_index
      If (CInt(100 * i / (last_index + 1)) <> progress_value) Then progress_value = CInt(100 * i / (last_index + 1)) : unEdService.ProgressValue(progress_value)
      fWeir = tWeirs.Features(i)
      structTS.StructName = fWeir.sellaTiaID
      If (TSDataResult.ContainsKey(structTS)) Then
        If (discharge_index < 0) Then discharge_index = TSDataResult(structTS).TSType.IndexOf(enumTSType.MOUSE_LinkDischarge)
        ' The discharge index is cached, as in the other passes. The Max check skips the interval
        ' search for weirs that never overflow.
        If (discharge_index > -1) AndAlso (TSDataResult(structTS).TSData(discharge_index).Max > limit_Q) Then
          For k As Integer = 0 To lstNumberOfOverflows.Count - 1
            lstNumberOfOverflows(k) = 0
            lstOverflowsTime(k) = 0.0
          Next
          GetOverflowsSpecification(TSDataResult(structTS).TSData(discharge_index), lstNumberOfOverflows, lstOverflowsTime)
          SetObjectOverflowCount(fWeir, lstNumberOfOverflows.Sum, True)
          SetObjectOverflowTime(fWeir, Math.Round(lstOverflowsTime.Sum / 3600, 5), True)
        End If
      End If
    Next

    TimeLimit = time_limit_saved
  End Sub

  ''' <summary>
  ''' Writes discharge results for a link or structure, skipping empty or Nothing series. In the
  ''' base-flow case it writes the peak, the opposite extreme and the mean, each rounded to five
  ''' decimals. Otherwise it writes only the peak, through the object setter when is_structure is
  ''' True and the pipe setter when it is False.
  ''' </summary>
  Private Sub LinkEvaluation_Discharge(ByVal ts_data As List(Of Single), ByRef fLink As IFeature, ByVal is_baseflow As Boolean, Optional ByVal is_structure As Boolean = False)
    If (ts_data IsNot Nothing) AndAlso (ts_data.Count > 0) Then
      Dim maxQ As Single = ts_data.Max
      Dim minQ As Single = ts_data.Min

      ' After the swap, maxQ holds the value with the largest magnitude, keeping its sign. For
      ' example, a minimum of -5 and a maximum of 2 give maxQ = -5 and minQ = 2.
      If (Math.Abs(minQ) > Math.Abs(maxQ)) Then
        Dim t As Single = maxQ
        maxQ = minQ
        minQ = t
      End If

      If (is_baseflow) Then
        SetPipeFoulFlow(fLink, Math.Round(maxQ, 5))
        SetPipeFoulMinFlow(fLink, Math.Round(minQ, 5))
        ' minQ is reused to hold the series mean, which is written as the daily average base flow.
        minQ = ts_data.Average
        SetPipeDailyAverageBaseFlow(fLink, Math.Round(minQ, 5))
      Else
        If (is_structure) Then
          SetObjectMaxFlow(fLink, Math.Round(maxQ, 5), True)
        Else
          SetPipeMaxFlow(fLink, Math.Round(maxQ, 5))
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Uses the same magnitude swap as the discharge method, so a reverse-flow peak is kept with its
  ''' negative sign. Velocities are rounded to three decimals.
  ''' </summary>
  Private Sub LinkEvaluation_Velocity(ByVal ts_data As List(Of Single), ByRef fLink As IFeature, ByVal is_baseflow As Boolean)
    If (ts_data IsNot Nothing) AndAlso (ts_data.Count > 0) Then
      Dim maxV As Single = ts_data.Max
      Dim minV As Single = ts_data.Min

      If (Math.Abs(minV) > Math.Abs(maxV)) Then
        Dim t As Single = maxV
        maxV = minV
        minV = t
      End If

      If (is_baseflow) Then
        SetPipeFoulVelocity(fLink, Math.Round(maxV, 3))
        SetPipeFoulMinVelocity(fLink, Math.Round(minV, 3))
      Else
        SetPipeMaxVelocity(fLink, Math.Round(maxV, 3))
      End If
    End If
  End Sub

  ''' <summary>
  ''' Only the peak is written: to the upstream column when is_upstream is True, and to the
  ''' downstream column otherwise.
  ''' </summary>
  Private Sub LinkEvaluation_WaterLevel(ByVal ts_data As List(Of Single), ByRef fLink As IFeature, ByVal is_upstream As Boolean)
    If (ts_data IsNot Nothing) AndAlso (ts_data.Count > 0) Then
      Dim maxH As Single = ts_data.Max

      If (is_upstream) Then
        SetPipeMaxUpstreamWaterLevel(fLink, Math.Round(maxH, 3))
      Else
        SetPipeMaxDownstreamWaterLevel(fLink, Math.Round(maxH, 3))
      End If
    End If
  End Sub

  ''' <summary>
  ''' Writes the signed peak discharge, then counts overload periods against DischargeLimit times
  ''' the pipe's capacity flow. Pipes whose capacity getter returns Integer.MaxValue get no MPS_Q
  ''' value. The stored MPS_Q is the sum over all entries of mps_q.
  ''' </summary>
  Private Sub LinkMPSEvaluation_Discharge(ByVal ts_data As List(Of Single), ByRef fLink As IFeature, ByRef mps_q As List(Of Integer))
    If (ts_data IsNot Nothing) AndAlso (ts_data.Count > 0) Then
      Dim maxQ As Single = ts_data.Max
      Dim minQ As Single = ts_data.Min
      Dim capQ As Single

      If (Math.Abs(minQ) > Math.Abs(maxQ)) Then
        Dim t As Single = maxQ
        maxQ = minQ
        minQ = t
      End If

      SetPipeMaxFlow(fLink, Math.Round(maxQ, 5))

      ' Overload tests compare magnitudes, so reverse flow counts the same as forward flow.
      maxQ = Math.Abs(maxQ)
      minQ = Math.Abs(minQ)

      capQ = GetPipeCapacityFlow(fLink)
      If (capQ <> Integer.MaxValue) Then
        ' For example, with a DischargeLimit of 0.9 and a capacity of 0.5, the limit is 0.45, and
        ' a pipe peaking at 0.6 is checked for overloads.
        Dim LimitQ As Single = DischargeLimit * capQ

        If (maxQ > LimitQ) Then
          ' If even the smallest magnitude is at or above the limit, the whole series is
          ' overloaded. Every event is then marked 1 without searching for crossings, provided the
          ' simulated span is longer than TimeLimit minutes. For example, 0.5 day gives 43200 s,
          ' which is more than the 1800 s for a TimeLimit of 30.
          If (minQ >= LimitQ) Then
            Dim last As Integer = TSTimeResult.Count - 1
            If (86400 * (TSTimeResult(last) - TSTimeResult(0)) > 60 * TimeLimit) Then
              For j As Integer = CurrentBaseIndex To ListOfEvents.Count - 1
                mps_q(j) = 1
              Next
            End If
          Else
            GetNumberOfOverloadings(ts_data, LimitQ, mps_q)
          End If
        End If
        SetPipeMPS_Q(fLink, mps_q.Sum)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Works like the discharge check, but the limit is the fixed VelocityLimit rather than a
  ''' capacity-scaled value. The capacity velocity is read only to skip pipes whose getter returns
  ''' Integer.MaxValue.
  ''' </summary>
  Private Sub LinkMPSEvaluation_Velocity(ByVal ts_data As List(Of Single), ByRef fLink As IFeature, ByRef mps_v As List(Of Integer))
    If (ts_data IsNot Nothing) AndAlso (ts_data.Count > 0) Then
      Dim maxV As Single = ts_data.Max
      Dim minV As Single = ts_data.Min

      If (Math.Abs(minV) > Math.Abs(maxV)) Then
        Dim t As Single = maxV
        maxV = minV
        minV = t
      End If

      SetPipeMaxVelocity(fLink, Math.Round(maxV, 3))

      maxV = Math.Abs(maxV)
      minV = Math.Abs(minV)

      If (GetPipeCapacityVelocity(fLink) <> Integer.MaxValue) Then
        Dim Limit As Single = VelocityLimit

        If (maxV > Limit) Then
          If (minV >= Limit) Then
            Dim last As Integer = TSTimeResult.Count - 1
            If (86400 * (TSTimeResult(last) - TSTimeResult(0)) > 60 * TimeLimit) Then
              For i As Integer = CurrentBaseIndex To ListOfEvents.Count - 1
                mps_v(i) = 1
              Next
            End If
          Else
            GetNumberOfOverloadings(ts_data, Limit, mps_v)
          End If
        End If
        SetPipeMPS_V(fLink, mps_v.Sum)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Checks the downstream level first, then the upstream level, against a threshold. The threshold
  ''' is the pipe's invert plus its profile height plus WaterLevelLimit / 100. Both ends add their
  ''' counts into the same mps_h list. The pipe's MPS_H is the larger of the two per-end counts, and
  ''' it is written when one end exceeds, or, if boolBothSides is set, only when both do.
  ''' </summary>
  Private Sub LinkMPSEvaluation_WaterLevel(ByVal ts_data_upstr As List(Of Single), ByVal ts_data_dwnstr As List(Of Single), ByRef fLink As IFeature, ByRef mps_h As List(Of Integer))
    Dim bDownStream As Boolean = False
    Dim bUpStream As Boolean = False
    Dim mps_h_dwnstr As Integer = 0
    Dim mps_h_upstr As Integer = 0
    ' 1440 * 60 = 86400 seconds per day, which converts the day-based TSTimeResult differences
    ' into seconds.
    Dim dataTimeStepSize As Integer = 1440 * 60

    If (ts_data_dwnstr IsNot Nothing) AndAlso (ts_data_dwnstr.Count > 0) Then
      Dim H As Single = ts_data_dwnstr.Max
      Dim h2 As Single = ts_data_dwnstr.Min
      Dim invert_level As Single

      SetPipeMaxDownstreamWaterLevel(fLink, Math.Round(H, 3))

      'if ts_data contain height data on ground level then following condition is always false
      invert_level = GetPipeDownstreamLevel(fLink, False)
      If (invert_level = Integer.MaxValue) Then invert_level = 0

      Dim profile_H As Single = GetPipeProfileHeight(fLink)
      If (profile_H = Integer.MaxValue) Then profile_H = 0
      profile_H += invert_level
      ' When both the profile height and the invert are missing or zero, the series minimum is
      ' used as the base. The threshold then becomes the lowest simulated level plus the margin.
      If (profile_H = 0) Then profile_H = h2

      ' For example, an invert of 250.0, a profile height of 1.2 and a WaterLevelLimit of 10 give
      ' 250.0 + 1.2 + 0.1 = 251.3.
      profile_H += (WaterLevelLimit / 100)

      If (H > profile_H) Then
        ' A threshold at or below the minimum means the level stays above it for the whole run, so
        ' each event is marked 1 when the run is longer than TimeLimit minutes.
        If (profile_H <= h2) Then
          Dim last As Integer = TSTimeResult.Count - 1
          If (dataTimeStepSize * (TSTimeResult(last) - TSTimeResult(0)) > 60 * TimeLimit) Then
            For i As Integer = CurrentBaseIndex To ListOfEvents.Count - 1
              mps_h(i) = 1
            Next
            bDownStream = True
            mps_h_dwnstr = mps_h.Sum
          End If
        Else
          bDownStream = GetNumberOfOverloadings(ts_data_dwnstr, profile_H, mps_h)
          If (bDownStream) Then
            mps_h_dwnstr = mps_h.Sum
          End If
        End If
      End If
    End If

    If (ts_data_upstr IsNot Nothing) AndAlso (ts_data_upstr.Count > 0) Then
      Dim H As Single = ts_data_upstr.Max
      Dim h2 As Single = ts_data_upstr.Min
      Dim invert_level As Single

      SetPipeMaxUpstreamWaterLevel(fLink, Math.Round(H, 3))

      'if ts_data contain height data on ground level then following condition is always false
      invert_level = GetPipeUpstreamLevel(fLink, False)
      If (invert_level = Integer.MaxValue) Then invert_level = 0

      Dim profile_H As Single = GetPipeProfileHeight(fLink)
      If (profile_H = Integer.MaxValue) Then profile_H = 0
      profile_H += invert_level
      If (profile_H = 0) Then profile_H = h2

      profile_H += (WaterLevelLimit / 100)

      If (H > profile_H) Then
        If (profile_H <= h2) Then
          Dim last As Integer = TSTimeResult.Count - 1
          If (dataTimeStepSize * (TSTimeResult(last) - TSTimeResult(0)) > 60 * TimeLimit) Then
            For i As Integer = CurrentBaseIndex To ListOfEvents.Count - 1
              mps_h(i) = 1
            Next
            bUpStream = True
            mps_h_upstr = mps_h.Sum
          End If
        Else
          bUpStream = GetNumberOfOverloadings(ts_data_upstr, profile_H, mps_h)
          If (bUpStream) Then
            ' The downstream count is already in mps_h, so subtracting it leaves only the
            ' intervals added by the upstream check. For example, a sum of 5 after a downstream
            ' count of 2 gives 3.
            mps_h_upstr = mps_h.Sum - mps_h_dwnstr
          End If
        End If
      End If
    End If

    ' The two ends are not added together. For example, counts of 2 and 3 store 3, or 0 when
    ' boolBothSides is set and only one end exceeded.
    If (boolBothSides) Then
      If (bDownStream) AndAlso (bUpStream) Then
        SetPipeMPS_H(fLink, Math.Max(mps_h_dwnstr, mps_h_upstr))
      Else
        SetPipeMPS_H(fLink, 0)
      End If
    Else
      If (bDownStream) OrElse (bUpStream) Then
        SetPipeMPS_H(fLink, Math.Max(mps_h_dwnstr, mps_h_upstr))
      Else
        SetPipeMPS_H(fLink, 0)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Encodes the pipe's stored counts as a type code: 1 for discharge only, 2 for water level only,
  ''' 3 for both and 0 for neither. A missing value, returned as Integer.MaxValue, counts as zero.
  ''' </summary>
  Private Sub LinkMPSEvaluation_TypeSumary(ByRef fLink As IFeature)
    Dim mpsQ As Integer = GetPipeMPS_Q(fLink)
    If (mpsQ = Integer.MaxValue) Then mpsQ = 0
    Dim mpsH As Integer = GetPipeMPS_H(fLink)
    If (mpsH = Integer.MaxValue) Then mpsH = 0
    Dim mpsQH As Integer = 0

    If (mpsQ > 0) Then
      mpsQH = 1
    End If

    If (mpsH > 0) Then
      mpsQH += 2
    End If

    SetPipeMPS_QHType(fLink, mpsQH)
  End Sub

  ''' <summary>
  ''' Appends one zero per event from CurrentBaseIndex onward to each of the pipe's MPS_Q, MPS_H and
  ''' MPS_V lists. Nothing is appended when ListOfEvents is Nothing.
  ''' </summary>
  Private Sub LinkMPSEvaluation_UpdateListOfMPSByListOfEvents(ByVal pipe_index As Integer)
    If (ListOfEvents IsNot Nothing) Then
      For j As Integer = CurrentBaseIndex To ListOfEvents.Count - 1
        ListOfMPS(pipe_index).MPS_Q.Add(0)
        ListOfMPS(pipe_index).MPS_H.Add(0)
        ListOfMPS(pipe_index).MPS_V.Add(0)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Sums discharge times step length in seconds, as a rectangle sum that uses each step's end
  ''' value. The first sample is counted as one second. Returns NaN when the series and TSTimeResult
  ''' differ in length. For example, a step of 1/1440 day lasts 60 s, and a flow of 0.2 over it adds
  ''' 12.
  ''' </summary>
  Private Function GetAccumulatedVolume(ByVal ts_data As List(Of Single)) As Single
    Dim vol_stored As Single = Single.NaN
    Dim timeStep_In_Seconds As Double
    Dim vol_tmp As Single
    Dim dataTimeStepSize As Integer = 1440 * 60 'seconds per daily time step

    If (TSTimeResult.Count = ts_data.Count) Then
      timeStep_In_Seconds = 1
      vol_stored = ts_data(0) * timeStep_In_Seconds
      vol_tmp = vol_stored
      For i As Integer = 1 To ts_data.Count - 1
        timeStep_In_Seconds = (TSTimeResult(i) - TSTimeResult(i - 1)) * dataTimeStepSize
        vol_tmp = ts_data(i) * timeStep_In_Seconds
        vol_stored += vol_tmp
      Next
    End If

    Return vol_stored
  End Function

  ''' <summary>
  ''' Finds the times where ts_data crosses limit_value by asking FindIntersectionPoints against a
  ''' flat two-point line at that level. It reads listX as alternating start and end times. Each
  ''' interval longer than TimeLimit minutes adds 1 to the first event whose start and end enclose
  ''' it. Returns True when at least one interval qualified.
  ''' </summary>
  Private Function GetNumberOfOverloadings(ByVal ts_data As List(Of Single), ByVal limit_value As Single, ByRef mps_list As List(Of Integer)) As Boolean
    Dim bRet As Boolean = False
    Dim TSTimeStep(1) As Double
    Dim TSDataStep(1) As Single
    Dim listX As New List(Of Double)
    Dim listY As New List(Of Single)
    Dim dataTimeStepSize As Integer = 1440 * 60 'seconds per daily time step

    TSTimeStep(0) = TSTimeResult(0)
    TSDataStep(0) = limit_value
    TSTimeStep(1) = TSTimeResult(TSTimeResult.Count - 1)
    TSDataStep(1) = limit_value

    ' A series that starts above the limit has no upward crossing at its start, so the first time
    ' value is prepended to keep listX in start and end pairs.
    If (limit_value < ts_data(0)) Then
      listX.Add(TSTimeResult(0))
      listY.Add(limit_value)
    End If

    If (FindIntersectionPoints(TSTimeResult, ts_data, TSTimeStep, TSDataStep, listX, listY)) Then
      Dim index As Integer = 0
      Dim saved_last_event_index As Integer = ListOfEvents.Count - 1
      Dim last_index As Integer = TSTimeResult.Count - 1

      Do

        If (listX.Count > 1) Then   'first is start point so second point is end of event
          ' For example, crossings at day 0.10 and 0.15 span 0.05 * 86400 = 4320 s; with a
          ' TimeLimit of 60 the threshold is 3600 s, so the interval counts.
          If (dataTimeStepSize * (listX(1) - listX(0)) > 60 * TimeLimit) Then
            index += 1
            For j As Integer = CurrentBaseIndex To saved_last_event_index
              If (ListOfEvents(j).StartDouble <= listX(0)) AndAlso (listX(1) <= ListOfEvents(j).EndDouble) Then
                mps_list(j) += 1
                Exit For
              End If
            Next
          End If

          listX.RemoveAt(1)
          listX.RemoveAt(0)
        Else
          ' A single remaining point is an exceedance still in progress when the series ends, so
          ' it is measured up to the last time value.
          If (dataTimeStepSize * (TSTimeResult(last_index) - listX(0)) > 60 * TimeLimit) Then
            For j As Integer = CurrentBaseIndex To saved_last_event_index
              If (ListOfEvents(j).StartDouble <= listX(0)) AndAlso (TSTimeResult(last_index) <= ListOfEvents(j).EndDouble) Then
                mps_list(j) += 1
                Exit For
              End If
            Next
            index += 1
          End If

          listX.RemoveAt(0)
        End If
      Loop While (listX.Count > 0)

      If (index > 0) Then
        bRet = True
      End If
    End If

    Return bRet
  End Function

  ''' <summary>
  ''' Uses the same crossing search as GetNumberOfOverloadings, but with MIN_DISCHARGE_VALUE as the
  ''' threshold and no minimum duration. It adds each overflow interval's count and its duration in
  ''' seconds to the slot of the event that encloses it, or to slot 0 when there are no events.
  ''' </summary>
  Private Sub GetOverflowsSpecification(ByVal ts_data As List(Of Single), ByRef count_list As List(Of Integer), ByRef time_list As List(Of Double))
    Dim TSTimeStep(1) As Double
    Dim TSDataStep(1) As Single
    Dim listX As New List(Of Double)
    Dim listY As New List(Of Single)
    Dim saved_last_event_index As Integer
    Dim last_index As Integer
    Dim dataTimeStepSize As Integer = 1440 * 60 'seconds per daily time step
    Dim limit_value As Single = MIN_DISCHARGE_VALUE

    TSTimeStep(0) = TSTimeResult(0)
    TSDataStep(0) = limit_value
    TSTimeStep(1) = TSTimeResult(TSTimeResult.Count - 1)
    TSDataStep(1) = limit_value

    If (limit_value < ts_data(0)) Then
      listX.Add(TSTimeResult(0))
      listY.Add(limit_value)
    End If

    If (FindIntersectionPoints(TSTimeResult, ts_data, TSTimeStep, TSDataStep, listX, listY)) Then
      If (ListOfEvents IsNot Nothing) Then
        saved_last_event_index = ListOfEvents.Count - 1
      End If
      last_index = TSTimeResult.Count - 1

      Do

        If (ListOfEvents IsNot Nothing) Then      'evaluation should be by events {ListOfEvents is not empty}
          If (listX.Count > 1) Then               'first is start point so second point is end of event
            For j As Integer = CurrentBaseIndex To saved_last_event_index
              If (ListOfEvents(j).StartDouble <= listX(0)) AndAlso (listX(1) <= ListOfEvents(j).EndDouble) Then
                ' The lists start at the event CurrentBaseIndex, so the event index is shifted by
                ' CurrentBaseIndex to give the slot.
                count_list(j - CurrentBaseIndex) += 1
                time_list(j - CurrentBaseIndex) += (listX(1) - listX(0)) * dataTimeStepSize
                Exit For
              End If
            Next

            listX.RemoveAt(1)
            listX.RemoveAt(0)
          Else
            For j As Integer = CurrentBaseIndex To saved_last_event_index
              If (ListOfEvents(j).StartDouble <= listX(0)) AndAlso (TSTimeStep(1) <= ListOfEvents(j).EndDouble) Then
                count_list(j - CurrentBaseIndex) += 1
                time_list(j - CurrentBaseIndex) += (TSTimeStep(1) - listX(0)) * dataTimeStepSize
                Exit For
              End If
            Next

            listX.RemoveAt(0)
          End If
        Else
          If (listX.Count > 1) Then               'first is start point so second point is end of event
            If (TSTimeStep(0) <= listX(0)) AndAlso (listX(1) <= TSTimeStep(1)) Then
              count_list(0) += 1
              time_list(0) += (listX(1) - listX(0)) * dataTimeStepSize

              listX.RemoveAt(1)
              listX.RemoveAt(0)
            End If
          Else
            If (TSTimeStep(0) <= listX(0)) AndAlso (TSTimeStep(1) <= TSTimeStep(1)) Then
              count_list(0) += 1
              time_list(0) += (TSTimeStep(1) - listX(0)) * dataTimeStepSize
            End If

            listX.RemoveAt(0)
          End If
        End If
      Loop While (listX.Count > 0)
    Else
      ' When no crossing is found but the first value was above the threshold, the whole simulated
      ' span counts as a single overflow.
      If (listX.Count = 1) Then
        count_list(0) = 1
        time_list(0) = (TSTimeStep(1) - TSTimeStep(0)) * dataTimeStepSize
      End If
    End If
  End Sub

  ''' <summary>
  ''' Returns the first position whose value is strictly above limit_value, or -1 when there is
  ''' none, including for an empty series.
  ''' </summary>
  Private Function GetIndexOfFirstOverrun(ByVal ts_data As List(Of Single), ByVal limit_value As Single) As Integer
    Dim index As Integer = -1

    For i As Integer = 0 To ts_data.Count - 1
      If (ts_data(i) > limit_value) Then
        index = i
        Exit For
      End If
    Next

    Return index
  End Function

#End Region

#Region " Total Volume Evaluation "

  ''' <summary>
  ''' Integrates data_array over time with the trapezoid rule, using only steps whose end time lies
  ''' between min_selected_x and max_selected_x. V, min_y, min_x, max_y and max_x are accumulated
  ''' onto the values the caller passes in, so the caller sets their starting values. The first
  ''' sample is never compared for the minimum or maximum.
  ''' </summary>
  Friend Sub BasicStatisticsOfTimeSeries(ByVal time_array() As Double, ByVal data_array() As Double, ByVal min_selected_x As Double, ByVal max_selected_x As Double, _
                                         ByRef V As Double, ByRef min_y As Double, ByRef min_x As Double, ByRef max_y As Double, ByRef max_x As Double)
    Dim timeSpan As TimeSpan
    Dim timeStep_In_Seconds As Double
    Dim vol_tmp As Double

    timeStep_In_Seconds = 0
    For i As Integer = 1 To data_array.Count - 1
      If (min_selected_x <= time_array(i)) AndAlso (time_array(i) <= max_selected_x) Then
        ' The time values are OLE Automation dates, so converting both ends with
        ' DateTime.FromOADate gives the step length in seconds.
        timeSpan = DateTime.FromOADate(time_array(i)).Subtract(DateTime.FromOADate(time_array(i - 1)))
        timeStep_In_Seconds = timeSpan.TotalSeconds
        ' For example, values of 1.0 and 3.0 over a 60-second step add 60 * 2.0 = 120 to V.
        vol_tmp = timeStep_In_Seconds * ((data_array(i) + data_array(i - 1)) / 2)
        V = V + vol_tmp

        If (max_y < data_array(i)) Then max_y = data_array(i) : max_x = time_array(i)
        If (min_y > data_array(i)) Then min_y = data_array(i) : min_x = time_array(i)
      End If
    Next
  End Sub

#End Region

#Region " Sewer System Analyses Evaluation utilities "

  ''' <summary>
  ''' Rebuilds ListOfMPS with one structMPS for each k_usek feature, in table order, so that list
  ''' position i matches feature i in MPSResultEvaluation_Pipe. When regions is False, every entry
  ''' gets the region name "ALL".
  ''' </summary>
  Friend Sub CreateListOfMPS(ByVal regions As Boolean, ByVal region_attribute As String)
    unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_creating_structures"))

    Dim tPipe As IFeatureTable = unEdService.Table("k_usek")
    Dim fPipe As IFeature

    If (ListOfMPS IsNot Nothing) Then
      ListOfMPS.Clear()
    Else
      ListOfMPS = New List(Of structMPS)
    End If

    Dim last_index As Integer = tPipe.Features.Count - 1
    Dim progress_value As Integer = 0
    For i As Integer = 0 To last_index
      If (CInt(100 * i / (last_index + 1)) <> progress_value) Then progress_value = CInt(100 * i / (last_index + 1)) : unEdService.ProgressValue(progress_value)
      fPipe = tPipe.Features(i)
      Dim node As New structMPS
      node.Initialize()
      node.id = i
      node.pipe_name = fPipe.sellaTiaID
      node.pipe_length = GetPipeLength(fPipe)

      node.profile_height = GetPipeProfileHeight(fPipe)
      If (regions) Then
        node.region_name = GetPipeRegionName(fPipe, region_attribute)
      Else
        node.region_name = "ALL"
      End If

      ListOfMPS.Add(node)
    Next
  End Sub

  ''' <summary>
  ''' Adds any missing output columns and zeroes them for every row, so values from an earlier run
  ''' do not remain for the current evaluation type. Each helper returns True, and bRet holds only
  ''' the last call's result.
  ''' </summary>
  Friend Function MakeSureFieldsExists(ByVal et As enumEvaluationType, ByVal WeirPumpEvaluation As Boolean) As Boolean
    Dim bRet As Boolean = False

    unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_creating_table_attributes"))

    bRet = MakeSureFieldsExists_pipe(et)
    bRet = MakeSureFieldsExists_orifice(et)

    ' Node columns are prepared for every type except BaseFlow, MPS_LTS and MPS_TimePeriod, which
    ' are the types whose evaluation skips the node pass.
    If (et = enumEvaluationType.StandardExtremEvent) OrElse (et = enumEvaluationType.MPS_Q) OrElse (et = enumEvaluationType.MPS_H) OrElse _
       (et = enumEvaluationType.MPS_V) OrElse (et = enumEvaluationType.MPS_QH) OrElse (et = enumEvaluationType.MPS_QHV) Then
      bRet = MakeSureFieldsExists_node(et)
    End If

    If (WeirPumpEvaluation) Then

      bRet = MakeSureFieldsExists_pump(et)
      bRet = MakeSureFieldsExists_weir(et)
    End If

    Return bRet
  End Function

  ''' <summary>
  ''' The column conditions match the outputs each evaluation type writes. BaseFlow and
  ''' StandardExtremEvent get the minimum and average columns and the peak columns; each MPS type
  ''' gets its own peak and count columns. The reset loop below repeats the same conditions, so
  ''' every column it clears has been added.
  ''' </summary>
  Private Function MakeSureFieldsExists_pipe(ByVal et As enumEvaluationType) As Boolean
    unEdService.ProgressValue(0)
    Dim tPipe As DataTable = unEdService.Table("k_usek").DataTable

    If (et = enumEvaluationType.BaseFlow) OrElse (et = enumEvaluationType.StandardExtremEvent) Then
      If (Not tPipe.Columns.Contains("qspl")) Then tPipe.Columns.Add(GetNewColumn(Of Double)("qspl", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_q_sewage"), 0))
      If (Not tPipe.Columns.Contains("qsplmin")) Then tPipe.Columns.Add(GetNewColumn(Of Double)("qsplmin", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_q_sewage_min"), 0))
      If (Not tPipe.Columns.Contains("q24")) Then tPipe.Columns.Add(GetNewColumn(Of Double)("q24", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_q_24"), 0))

      If (Not tPipe.Columns.Contains("vspl")) Then tPipe.Columns.Add(GetNewColumn(Of Double)("vspl", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_v_sewage"), 0))
      If (Not tPipe.Columns.Contains("vsplmin")) Then tPipe.Columns.Add(GetNewColumn(Of Double)("vsplmin", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_v_sewage_min"), 0))
    End If
    If (et = enumEvaluationType.BaseFlow) OrElse (et = enumEvaluationType.StandardExtremEvent) OrElse (et = enumEvaluationType.MPS_Q) OrElse (et = enumEvaluationType.MPS_QH) OrElse (et = enumEvaluationType.MPS_QHV) OrElse (et = enumEvaluationType.MPS_LTS) Then
      If (Not tPipe.Columns.Contains("qmax")) Then tPipe.Columns.Add(GetNewColumn(Of Double)("qmax", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_q_max"), 0))
    End If
    If (et = enumEvaluationType.BaseFlow) OrElse (et = enumEvaluationType.StandardExtremEvent) OrElse (et = enumEvaluationType.MPS_H) OrElse (et = enumEvaluationType.MPS_QH) OrElse (et = enumEvaluationType.MPS_QHV) OrElse (et = enumEvaluationType.MPS_LTS) Then
      If (Not tPipe.Columns.Contains("hmax_h")) Then tPipe.Columns.Add(GetNewColumn(Of Double)("hmax_h", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_h_max_upstr"), 0))
      If (Not tPipe.Columns.Contains("hmax_d")) Then tPipe.Columns.Add(GetNewColumn(Of Double)("hmax_d", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_h_max_dwnstr"), 0))
    End If
    If (et = enumEvaluationType.BaseFlow) OrElse (et = enumEvaluationType.StandardExtremEvent) OrElse (et = enumEvaluationType.MPS_V) OrElse (et = enumEvaluationType.MPS_QHV) OrElse (et = enumEvaluationType.MPS_LTS) Then
      If (Not tPipe.Columns.Contains("vmax")) Then tPipe.Columns.Add(GetNewColumn(Of Double)("vmax", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_v_max"), 0))
    End If

    Select Case et
      Case enumEvaluationType.MPS_Q, enumEvaluationType.MPS_QH, enumEvaluationType.MPS_QHV, enumEvaluationType.MPS_LTS
        If (Not tPipe.Columns.Contains("mps_q")) Then tPipe.Columns.Add(GetNewColumn(Of Integer)("mps_q", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_mps_q"), 0))
    End Select

    Select Case et
      Case enumEvaluationType.MPS_H, enumEvaluationType.MPS_QH, enumEvaluationType.MPS_QHV, enumEvaluationType.MPS_LTS
        If (Not tPipe.Columns.Contains("mps_h")) Then tPipe.Columns.Add(GetNewColumn(Of Integer)("mps_h", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_mps_h"), 0))
    End Select

    Select Case et
      Case enumEvaluationType.MPS_V, enumEvaluationType.MPS_QHV, enumEvaluationType.MPS_LTS
        If (Not tPipe.Columns.Contains("mps_v")) Then tPipe.Columns.Add(GetNewColumn(Of Integer)("mps_v", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_mps_v"), 0))
    End Select

    If (et = enumEvaluationType.MPS_QH) OrElse (et = enumEvaluationType.MPS_QHV) OrElse (et = enumEvaluationType.MPS_LTS) Then
      If (Not tPipe.Columns.Contains("mps_qh")) Then tPipe.Columns.Add(GetNewColumn(Of Integer)("mps_qh", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_mps_type"), 0))
    End If

    ' Every matching row is zeroed, including pipes with no series, so such pipes show 0 rather
    ' than an earlier result.
    Dim last_index As Integer = tPipe.Rows.Count - 1
    Dim progress_value As Integer = 0
    Dim row As DataRow
    For i As Integer = 0 To last_index
      row = tPipe.Rows(i)
      If (CInt(100 * i / (last_index + 1)) <> progress_value) Then progress_value = CInt(100 * i / (last_index + 1)) : unEdService.ProgressValue(progress_value)

      If (et = enumEvaluationType.BaseFlow) OrElse (et = enumEvaluationType.StandardExtremEvent) Then
        row("qspl") = 0
        row("qsplmin") = 0
        row("q24") = 0

        row("vspl") = 0
        row("vsplmin") = 0
      End If
      If (et = enumEvaluationType.BaseFlow) OrElse (et = enumEvaluationType.StandardExtremEvent) OrElse (et = enumEvaluationType.MPS_Q) OrElse (et = enumEvaluationType.MPS_QH) OrElse (et = enumEvaluationType.MPS_QHV) OrElse (et = enumEvaluationType.MPS_LTS) Then
        row("qmax") = 0
      End If
      If (et = enumEvaluationType.BaseFlow) OrElse (et = enumEvaluationType.StandardExtremEvent) OrElse (et = enumEvaluationType.MPS_H) OrElse (et = enumEvaluationType.MPS_QH) OrElse (et = enumEvaluationType.MPS_QHV) OrElse (et = enumEvaluationType.MPS_LTS) Then
        row("hmax_h") = 0
        row("hmax_d") = 0
      End If
      If (et = enumEvaluationType.BaseFlow) OrElse (et = enumEvaluationType.StandardExtremEvent) OrElse (et = enumEvaluationType.MPS_V) OrElse (et = enumEvaluationType.MPS_QHV) OrElse (et = enumEvaluationType.MPS_LTS) Then
        row("vmax") = 0
      End If

      Select Case et
        Case enumEvaluationType.MPS_Q, enumEvaluationType.MPS_QH, enumEvaluationType.MPS_QHV, enumEvaluationType.MPS_LTS
          row("mps_q") = 0
      End Select

      Select Case et
        Case enumEvaluationType.MPS_H, enumEvaluationType.MPS_QH, enumEvaluationType.MPS_QHV, enumEvaluationType.MPS_LTS
          row("mps_h") = 0
      End Select

      Select Case et
        Case enumEvaluationType.MPS_V, enumEvaluationType.MPS_QHV, enumEvaluationType.MPS_LTS
          row("mps_v") = 0
      End Select

      If (et = enumEvaluationType.MPS_QH) OrElse (et = enumEvaluationType.MPS_QHV) OrElse (et = enumEvaluationType.MPS_LTS) Then
        row("mps_qh") = 0
      End If
    Next

    Return True
  End Function

  ''' <summary>
  ''' Adds the hmax column if it is missing and zeroes it for every k_uzel row. The column caption
  ''' is a fixed literal rather than a language text.
  ''' </summary>
  Private Function MakeSureFieldsExists_node(ByVal et As enumEvaluationType) As Boolean
    Dim tNode As DataTable = unEdService.Table("k_uzel").DataTable

    If (Not tNode.Columns.Contains("hmax")) Then tNode.Columns.Add(GetNewColumn(Of Double)("hmax", "Hmax [m n.m.]", 0))

    Dim last_index As Integer = tNode.Rows.Count - 1
    Dim progress_value As Integer = 0
    For i As Integer = 0 To last_index
      Dim row As DataRow = tNode.Rows(i)
      If (CInt(100 * i / (last_index + 1)) <> progress_value) Then progress_value = CInt(100 * i / (last_index + 1)) : unEdService.ProgressValue(progress_value)

      row("hmax") = 0
    Next

    Return True
  End Function


  ''' <summary>
  ''' Adds and zeroes every pump result column at once, since the pump-weir, emergency-overflow and
  ''' volume passes all run together.
  ''' </summary>
  Private Function MakeSureFieldsExists_pump(ByVal et As enumEvaluationType) As Boolean
    Dim tPump As DataTable = unEdService.Table("k_cerpadlo").DataTable

    If (Not tPump.Columns.Contains("qmax")) Then tPump.Columns.Add(GetNewColumn(Of Double)("qmax", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_q_max"), 0))
    If (Not tPump.Columns.Contains("vcelk")) Then tPump.Columns.Add(GetNewColumn(Of Double)("vcelk", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_vol_tot"), 0))
    If (Not tPump.Columns.Contains("n_vcelk")) Then tPump.Columns.Add(GetNewColumn(Of Double)("n_vcelk", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_vol_inflow"), 0))
    If (Not tPump.Columns.Contains("p_qmax")) Then tPump.Columns.Add(GetNewColumn(Of Double)("p_qmax", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_q_max_overflow"), 0))
    If (Not tPump.Columns.Contains("p_vcelk")) Then tPump.Columns.Add(GetNewColumn(Of Double)("p_vcelk", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_vol_overflow"), 0))
    If (Not tPump.Columns.Contains("p_pocet")) Then tPump.Columns.Add(GetNewColumn(Of Double)("p_pocet", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_no_overflows"), 0))
    If (Not tPump.Columns.Contains("p_cas")) Then tPump.Columns.Add(GetNewColumn(Of Double)("p_cas", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_t_overflow"), 0))

    Dim last_index As Integer = tPump.Rows.Count - 1
    Dim progress_value As Integer = 0
    For i As Integer = 0 To last_index
      Dim row As DataRow = tPump.Rows(i)
      If (CInt(100 * i / (last_index + 1)) <> progress_value) Then progress_value = CInt(100 * i / (last_index + 1)) : unEdService.ProgressValue(progress_value)

      row("qmax") = 0
      row("vcelk") = 0
      row("n_vcelk") = 0
      row("p_qmax") = 0
      row("p_vcelk") = 0
      row("p_pocet") = 0
      row("p_cas") = 0
    Next

    Return True
  End Function

  ''' <summary>
  ''' Adds and zeroes every weir result column. Here p_pocet is an Integer column, while the pump
  ''' table stores it as Double.
  ''' </summary>
  Private Function MakeSureFieldsExists_weir(ByVal et As enumEvaluationType) As Boolean
    Dim tWeir As DataTable = unEdService.Table("k_preliv").DataTable

    If (Not tWeir.Columns.Contains("qmax")) Then tWeir.Columns.Add(GetNewColumn(Of Double)("qmax", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_q_max"), 0))
    If (Not tWeir.Columns.Contains("vcelk")) Then tWeir.Columns.Add(GetNewColumn(Of Double)("vcelk", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_vol_tot"), 0))
    If (Not tWeir.Columns.Contains("n_vcelk")) Then tWeir.Columns.Add(GetNewColumn(Of Double)("n_vcelk", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_vol_inflow"), 0))
    If (Not tWeir.Columns.Contains("qpokr")) Then tWeir.Columns.Add(GetNewColumn(Of Double)("qpokr", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_q_wwtp"), 0))
    If (Not tWeir.Columns.Contains("qspl")) Then tWeir.Columns.Add(GetNewColumn(Of Double)("qspl", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_q_sewage"), 0))
    If (Not tWeir.Columns.Contains("mred")) Then tWeir.Columns.Add(GetNewColumn(Of Double)("mred", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_dilution_rate"), 0))
    If (Not tWeir.Columns.Contains("p_pocet")) Then tWeir.Columns.Add(GetNewColumn(Of Integer)("p_pocet", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_no_overflows"), 0))
    If (Not tWeir.Columns.Contains("p_cas")) Then tWeir.Columns.Add(GetNewColumn(Of Double)("p_cas", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_t_overflow"), 0))

    Dim last_index As Integer = tWeir.Rows.Count - 1
    Dim progress_value As Integer = 0
    For i As Integer = 0 To last_index
      Dim row As DataRow = tWeir.Rows(i)
      If (CInt(100 * i / (last_index + 1)) <> progress_value) Then progress_value = CInt(100 * i / (last_index + 1)) : unEdService.ProgressValue(progress_value)

      row("qmax") = 0
      row("vcelk") = 0
      row("n_vcelk") = 0
      row("qpokr") = 0
      row("qspl") = 0
      row("mred") = 0
      row("p_pocet") = 0
      row("p_cas") = 0
    Next

    Return True
  End Function

  ''' <summary>
  ''' All orifice columns are added for every type. Rows are zeroed only for BaseFlow (the qspl,
  ''' qsplmin and q24 group) and for StandardExtremEvent (qmax and vcelk), which are the only types
  ''' whose evaluation runs the orifice pass.
  ''' </summary>
  Private Function MakeSureFieldsExists_orifice(ByVal et As enumEvaluationType) As Boolean
    unEdService.ProgressValue(0)
    Dim tOrifice As DataTable = unEdService.Table("k_otvor").DataTable

    If (Not tOrifice.Columns.Contains("qspl")) Then tOrifice.Columns.Add(GetNewColumn(Of Double)("qspl", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_q_sewage"), 0))
    If (Not tOrifice.Columns.Contains("qsplmin")) Then tOrifice.Columns.Add(GetNewColumn(Of Double)("qsplmin", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_q_sewage_min"), 0))
    If (Not tOrifice.Columns.Contains("q24")) Then tOrifice.Columns.Add(GetNewColumn(Of Double)("q24", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_q_24"), 0))
    If (Not tOrifice.Columns.Contains("qmax")) Then tOrifice.Columns.Add(GetNewColumn(Of Double)("qmax", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_q_max"), 0))
    If (Not tOrifice.Columns.Contains("vcelk")) Then tOrifice.Columns.Add(GetNewColumn(Of Double)("vcelk", unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.name_vol_tot"), 0))

    Dim last_index As Integer = tOrifice.Rows.Count - 1
    Dim progress_value As Integer = 0
    Dim row As DataRow
    For i As Integer = 0 To last_index
      row = tOrifice.Rows(i)
      If (CInt(100 * i / (last_index + 1)) <> progress_value) Then progress_value = CInt(100 * i / (last_index + 1)) : unEdService.ProgressValue(progress_value)

      Select Case et
        Case enumEvaluationType.BaseFlow
          row("qspl") = 0
          row("qsplmin") = 0
          row("q24") = 0
        Case enumEvaluationType.StandardExtremEvent
          row("qmax") = 0
          row("vcelk") = 0
      End Select
    Next

    Return True
  End Function

#End Region

End Module
