' Loads a binary .M1Dres result file that sits next to a given result file, and first runs an
' external converter to create it when it is absent. OpenMouseMike1DResultFile reads the file in a
' fixed order that must match its layout: a header of four Int32 values, then the time steps, then
' node, reach and catchment records, all from one BinaryReader. The read routines fill the shared
' TSTimeResult list and the TSDataResult dictionary, which is keyed by structure type and name,
' and report progress through unEdService. Weir, pump and orifice names may be shortened to match
' feature-table IDs before they become dictionary keys.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Reflection
Imports sellaTia.TypeLib

Module sellaTiaBoboMike1D

  ''' <summary>
  ''' Byte codes stored after each reach ID in the file; the value decides how many series follow
  ''' and which structure type the key gets.
  ''' </summary>
  Private Enum enumReachType
    rt_Unknown = 0
    rt_Reach = 1
    rt_Weir = 2
    rt_Pump = 3
    rt_Orifice = 4
  End Enum

  ''' <summary>
  ''' Returns True only when at least one location was loaded into TSDataResult. Returns False when
  ''' the .M1Dres file is still missing after conversion or holds no records; read errors and
  ''' duplicate IDs propagate as exceptions.
  ''' </summary>
  Friend Function OpenMouseMike1DResultFile(ByVal strRes1DFileName As String) As Boolean
    OpenMouseMike1DResultFile = False

    Dim fiRes1DFileName As FileInfo
    Dim strAppPath As String
    Dim strM1DresFilename As String
    fiRes1DFileName = My.Computer.FileSystem.GetFileInfo(strRes1DFileName)
    ' The binary file has the directory and base name of the input, so run.res1d gives run.M1Dres
    ' in the same folder.
    strM1DresFilename = My.Computer.FileSystem.CombinePath(fiRes1DFileName.DirectoryName, fiRes1DFileName.Name.Substring(0, fiRes1DFileName.Name.Length - fiRes1DFileName.Extension.Length) & ".M1Dres")

    ' Conversion runs only when the binary file does not exist yet, so an existing .M1Dres is
    ' reused without any timestamp check.
    If Not My.Computer.FileSystem.FileExists(strM1DresFilename) Then
      unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_converting_file"))
      unEdService.ProgressValue(0)

      ' The converter is expected in a mike.sdk subfolder beside the executing assembly.
      strAppPath = Assembly.GetExecutingAssembly().Location
      fiRes1DFileName = My.Computer.FileSystem.GetFileInfo(strAppPath)
      strAppPath = My.Computer.FileSystem.CombinePath(fiRes1DFileName.DirectoryName, "mike.sdk\sellaTia.M1D.exe")
      Dim procMDTE As New Process
      With procMDTE
        .StartInfo.FileName = strAppPath
        ' The path is quoted so that a name containing spaces is passed as one argument.
        .StartInfo.Arguments = """" & strRes1DFileName & """"
        fiRes1DFileName = My.Computer.FileSystem.GetFileInfo(strRes1DFileName)
        .StartInfo.WorkingDirectory = fiRes1DFileName.DirectoryName
        .Start()
        ' Blocks until the converter exits so the existence check below can see its output; the
        ' exit code is not read, and success is judged only by whether the file appears.
        .WaitForExit()
      End With
    End If

    If Not My.Computer.FileSystem.FileExists(strM1DresFilename) Then
      Exit Function
    End If

    Dim brs_M1Dres As BinaryReader
    Dim count_nodes As Integer
    Dim count_reaches As Integer
    Dim count_catchments As Integer

    ' FileMode.Open throws if the file is gone by now; the Finally block disposes the reader on
    ' every path.
    brs_M1Dres = New BinaryReader(New FileStream(strM1DresFilename, FileMode.Open))
    Try
        If Not brs_M1Dres Is Nothing Then
          unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_loading_result_file"))
          unEdService.ProgressValue(0)

          ' The first Int32 is skipped; the next three counts size the node, reach and catchment
          ' sections read below.
          brs_M1Dres.ReadInt32() 'start_of_block - 1. radek
          count_nodes = brs_M1Dres.ReadInt32()
          count_reaches = brs_M1Dres.ReadInt32()
          count_catchments = brs_M1Dres.ReadInt32()

          ' Must run before the section readers because the time block comes directly after the
          ' header in the stream.
          ReadTimeSequence(brs_M1Dres)

          If TSDataResult Is Nothing Then TSDataResult = New Dictionary(Of structTSLocation, clsResultTSData)
          ' Clearing drops the results of any earlier load, so each call leaves only this file's
          ' locations.
          TSDataResult.Clear()
          ' Reaches are read whenever the file has at least one reach.
          If count_nodes > 0 Then
            ReadNodeResults(count_nodes, brs_M1Dres)
          End If
          If count_reaches > 0 Then
            ReadReachResults(count_reaches, brs_M1Dres)
          End If
          If count_catchments > 0 Then
            ReadCatchmentResults(count_catchments, brs_M1Dres)
          End If
          brs_M1Dres.Close()

          If TSDataResult.Count > 0 Then OpenMouseMike1DResultFile = True

        End If 'if brs_M1Dres <> nil

    Finally
    If brs_M1Dres IsNot Nothing Then brs_M1Dres.Dispose()
    End Try
  End Function

  ''' <summary>
  ''' Reads an Int32 count, then that many Double time values, into TSTimeResult and replaces its
  ''' previous content; a count of zero or less reads nothing more.
  ''' </summary>
  Private Sub ReadTimeSequence(ByVal brs_M1Dres As BinaryReader)
    If TSTimeResult Is Nothing Then TSTimeResult = New List(Of Double)
    TSTimeResult.Clear()

    Dim count_of_times As Integer
    count_of_times = brs_M1Dres.ReadInt32()
    Dim prev_Percent As Integer = 0
    Dim act_Percent As Integer
    Dim act_time As Double = 0

    count_of_times -= 1 'posunu index na (číslo posl prvku) - 1
    unEdService.ProgressValue(0)
    For i As Integer = 0 To count_of_times
      ' Progress is sent only when the rounded percentage changes. CInt rounds half to even, so
      ' with 200 times i=1 gives 0.5 -> 0 and i=3 gives 1.5 -> 2.
      act_Percent = CInt((100 * i) / (count_of_times + 1))
      If act_Percent <> prev_Percent Then
        prev_Percent = act_Percent
        unEdService.ProgressValue(prev_Percent)
      End If
      act_time = brs_M1Dres.ReadDouble()
      TSTimeResult.Add(act_time)
    Next
  End Sub

  ''' <summary>
  ''' Each node record is a length-prefixed string ID (BinaryReader.ReadString) followed by one
  ''' water-level series. A repeated ID makes Dictionary.Add throw.
  ''' </summary>
  Private Sub ReadNodeResults(ByVal count_nodes As Integer, _
                              ByVal brs_M1Dres As BinaryReader)

    count_nodes -= 1 'posunu index na (číslo posl prvku) - 1
    Dim prev_Percent As Integer = 0
    Dim act_Percent As Integer
    Dim act_Node_ID As String = String.Empty
    unEdService.ProgressValue(0)
    For i As Integer = 0 To count_nodes
      act_Percent = CInt((100 * i) / (count_nodes + 1))
      If act_Percent <> prev_Percent Then
        prev_Percent = act_Percent
        unEdService.ProgressValue(prev_Percent)
      End If
      act_Node_ID = brs_M1Dres.ReadString()
      Dim key_ts_location As New structTSLocation(enumStructType.Node, act_Node_ID)
      Dim data_ts_location As New clsResultTSData

      ' TSType and TSData are filled in step, so index k of one describes index k of the other; an
      ' empty list is added when the series has no values to keep them aligned.
      data_ts_location.TSType.Add(enumTSType.MOUSE_NodeWaterLevel)
      Dim arr_ts_data() As Single = ReadTSData(brs_M1Dres)
      If arr_ts_data IsNot Nothing Then
        data_ts_location.TSData.Add(arr_ts_data.ToList)
      Else
        data_ts_location.TSData.Add(New List(Of Single))
      End If

      TSDataResult.Add(key_ts_location, data_ts_location)
    Next

  End Sub

  ''' <summary>
  ''' Each reach record is a string ID, a type byte, and then a number of series that depends on the
  ''' type: four for ordinary reaches, and one discharge series for weirs, pumps and orifices. Any
  ''' other type byte reads no series and stores an entry with empty lists.
  ''' </summary>
  Private Sub ReadReachResults(ByVal count_reaches As Integer, _
                              ByVal brs_M1Dres As BinaryReader)

    count_reaches -= 1 'odecte index na (číslo posl prvku) - 1
    Dim prev_Percent As Integer = 0
    Dim act_Percent As Integer
    Dim act_Reach_type As enumReachType = enumReachType.rt_Reach
    Dim act_Reach_ID As String = String.Empty
    unEdService.ProgressValue(0)
    For i As Integer = 0 To count_reaches
      act_Percent = CInt((100 * i) / (count_reaches + 1))
      If act_Percent <> prev_Percent Then
        prev_Percent = act_Percent
        unEdService.ProgressValue(prev_Percent)
      End If
      act_Reach_ID = brs_M1Dres.ReadString()
      ' The type byte is cast straight to the enum, so codes outside 1 to 4 match none of the
      ' branches below.
      act_Reach_type = CType(brs_M1Dres.ReadByte(), enumReachType)
      Dim key_ts_location As New structTSLocation(GetStructTypeFromReachType(act_Reach_type), act_Reach_ID)
      Dim data_ts_location As New clsResultTSData

      ' The four series must be read in this order (upstream level, discharge, velocity,
      ' downstream level) because they follow each other in the stream.
      If act_Reach_type = enumReachType.rt_Reach Then
        data_ts_location.TSType.Add(enumTSType.MOUSE_LinkUpstrWaterLevel)
        Dim arr_ts_data() As Single = ReadTSData(brs_M1Dres)
        If arr_ts_data IsNot Nothing Then
          data_ts_location.TSData.Add(arr_ts_data.ToList)
        Else
          data_ts_location.TSData.Add(New List(Of Single))
        End If

        data_ts_location.TSType.Add(enumTSType.MOUSE_LinkDischarge)
        arr_ts_data = ReadTSData(brs_M1Dres)
        If arr_ts_data IsNot Nothing Then
          data_ts_location.TSData.Add(arr_ts_data.ToList)
        Else
          data_ts_location.TSData.Add(New List(Of Single))
        End If

        data_ts_location.TSType.Add(enumTSType.MOUSE_LinkVelocity)
        arr_ts_data = ReadTSData(brs_M1Dres)
        If arr_ts_data IsNot Nothing Then
          data_ts_location.TSData.Add(arr_ts_data.ToList)
        Else
          data_ts_location.TSData.Add(New List(Of Single))
        End If

        data_ts_location.TSType.Add(enumTSType.MOUSE_LinkDwnstrWaterLevel)
        arr_ts_data = ReadTSData(brs_M1Dres)
        If arr_ts_data IsNot Nothing Then
          data_ts_location.TSData.Add(arr_ts_data.ToList)
        Else
          data_ts_location.TSData.Add(New List(Of Single))
        End If

      ElseIf act_Reach_type = enumReachType.rt_Weir Then
        data_ts_location.TSType.Add(enumTSType.MOUSE_LinkDischarge)
        Dim arr_ts_data() As Single = ReadTSData(brs_M1Dres)
        If arr_ts_data IsNot Nothing Then
          data_ts_location.TSData.Add(arr_ts_data.ToList)
        Else
          data_ts_location.TSData.Add(New List(Of Single))
        End If

        ' Called before the key is added below; because the key is passed ByRef, the shortened
        ' name is the one stored in the dictionary.
        UpdateStructureNameByDataset(key_ts_location)

      ElseIf act_Reach_type = enumReachType.rt_Pump Then
        data_ts_location.TSType.Add(enumTSType.MOUSE_LinkDischarge)
        Dim arr_ts_data() As Single = ReadTSData(brs_M1Dres)
        If arr_ts_data IsNot Nothing Then
          data_ts_location.TSData.Add(arr_ts_data.ToList)
        Else
          data_ts_location.TSData.Add(New List(Of Single))
        End If

        UpdateStructureNameByDataset(key_ts_location)

      ElseIf act_Reach_type = enumReachType.rt_Orifice Then
        data_ts_location.TSType.Add(enumTSType.MOUSE_LinkDischarge)
        Dim arr_ts_data() As Single = ReadTSData(brs_M1Dres)
        If arr_ts_data IsNot Nothing Then
          data_ts_location.TSData.Add(arr_ts_data.ToList)
        Else
          data_ts_location.TSData.Add(New List(Of Single))
        End If

        UpdateStructureNameByDataset(key_ts_location)

      End If

      TSDataResult.Add(key_ts_location, data_ts_location)
    Next

  End Sub

  ''' <summary>
  ''' Each catchment record is a string ID followed by one total-runoff series.
  ''' </summary>
  Private Sub ReadCatchmentResults(ByVal count_catchments As Integer, _
                              ByVal brs_M1Dres As BinaryReader)

    count_catchments -= 1 'odecte index na (číslo posl prvku) - 1
    Dim prev_Percent As Integer = 0
    Dim act_Percent As Integer
    Dim act_Catchment_ID As String = String.Empty
    unEdService.ProgressValue(0)
    For i As Integer = 0 To count_catchments
      act_Percent = CInt((100 * i) / (count_catchments + 1))
      If act_Percent <> prev_Percent Then
        prev_Percent = act_Percent
        unEdService.ProgressValue(prev_Percent)
      End If
      act_Catchment_ID = brs_M1Dres.ReadString()
      Dim key_ts_location As New structTSLocation(enumStructType.Catchment, act_Catchment_ID)
      Dim data_ts_location As New clsResultTSData

      data_ts_location.TSType.Add(enumTSType.MOUSE_CatchmentTotalRunoff)
      Dim arr_ts_data() As Single = ReadTSData(brs_M1Dres)
      If arr_ts_data IsNot Nothing Then
        data_ts_location.TSData.Add(arr_ts_data.ToList)
      Else
        data_ts_location.TSData.Add(New List(Of Single))
      End If

      TSDataResult.Add(key_ts_location, data_ts_location)
    Next

  End Sub

  ''' <summary>
  ''' Appends the values read from the stream to the given list; a count of zero or less appends
  ''' nothing and leaves the list unchanged.
  ''' </summary>
  Private Sub ReadTSData(ByRef ts_data As List(Of Single), ByVal brs_M1Dres As BinaryReader)

    Dim count_of_times As Integer
    count_of_times = brs_M1Dres.ReadInt32()
    If count_of_times > 0 Then
      Dim act_value As Single
      count_of_times -= 1
      For i As Integer = 0 To count_of_times
        act_value = brs_M1Dres.ReadSingle()
        ts_data.Add(act_value)
      Next
    End If 'počet hodnot > 0

  End Sub

  ''' <summary>
  ''' Reads an Int32 count and then that many Single values. A count of zero or less returns
  ''' Nothing, which callers turn into an empty list; a count of 3 reads 12 bytes into a
  ''' three-element array.
  ''' </summary>
  Private Function ReadTSData(ByVal brs_M1Dres As BinaryReader) As Single()

    Dim count_of_times As Integer
    count_of_times = brs_M1Dres.ReadInt32()
    If count_of_times > 0 Then
      Dim act_value As Single
      Dim arr_values() As Single
      count_of_times -= 1
      ' ReDim takes the upper bound, so count-1 gives an array of exactly count elements.
      ReDim arr_values(count_of_times)
      For i As Integer = 0 To count_of_times
        act_value = brs_M1Dres.ReadSingle()
        arr_values(i) = act_value
      Next
      Return arr_values
    End If

    Return Nothing

  End Function

  ''' <summary>
  ''' Unknown or unlisted codes fall through to the Link default, the same as ordinary reaches.
  ''' </summary>
  Private Function GetStructTypeFromReachType(ByVal rt As enumReachType) As enumStructType
    Dim Struct_type As enumStructType = enumStructType.Link

    Select Case rt
      Case enumReachType.rt_Reach
        'pro reach vracim vetev
        Struct_type = enumStructType.Link
      Case enumReachType.rt_Weir
        Struct_type = enumStructType.Weir
      Case enumReachType.rt_Pump
        Struct_type = enumStructType.Pump
      Case enumReachType.rt_Orifice
        Struct_type = enumStructType.Orifice
      Case Else

    End Select

    Return Struct_type
  End Function

  Private Sub UpdateStructureNameByDataset(ByRef key_ts_location As structTSLocation)
    'dataset name has max number of chars for structure
    'so the name can be shorter then in res1d result !!
    Dim ift As IFeatureTable = Nothing
    ' Only weir, pump and orifice keys have a feature table; other types leave the name untouched.
    Select Case key_ts_location.StructType
      Case enumStructType.Weir
        ift = unEdService.Table("k_preliv")
      Case enumStructType.Pump
        ift = unEdService.Table("k_cerpadlo")
      Case enumStructType.Orifice
        ift = unEdService.Table("k_otvor")
      Case Else
    End Select
    If ift IsNot Nothing Then
      ' Single quotes are doubled so the ID stays a single literal inside the filter expression.
      Dim ifList As List(Of IFeature) = ift.SelectFeatures(String.Format("UNEDID='{0}'", key_ts_location.StructName.Replace("'", "''")))
      If ifList Is Nothing OrElse ifList.Count = 0 Then
        ' With no exact match, the text after the last underscore is dropped and the lookup is
        ' retried, so W12_3 becomes W12. The name changes only if exactly one feature matches that
        ' prefix, and an ID without an underscore is kept.
        Dim IsLastUnderscoreIndex As Integer = key_ts_location.StructName.LastIndexOf("_")
        If IsLastUnderscoreIndex > -1 Then
          ifList = ift.SelectFeatures(String.Format("UNEDID='{0}'", key_ts_location.StructName.Substring(0, IsLastUnderscoreIndex).Replace("'", "''")))
          If ifList IsNot Nothing AndAlso ifList.Count = 1 Then
            key_ts_location.StructName = key_ts_location.StructName.Substring(0, IsLastUnderscoreIndex)
          End If
        End If
      End If
    End If
  End Sub

End Module
