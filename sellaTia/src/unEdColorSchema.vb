' Builds lists of IColor values used as color ramps, either by linear interpolation between two
' colors or by stretching a named, predefined schema. LoadListOfColorSchemas has to run first: it
' reads the XML file beside the executable into the shared unEdDeclare.ListOfColorSchemas, turning
' each color_schema element into a structColorSchema and each item into a clsColor. The name-based
' GetColorSchema looks a schema up in that list and passes it to FillColorSchema. FillColorSchema
' copies predefined colors and, when more ranges are asked for than exist, fills the gaps through
' FillStandardColorSchema. Each method logs exceptions through GlobalWriteError instead of
' rethrowing.
Imports System.Xml
Imports sellaTia.Style

Module unEdColorSchema

  Public Sub LoadListOfColorSchemas()
    Dim root As XmlNode
    Dim element As XmlNode
    Dim listItems As XmlNodeList
    Dim element_color_schema As unEdDeclare.structColorSchema
    Dim i As Integer

    ' The list is replaced before any file access, so a missing file, a wrong root element or an
    ' exception leaves an empty list rather than Nothing or schemas from an earlier load.
    unEdDeclare.ListOfColorSchemas = New List(Of unEdDeclare.structColorSchema)

    Try

      Dim pathSchemaDefinitionFile As String

      ' The schema file is looked for only in the application's own directory; if it is absent the
      ' method returns with the empty list and no message.
      pathSchemaDefinitionFile = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "unEdColorSchemas.xml")

      If My.Computer.FileSystem.FileExists(pathSchemaDefinitionFile) Then

        'Load color schemas XML file
        Dim document As XmlDocument = New XmlDocument()
        document.Load(pathSchemaDefinitionFile)

        root = document.DocumentElement

        ' The root must be named exactly uned_color_schemas (String.Equals compares ordinally, so
        ' case matters); otherwise a localized error naming the file is shown and no schemas are
        ' loaded.
        If String.Equals(root.Name, "uned_color_schemas") = False Then

          MessageBox.Show(String.Format(UpdateLanguageOfItem("message.file_not_uned_color_schemas"), pathSchemaDefinitionFile, ControlChars.NewLine), UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
          Exit Sub

        End If

        ' Only direct color_schema children are read, in document order, which is the order Find
        ' searches in GetColorSchema, so with duplicate names the first schema wins.
        listItems = root.SelectNodes("color_schema")

        If listItems.Count > 0 Then
          For i = 0 To listItems.Count - 1

            element = listItems.Item(i)
            element_color_schema = LoadElementColorSchema(element)
            ListOfColorSchemas.Add(element_color_schema)

          Next i
        End If

      End If

    Catch ex As Exception

      ' An exception here keeps the schemas already appended before the failure.
      GlobalWriteError("unEdColorSchema:LoadListOfColorSchemas", ex, "", "unEd")

    End Try

  End Sub

  ''' <summary>
  ''' Turns one color_schema element into a structure holding its name attribute and its item colors
  ''' in document order.
  ''' </summary>
  Private Function LoadElementColorSchema(ByVal root As XmlNode) As unEdDeclare.structColorSchema
    Dim schema As unEdDeclare.structColorSchema
    Dim element As XmlNode
    Dim element_color As Style.clsColor
    Dim items As XmlNodeList
    Dim i As Integer

    ' Both fields start as Nothing so a failure returns a structure the lookup treats as empty; a
    ' missing name attribute makes the indexer return Nothing, .Value throws, and the result has
    ' no name and no colors.
    schema.name = Nothing
    schema.color_schema = Nothing

    Try

      schema.name = root.Attributes("name").Value

      If root.HasChildNodes Then
        items = root.SelectNodes("item")

        ' color_schema stays Nothing when there are no item children, which GetColorSchema treats
        ' the same as an unknown name.
        If items.Count > 0 Then

          schema.color_schema = New List(Of TypeLib.IColor)

          For i = 0 To items.Count - 1

            element = items.Item(i)
            element_color = LoadElementColorItem(element)
            ' An item whose attributes fail to parse still adds a color, keeping whichever
            ' channels were set before the failure.
            schema.color_schema.Add(element_color)

          Next i

        End If

      End If

    Catch ex As Exception

      GlobalWriteError("unEdColorSchema:LoadElementColorSchema", ex, "", "unEd")

    End Try

    Return schema
  End Function

  ''' <summary>
  ''' Reads the a, r, g and b attributes in that order into a new clsColor; a missing attribute
  ''' throws, so the channels after it keep the values of a fresh clsColor. Non-numeric text is
  ''' skipped, and CInt rounds fractional text to the nearest integer.
  ''' </summary>
  Private Function LoadElementColorItem(ByVal root As XmlNode) As Style.clsColor
    Dim result As TypeLib.IColor
    Dim value As String

    result = New Style.clsColor

    Try

      If root IsNot Nothing Then
        value = root.Attributes("a").Value
        If IsNumeric(value) Then
          result.Alpha = CInt(value)
        End If

        value = root.Attributes("r").Value
        If IsNumeric(value) Then
          result.Red = CInt(value)
        End If

        value = root.Attributes("g").Value
        If IsNumeric(value) Then
          result.Green = CInt(value)
        End If

        value = root.Attributes("b").Value
        If IsNumeric(value) Then
          result.Blue = CInt(value)
        End If

      End If

    Catch ex As Exception

      GlobalWriteError("unEdColorSchema:LoadElementColorItem", ex, "", "unEd")

    End Try

    Return result
  End Function

  ''' <summary>
  ''' Always returns a list, which is empty when num_ranges is zero or less or when building the
  ''' ramp fails.
  ''' </summary>
  Public Function GetColorSchema(ByVal start_color As System.Drawing.Color, ByVal end_color As System.Drawing.Color, ByVal num_ranges As Integer) As List(Of TypeLib.IColor)
    Dim color_schema As List(Of TypeLib.IColor)

    color_schema = New List(Of TypeLib.IColor)

    'Create standard color schema
    Try

      FillStandardColorSchema(start_color, end_color, num_ranges, color_schema)

    Catch ex As Exception

      GlobalWriteError("unEdColorSchema:GetColorSchema", ex, "", "unEd")

    End Try

    Return color_schema

  End Function

  ''' <summary>
  ''' Returns Nothing, not an empty list, when the name is unknown or the schema has no colors, so
  ''' callers must check for Nothing.
  ''' </summary>
  Public Function GetColorSchema(ByVal num_ranges As Integer, ByVal color_schema_name As String) As List(Of TypeLib.IColor)
    Dim color_schema As List(Of TypeLib.IColor)
    Dim schema As unEdDeclare.structColorSchema

    color_schema = Nothing

    Try

      ' When no name matches, Find returns a default structure with both fields Nothing, and the
      ' check below catches that.
      schema = unEdDeclare.ListOfColorSchemas.Find(Function(x) x.name = color_schema_name)

      If schema.color_schema IsNot Nothing AndAlso schema.color_schema.Count > 0 Then

        color_schema = New List(Of TypeLib.IColor)

        FillColorSchema(schema.color_schema, num_ranges, color_schema)

      End If

    Catch ex As Exception

      GlobalWriteError("unEdColorSchema:GetColorSchema", ex, "", "unEd")

    End Try

    Return color_schema

  End Function

  ''' <summary>
  ''' Appends num_ranges colors with alpha 255, stepping each channel by (end - start) / num_ranges
  ''' and forcing the last entry to end_color. Example: red from 0 to 100 with 4 ranges steps by 25
  ''' and gives 0, 25, 50, 100. With 1 range only start_color is added; with 0 or fewer nothing is
  ''' added.
  ''' </summary>
  Private Sub FillStandardColorSchema(ByVal start_color As System.Drawing.Color, ByVal end_color As System.Drawing.Color, ByVal num_ranges As Integer, ByRef lstColorRamp As List(Of TypeLib.IColor))
    Dim start_red As Double, start_green As Double, start_blue As Double
    Dim end_red As Double, end_green As Double, end_blue As Double
    Dim incr_red As Double, incr_green As Double, incr_blue As Double
    Dim i As Integer
    Dim color As TypeLib.IColor

    Try

      start_red = start_color.R
      start_green = start_color.G
      start_blue = start_color.B

      end_red = end_color.R
      end_green = end_color.G
      end_blue = end_color.B

      incr_red = (end_red - start_red) / num_ranges
      incr_green = (end_green - start_green) / num_ranges
      incr_blue = (end_blue - start_blue) / num_ranges

      For i = 0 To num_ranges - 1

        ' The first entry is start_color unchanged; only later entries advance.
        If i <> 0 Then
          If i = num_ranges - 1 Then
            start_red = end_red
            start_green = end_green
            start_blue = end_blue
          Else
            start_red += incr_red
            start_green += incr_green
            start_blue += incr_blue
          End If
        End If

        color = New Style.clsColor()

        color.Alpha = 255
        ' CInt rounds the accumulated fractional channel value to the nearest integer.
        color.Red = CInt(start_red)
        color.Green = CInt(start_green)
        color.Blue = CInt(start_blue)

        lstColorRamp.Add(color)

      Next i

    Catch ex As Exception
      GlobalWriteError("unEdMath:FillStandardColorSchema", ex, "", "unEd")
    End Try
  End Sub

  ''' <summary>
  ''' Builds num_ranges colors from a predefined list. Directly taken colors go into new clsColor
  ''' objects filled by Copy, and interpolated ones come from FillStandardColorSchema.
  ''' </summary>
  Private Sub FillColorSchema(ByVal lstPredefined As List(Of TypeLib.IColor), ByVal num_ranges As Integer, ByRef lstColorRamp As List(Of TypeLib.IColor))
    Dim i As Integer
    Dim iActualIndex As Integer, iCurrIndex As Integer
    Dim incr As Integer
    Dim color As Style.clsColor, start_color As Drawing.Color, end_color As Drawing.Color
    Dim lstColorRampTemp As List(Of TypeLib.IColor)

    i = 0

    Try

      ' When the schema has enough colors, the first num_ranges are taken in order and the rest
      ' ignored; for example, 3 ranges from 5 predefined colors gives colors 0, 1 and 2. With
      ' num_ranges zero or less nothing is added.
      If num_ranges <= lstPredefined.Count Then

        For i = 0 To num_ranges - 1
          color = New Style.clsColor()
          color.Copy(lstPredefined.Item(i))
          lstColorRamp.Add(color)
        Next i

      Else

        'If difference between number of actual ranges is equal or less to difference between 
        'length of predefined ramp and current index, simply add every next color from predefined ramp
        iCurrIndex = 0
        ' Sets how many colors each interpolated gap yields. Example: 5 predefined colors and 12
        ' ranges give 11 colors after the first over 4 gaps, Ceiling(2.75) = 3, so incr = 4. Each
        ' run of 4 drops its first entry, which is the previous predefined color, and adds up to 3 colors.
        incr = 1 + CInt(Math.Ceiling((num_ranges - 1) / Math.Max(1, lstPredefined.Count - 1)))

        For iActualIndex = 0 To lstPredefined.Count - 1
          ' A predefined color is copied as is when it is the first, or when the slots still to
          ' fill are no more than the predefined colors left including this one. With a single
          ' predefined color only that color is returned.
          If iActualIndex = 0 OrElse (num_ranges - iCurrIndex) <= (lstPredefined.Count - 1) - iActualIndex + 1 Then
            color = New Style.clsColor()
            color.Copy(lstPredefined.Item(iActualIndex))
            lstColorRamp.Add(color)
            iCurrIndex += 1
          Else
            'Interpolate colors between previous and current predefined color
            start_color = lstPredefined.Item(iActualIndex - 1).GetColor()
            end_color = lstPredefined.Item(iActualIndex).GetColor()

            lstColorRampTemp = New List(Of TypeLib.IColor)
            FillStandardColorSchema(start_color, end_color, incr, lstColorRampTemp)

            'add ranges to color ramp skipping first one in ramp
            For i = 1 To lstColorRampTemp.Count - 1
              lstColorRamp.Add(lstColorRampTemp.Item(i))
              iCurrIndex += 1
              If (num_ranges - iCurrIndex) <= ((lstPredefined.Count - 1) - iActualIndex) Then
                Exit For
              End If
            Next i
          End If

          'Stop if created number of ranges in color schema is reached
          If iCurrIndex = num_ranges Then
            Exit For
          End If
        Next iActualIndex
      End If

    Catch ex As Exception
      GlobalWriteError("unEdColorSchema:FillColorSchema", ex, "", "unEd")

    End Try
  End Sub

End Module
