''' <summary>
''' Imports a text DXF file into up to four feature tables, for point, text, edge and region
''' features, and registers linetypes and block marks as styles with unEdImportMain.unEdService.
''' OpenDXFFile picks or prepares the tables, ReadFileContent splits the file into arrFile, and
''' ReadSequenceOfCodes then walks it one code and value pair at a time, leaving the pair in the
''' shared Code and strValue for whichever reader is active. HEADER, TABLES and BLOCKS fill
''' DXF_HEADER, DXF_LAYERS, DXF_LINETYPES and DXF_BLOCKS, and entity reading looks these up, so only
''' definitions read earlier in the file take effect. Each entity reader consumes pairs up to the
''' next code 0 and steps position back two lines, so the caller's next read returns that same pair.
''' InsertEntityIntoVertexesAndStyle turns each record into vertices and a style, and
''' InsertGraphicObjectIntoTable stores the resulting feature.
''' </summary>
Module unEdImportDXF

    ''' <summary>
    ''' Header values that later steps read. ACADVER is the number from ReturnDXFVersion that picks
    ''' the ELLIPSE axis rule. EXTMIN and EXTMAX stay Nothing until the header names them, and then
    ''' supply the extents given to every filled table.
    ''' </summary>
    Private Structure Typ_HEADER
        Public ACADVER As Integer
        Public EXTMAX As TypeLib.unEdPoint
        Public EXTMIN As TypeLib.unEdPoint
    End Structure

    ''' <summary>
    ''' One LAYER table record as read by ReadTables_LAYER. Read_CommonAttributes copies its color,
    ''' color_index, lineweight, linetype and visible into any entity whose code 8 names it, and
    ''' GetListOfEntitiesFromBlock reads lineweight for block entities whose thickness is -1.
    ''' </summary>
    Private Structure Typ_LAYER
        Public name As String
        ''' <summary>
        ''' False when code 62 is negative, when flag is exactly 1 or 2, or when the record has no
        ''' code 62 at all, because every record starts from a structure reset to its defaults.
        ''' </summary>
        Public visible As Boolean
        ''' <summary>
        ''' Win32 color value from ReturnRGBColor for color_index, so 0 for indexes that have no
        ''' entry in its table, including every negative index.
        ''' </summary>
        Public color As Integer
        ''' <summary>
        ''' Raw code 62 value; a negative number marks the layer as hidden, and the number itself
        ''' ends up in the _COLOR attribute of entities on this layer.
        ''' </summary>
        Public color_index As Integer
        ''' <summary>
        ''' Code 6 linetype name; entities copy it and InsertEntityIntoVertexesAndStyle matches it
        ''' against the names in DXF_LINETYPES.
        ''' </summary>
        Public linetype As String
        ''' <summary>
        ''' Raw code 370 value; InsertEntityIntoVertexesAndStyle divides positive values by ten for
        ''' the pen width.
        ''' </summary>
        Public lineweight As Single
        ''' <summary>
        ''' Code 70 flags; after the whole table is read, the exact values 1 and 2 hide the layer.
        ''' </summary>
        Public flag As Byte
    End Structure

    ''' <summary>
    ''' One LTYPE table record. Only records whose total_pattern_length is above zero and whose
    ''' dash_length holds more than one value are registered as custom dash patterns and drawn
    ''' dashed.
    ''' </summary>
    Private Structure Typ_LTYPE
        Public name As String
        Public description As String
        ''' <summary>
        ''' Code 40 value; ReadTables_LTYPE needs it above zero for registration, and
        ''' SetPenStructUserStyle_DXFLine uses it to choose the dash scale factor.
        ''' </summary>
        Public total_pattern_length As Double
        ''' <summary>
        ''' Sized by code 73 and filled in order by code 49; a nonzero code 74 removes the slot of
        ''' the element read just before it and folds that element's absolute length into the next
        ''' one, as traced in ReadTables_LTYPE.
        ''' </summary>
        Public dash_length() As Double
        '?? Nevím k čemu je tento atribut. Následuje převzatá nápověda:
        '70 - Standard table flags (bit-coded values):
        'On Value Meaning
        'Off -1 Layer name is referenced but not defined in the layer table
        'Off 0 No flag values given (default)
        'On 1 This linetype was referenced externally (xref'd)
        'On 2 This linetype was then also defined in a xref'd file
        Public flag As Byte
    End Structure

    ''' <summary>
    ''' Single record shape shared by every entity type, so several fields change meaning with the
    ''' type: for ELLIPSE, radius holds code 40 and angle and Angle2 hold codes 41 and 42; for
    ''' MTEXT, angle becomes a direction in degrees; for SHAPE and MLINE, text holds the code 2
    ''' name. Being a Structure, it is copied on assignment, but its two List fields are references,
    ''' so copies share one vertex list until CopyEntity builds a new one.
    ''' </summary>
    Private Structure Typ_ENTITY
        Public type As String
        Public visible As Boolean
        ''' <summary>
        ''' Set by the readers from flag bits and, for the three polyline types, also by
        ''' InsertEntityIntoVertexesAndStyle when the open ends lie close together.
        ''' </summary>
        Public closed As Boolean
        Public LayerName As String
        Public color As Integer
        Public color_index As Integer
        Public LineType As String
        ''' <summary>
        ''' Code 370 or 39 value, or the layer lineweight taken over through code 8. For block
        ''' entities -1 and -2 are resolved from the layer or the insert, and positive values are
        ''' divided by ten for the pen width.
        ''' </summary>
        Public LineThickness As Single
        ''' <summary>
        ''' Point objects that code changes in place, which is why block entities are given new
        ''' point objects by CopyEntity before placement moves them.
        ''' </summary>
        Public Vertexes As List(Of TypeLib.unEdPoint)
        Public Elevation As Double
        ''' <summary>
        ''' Circle and arc radius, SHAPE size, or the ELLIPSE code 40 ratio;
        ''' GetListOfEntitiesFromBlock multiplies it by the insert's X scale.
        ''' </summary>
        Public radius As Single
        Public TextStyleName As String
        Public text As String
        Public TextHeight As Single
        ''' <summary>
        ''' StringAlignment handed to the font's LineAlignment; NullEntity starts it at Far and the
        ''' justification codes of TEXT, ATTDEF, ATTRIB and MTEXT change it.
        ''' </summary>
        Public VertAlignment As StringAlignment
        Public HorizAlignment As StringAlignment
        ''' <summary>
        ''' Code 2 tag for ATTDEF and ATTRIB records; for every entity that comes from a top-level
        ''' INSERT it becomes the insert's running count and is written to _INSERT_ID.
        ''' </summary>
        Public Tag As String
        ''' <summary>
        ''' Degrees as read for most types; BlockAngle is added to it for arc angles and for text
        ''' orientation when a block is exploded.
        ''' </summary>
        Public angle As Single
        Public Angle2 As Single
        ''' <summary>
        ''' Block name from an INSERT's code 2; exploded entities carry it so it reaches the
        ''' _BLOCK_NAME attribute.
        ''' </summary>
        Public InsertBlockName As String
        ''' <summary>
        ''' Default 1 from NullEntity; GetListOfEntitiesFromBlock multiplies block vertices by the
        ''' three scales, and a mark-style insert uses the larger of X and Y as its point diameter.
        ''' </summary>
        Public InsertXScale As Single
        Public InsertYScale As Single
        Public InsertZScale As Single
        Public InsertColumnCount As Integer
        Public InsertRowCount As Integer
        Public InsertColumnSpacing As Single
        Public InsertRowSpacing As Single
        ''' <summary>
        ''' Last flag-like code of the type, 70, 71 or 66 depending on the reader; the readers that
        ''' set closed derive it from a bit of this value.
        ''' </summary>
        Public flag As Byte
        ''' <summary>
        ''' ATTRIB records read after an INSERT; GetListOfEntitiesFromBlock matches them by tag
        ''' against the block's ATTDEF entities and puts their text in place of the ATTDEF.
        ''' </summary>
        Public InsertEntity_ListOfAttribEntity As List(Of Typ_ENTITY)
    End Structure

    ''' <summary>
    ''' One BLOCKS section definition; its entities stay in block coordinates, and placement works
    ''' on copies made when an INSERT is exploded.
    ''' </summary>
    Private Structure Typ_BLOCK
        Public name As String
        ''' <summary>
        ''' Base point from codes 10, 20 and 30. In the working copy built by SetBlockToEntity it is
        ''' replaced by the offset that GetListOfEntitiesFromBlock adds to each scaled vertex.
        ''' </summary>
        Public BasePoint As TypeLib.unEdPoint
        Public TypeFlag As Byte  'Hodnota: 2 - Až budeme načítat HATCH
        ''' <summary>
        ''' Entities in block coordinates; explosion never changes them because SetBlockToEntity
        ''' hands out copies with new point objects.
        ''' </summary>
        Public Entities As List(Of Typ_ENTITY)
    End Structure

    ''' <summary>
    ''' Every line of the file; ReadSequenceOfCodes reads it as alternating code and value lines.
    ''' </summary>
    Private arrFile() As String
    ''' <summary>
    ''' Index of the next line to read. It moves forward by two on each ReadSequenceOfCodes and back
    ''' by two when an entity reader hands its ending code 0 pair back to the caller.
    ''' </summary>
    Private position As Integer = 0
    ''' <summary>
    ''' Trimmed value of the current pair; most loops end on it alone, for example on ENDSEC, ENDTAB
    ''' or ENDBLK, without looking at Code.
    ''' </summary>
    Private strValue As String
    ''' <summary>
    ''' Group code of the current pair; shared state that every reader inspects after calling
    ''' ReadSequenceOfCodes.
    ''' </summary>
    Private Code As Integer
    ''' <summary>
    ''' Reset for each import; ACADVER stays 0 when the header has no $ACADVER, which selects the
    ''' rule for versions below 14 when an ELLIPSE is drawn.
    ''' </summary>
    Private DXF_HEADER As Typ_HEADER
    ''' <summary>
    ''' Layers in file order; Read_CommonAttributes takes the first one whose name equals an
    ''' entity's code 8.
    ''' </summary>
    Private DXF_LAYERS As New List(Of Typ_LAYER)
    ''' <summary>
    ''' Linetypes in file order; lookups by name take the first match.
    ''' </summary>
    Private DXF_LINETYPES As New List(Of Typ_LTYPE)
    ''' <summary>
    ''' Block definitions in file order; SetBlockToEntity takes the first one whose name equals the
    ''' insert's block name.
    ''' </summary>
    Private DXF_BLOCKS As New List(Of Typ_BLOCK)
    ''' <summary>
    ''' Highest percentage already reported by ReadSequenceOfCodes; set back to 0 when ENTITIES
    ''' starts so that reporting picks up again from the current file position.
    ''' </summary>
    Private int_progress As Integer = 0


    ''' <summary>
    ''' Entry point for one import: resets the per-import collections, chooses or prepares the four
    ''' target tables, parses the file section by section, and finally gives the tables their
    ''' extents and adds new tables to the service. The four table references are handed to
    ''' IniTablesForVectorFiles; when reuse finds no table of a type, that reference is still
    ''' Nothing when handed over.
    ''' </summary>
    Friend Sub OpenDXFFile(ByVal dxfFile As String, ByVal dstType As TypeLib.enumDataSourceType, ByVal boolIsNewFeatureTable As Boolean)
        '
        Dim objTablePoint As TypeLib.IFeatureTable = Nothing
        Dim objTableText As TypeLib.IFeatureTable = Nothing
        Dim objTablePolyline As TypeLib.IFeatureTable = Nothing
        Dim objTablePolygon As TypeLib.IFeatureTable = Nothing
        '
        'DATA
        DXF_LAYERS.Clear()
        ' The header, layers, linetypes and blocks are cleared for each import. arrFile and
        ' int_progress are not.
        DXF_LINETYPES.Clear()
        DXF_BLOCKS.Clear()
        DXF_HEADER = New Typ_HEADER
        '
        Try
            ' Reuse path: only tables whose DataSourceName equals dxfFile and that hold no
            ' features qualify, and when several of one feature type qualify, the last one in the
            ' loop wins.
            If boolIsNewFeatureTable = False Then
                For Each itemT As KeyValuePair(Of String, TypeLib.IFeatureTable) In unEdImportMain.unEdService.Tables
                    If dxfFile.Equals(itemT.Value.DataSourceName) = True Then
                        If itemT.Value.FeatureType = TypeLib.enumFeatureType.Point Then
                            If itemT.Value.Features.Count = 0 Then
                                objTablePoint = itemT.Value
                            End If
                        ElseIf itemT.Value.FeatureType = TypeLib.enumFeatureType.enumText Then
                            If itemT.Value.Features.Count = 0 Then
                                objTableText = itemT.Value
                            End If
                        ElseIf itemT.Value.FeatureType = TypeLib.enumFeatureType.Edge Then
                            If itemT.Value.Features.Count = 0 Then
                                objTablePolyline = itemT.Value
                            End If
                        ElseIf itemT.Value.FeatureType = TypeLib.enumFeatureType.Region Then
                            If itemT.Value.Features.Count = 0 Then
                                objTablePolygon = itemT.Value
                            End If
                        End If
                    End If
                Next
            End If
            '
            If dstType = TypeLib.enumDataSourceType.unEd Then
                ' The two calls differ only in the third argument, which is True when the data
                ' source type is unEd.
                unEdImportMain.IniTablesForVectorFiles(dxfFile, dstType, True, boolIsNewFeatureTable, objTablePoint, objTableText, objTablePolyline, objTablePolygon)
            Else
                unEdImportMain.IniTablesForVectorFiles(dxfFile, dstType, False, boolIsNewFeatureTable, objTablePoint, objTableText, objTablePolyline, objTablePolygon)
            End If
            '
            ReadFileContent(dxfFile)
            '
            If arrFile Is Nothing = True Then Exit Sub
            'SEKVENCE
            unEdImportMain.unEdService.ProgressValue(10)
            Dim int_count As Integer = arrFile.Length - 1
            '
            ReadSequenceOfCodes()
            ' Scans pair by pair until a value reads EOF, whatever its code. Each section reader
            ' returns with ENDSEC as the current pair, which the Else branch then steps past;
            ' sections with other names, and anything between sections, are stepped over one pair
            ' at a time.
            While (String.Equals(strValue, "EOF") = False)
                If Object.Equals(Code, 0) = True AndAlso String.Equals(strValue, "SECTION") = True Then
                    ReadSequenceOfCodes()
                    ' The section name must be the pair directly after SECTION, since only one
                    ' pair is read before these tests.
                    If Object.Equals(Code, 2) And String.Equals(strValue, "HEADER") = True Then
                        ReadHeaderSection()
                        ' Fixed progress steps 10, 20, 30 and 40 mark the stages;
                        ' ReadSequenceOfCodes may report higher percentages in between, based on
                        ' file position.
                        unEdImportMain.unEdService.ProgressValue(20)
                    ElseIf Object.Equals(Code, 2) AndAlso String.Equals(strValue, "TABLES") = True Then
                        ReadTablesSection()
                        unEdImportMain.unEdService.ProgressValue(30)
                    ElseIf Object.Equals(Code, 2) AndAlso String.Equals(strValue, "BLOCKS") = True Then
                        ReadBlocksSection()
                        unEdImportMain.unEdService.ProgressValue(40)
                    ElseIf Object.Equals(Code, 2) AndAlso String.Equals(strValue, "ENTITIES") = True Then
                        int_progress = 0
                        unEdImportMain.unEdService.ProgressValue(int_progress)
                        ' The four references are passed ByRef, and every feature of this section
                        ' goes into one of them according to its graphic object type.
                        ReadEntitiesSection(dstType, objTablePoint, objTableText, objTablePolyline, objTablePolygon)
                    End If
                Else
                    ReadSequenceOfCodes()
                End If
            End While
            '
            Array.Clear(arrFile, 0, arrFile.Length)
            '
            ' A header without $EXTMIN and $EXTMAX gets the box of the imported entities.
            If DXF_HEADER.EXTMIN Is Nothing OrElse DXF_HEADER.EXTMAX Is Nothing Then
                ' All four boxes take part, including those of tables that received no features.
                ' Example: a point box with Xmin 3 and a polyline box with Xmin -5 give EXTMIN.X =
                ' -5.
                Dim boxes() As TypeLib.IExtends = {objTablePoint.Extends, objTableText.Extends, objTablePolyline.Extends, objTablePolygon.Extends}
                DXF_HEADER.EXTMIN = New TypeLib.unEdPoint(boxes.Min(Function(b) b.Xmin), boxes.Min(Function(b) b.Ymin), 0)
                DXF_HEADER.EXTMAX = New TypeLib.unEdPoint(boxes.Max(Function(b) b.Xmax), boxes.Max(Function(b) b.Ymax), 0)
            End If
            If objTablePoint.Features.Count > 0 Then
                ' Extents come from the header's $EXTMIN and $EXTMAX, not from the imported
                ' features, and all four tables get the same box. The four tables are used here
                ' without a Nothing check.
                With objTablePoint.Extends
                    .Xmin = DXF_HEADER.EXTMIN.X
                    .Ymin = DXF_HEADER.EXTMIN.Y
                    .Xmax = DXF_HEADER.EXTMAX.X
                    .Ymax = DXF_HEADER.EXTMAX.Y
                End With
                ' Only new tables are added to the service; a reused table was taken from
                ' unEdService.Tables in the first place.
                If boolIsNewFeatureTable = True Then unEdImportMain.unEdService.AddTable(objTablePoint)
            End If
            objTablePoint = Nothing
            If objTableText.Features.Count > 0 Then
                With objTableText.Extends
                    .Xmin = DXF_HEADER.EXTMIN.X
                    .Ymin = DXF_HEADER.EXTMIN.Y
                    .Xmax = DXF_HEADER.EXTMAX.X
                    .Ymax = DXF_HEADER.EXTMAX.Y
                End With
                If boolIsNewFeatureTable = True Then unEdImportMain.unEdService.AddTable(objTableText)
            End If
            objTableText = Nothing
            If objTablePolyline.Features.Count > 0 Then
                With objTablePolyline.Extends
                    .Xmin = DXF_HEADER.EXTMIN.X
                    .Ymin = DXF_HEADER.EXTMIN.Y
                    .Xmax = DXF_HEADER.EXTMAX.X
                    .Ymax = DXF_HEADER.EXTMAX.Y
                End With
                If boolIsNewFeatureTable = True Then unEdImportMain.unEdService.AddTable(objTablePolyline)
            End If
            objTablePolyline = Nothing
            If objTablePolygon.Features.Count > 0 Then
                With objTablePolygon.Extends
                    .Xmin = DXF_HEADER.EXTMIN.X
                    .Ymin = DXF_HEADER.EXTMIN.Y
                    .Xmax = DXF_HEADER.EXTMAX.X
                    .Ymax = DXF_HEADER.EXTMAX.Y
                End With
                If boolIsNewFeatureTable = True Then unEdImportMain.unEdService.AddTable(objTablePolygon)
            End If
            objTablePolygon = Nothing
            '
        Catch ex As Exception
            ' Any exception ends the remaining steps after logging; tables already added to the
            ' service stay there.
            unEdImportMain.GlobalWriteError("unEdImportDXF:OpenDXFFile", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the whole file into arrFile, one element per line, with the encoding chosen from
    ''' DXF_SystemTextEncodingCodePage. The StreamReader is told to detect byte order marks, so a
    ''' file that starts with one is read in that encoding instead.
    ''' </summary>
    Private Sub ReadFileContent(ByVal dxfFile As String)
        Try

            Dim enc As System.Text.Encoding = unEdImportMain.SelectEncoding(unEdImportMain.DXF_SystemTextEncodingCodePage)
            Dim objReader As New System.IO.StreamReader(dxfFile, enc, True)
            ' Line breaks are tried as Environment.NewLine, then CR LF, then LF alone; content
            ' containing none of them, such as a file that uses CR alone, leaves arrFile as it
            ' was.
            Dim contents As String = objReader.ReadToEnd()
            Threading.Thread.Sleep(100)
            If contents.Contains(Environment.NewLine) = True Then
                ' The break text is passed to Regex.Split as a pattern; CR and LF have no special
                ' regex meaning, so the split happens on the literal sequence.
                arrFile = System.Text.RegularExpressions.Regex.Split(contents, Environment.NewLine)
            ElseIf contents.Contains(Chr(13) & Chr(10)) = True Then
                arrFile = System.Text.RegularExpressions.Regex.Split(contents, Chr(13) & Chr(10))
            ElseIf contents.Contains(Chr(10)) = True Then
                ' Code lines are never trimmed, but Integer.Parse in ReadSequenceOfCodes accepts
                ' leading and trailing white space, and value lines are trimmed there, so stray CR
                ' characters left by this split are tolerated.
                arrFile = System.Text.RegularExpressions.Regex.Split(contents, Chr(10))
            End If
            Threading.Thread.Sleep(100)
            objReader.Close()
            objReader.Dispose()
            position = 0
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:ReadFileContent", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads one group: the code line into Code and the trimmed value line into strValue, moving
    ''' position forward by two. Every reader shares this single cursor, so each call continues
    ''' where the last one stopped unless a reader has stepped position back.
    ''' </summary>
    Private Sub ReadSequenceOfCodes()
        Try
            ' Integer.Parse accepts surrounding white space, so a padded code line such as two
            ' spaces followed by 0 parses without trimming.
            Code = Integer.Parse(arrFile(position))
            position = position + 1
            strValue = arrFile(position).Trim
            position = position + 1
            '
            Dim x As Integer = CInt(100 * (position / arrFile.Length))
            If x > int_progress Then
                int_progress = x
                Call unEdImportMain.unEdService.ProgressValue(int_progress)
            End If
        Catch ex As Exception
            ' On failure, such as reading past the last line, the error is logged and Code and
            ' strValue keep whatever had already been assigned.
            unEdImportMain.GlobalWriteError("unEdImportDXF:ReadSequenceOfCodes", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the HEADER section up to ENDSEC, keeping only $ACADVER, $EXTMAX and $EXTMIN. Variable
    ''' names are matched on strValue alone; every other pair is passed over by the read at the end
    ''' of the loop.
    ''' </summary>
    Private Sub ReadHeaderSection()
        Try
            ' Primes the first pair after the HEADER name, so the loop test sees real data.
            ReadSequenceOfCodes()
            '
            While String.Equals(strValue, "ENDSEC") = False
                If String.Equals(strValue, "$ACADVER") = True Then
                    ' The version is taken only when the pair after $ACADVER has code 1; any other
                    ' pair there is simply passed over.
                    ReadSequenceOfCodes()
                    If Object.Equals(Code, 1) Then
                        DXF_HEADER.ACADVER = ReturnDXFVersion(strValue)
                    End If
                ElseIf String.Equals(strValue, "$EXTMAX") = True Then
                    ' The point is created only when the variable appears, so a header without it
                    ' leaves the corner Nothing and OpenDXFFile falls back to the feature extents.
                    If DXF_HEADER.EXTMAX Is Nothing Then DXF_HEADER.EXTMAX = New TypeLib.unEdPoint
                    ' Read3DPoint consumes exactly the three pairs that follow the variable name.
                    Read3DPoint(DXF_HEADER.EXTMAX)
                ElseIf String.Equals(strValue, "$EXTMIN") = True Then
                    If DXF_HEADER.EXTMIN Is Nothing Then DXF_HEADER.EXTMIN = New TypeLib.unEdPoint
                    Read3DPoint(DXF_HEADER.EXTMIN)
                End If
                ' Moves on after every pair, including the last pair a variable handler consumed,
                ' so each handler leaves its own final pair as the current one.
                ReadSequenceOfCodes()
            End While
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:ReadHeaderSection", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Walks the TABLES section, handing LAYER and LTYPE tables to their readers. Each of them
    ''' returns with ENDTAB current, which the read at the end of the loop steps past; other tables
    ''' are skipped pair by pair until ENDSEC.
    ''' </summary>
    Private Sub ReadTablesSection()
        Try
            ' Primes the first pair after the TABLES name.
            ReadSequenceOfCodes()
            '
            While String.Equals(strValue, "ENDSEC") = False
                ' Only a code 0 TABLE pair starts a table; the pair after it carries the table
                ' name that selects the reader.
                If Object.Equals(Code, 0) AndAlso String.Equals(strValue, "TABLE") = True Then
                    ReadSequenceOfCodes()
                    If Object.Equals(Code, 2) AndAlso String.Equals(strValue, "LAYER") = True Then
                        Call ReadTables_LAYER()
                    ElseIf Object.Equals(Code, 2) AndAlso String.Equals(strValue, "LTYPE") = True Then
                        Call ReadTables_LTYPE()
                    End If
                End If
                ' Also walks through the pairs of tables that have no reader here, such as text
                ' styles or views.
                ReadSequenceOfCodes()
            End While
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:ReadTablesSection", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Collects layer records until ENDTAB. A record starts at each code 0 LAYER pair and is stored
    ''' when the next one starts or the table ends; pairs before the first record, the table's own
    ''' header with its own code 70, are ignored through bolIsLayer.
    ''' </summary>
    Private Sub ReadTables_LAYER()
        Dim tmpLayer As New Typ_LAYER
        Dim bolIsLayer As Boolean = False
        '
        Try
            ReadSequenceOfCodes()
            '
            While String.Equals(strValue, "ENDTAB") = False
                If Object.Equals(Code, 0) AndAlso String.Equals(strValue, "LAYER") = True Then
                    ' Storing a record only when the next one starts means the last record needs
                    ' the Add after the loop.
                    If bolIsLayer = True Then DXF_LAYERS.Add(tmpLayer)
                    ' Nothing resets every field of the structure to its default, so a record
                    ' without code 62 keeps visible False.
                    tmpLayer = Nothing
                    bolIsLayer = True
                Else
                    If bolIsLayer = True Then
                        ' Fields are written only inside a record, once bolIsLayer is set.
                        If Object.Equals(Code, 2) Then
                            tmpLayer.name = strValue
                        ElseIf Object.Equals(Code, 6) Then
                            tmpLayer.linetype = strValue
                        ElseIf Object.Equals(Code, 62) Then
                            ' Example: a code 62 value of -5 gives color_index -5, color 0 because
                            ' ReturnRGBColor has no negative cases, and visible False.
                            tmpLayer.color_index = CInt(strValue)
                            tmpLayer.color = ReturnRGBColor(tmpLayer.color_index)
                            If CInt(strValue) < 0 Then
                                tmpLayer.visible = False
                            Else
                                tmpLayer.visible = True
                            End If
                        ElseIf Object.Equals(Code, 70) Then
                            ' A value that is outside 0 to 255 or not numeric gives flag 0.
                            If Byte.TryParse(strValue, tmpLayer.flag) = False Then tmpLayer.flag = 0
                        ElseIf Object.Equals(Code, 370) Then
                            tmpLayer.lineweight = CSng(unEdImportMain.StringToNumber(strValue))
                        End If
                    End If
                End If
                ReadSequenceOfCodes()
            End While
            '
            If bolIsLayer = True Then DXF_LAYERS.Add(tmpLayer)
            '
            'Kontrola vrstev schovaných v xRef souborech
            If DXF_LAYERS.Count > 0 Then
                For i As Integer = 0 To DXF_LAYERS.Count - 1
                    ' List items of a Structure type come back as copies, so the changed copy has
                    ' to be written back by index.
                    tmpLayer = DXF_LAYERS.Item(i)
                    ' Exact values only: a flag of 1 or 2 hides the layer, any other flag leaves
                    ' visible as set by code 62.
                    If tmpLayer.flag = 1 OrElse tmpLayer.flag = 2 Then
                        tmpLayer.visible = False
                        DXF_LAYERS.Item(i) = tmpLayer
                    End If
                Next
            End If
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:ReadTables_LAYER", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Collects LTYPE records until ENDTAB and then registers each one that has a usable dash
    ''' pattern through AddStyleTypeLine. Dash storage relies on code 73 coming in a record before
    ''' its code 49 values, since 73 sizes dash_length and sets the write index just before slot 0.
    ''' </summary>
    Private Sub ReadTables_LTYPE()
        Dim tmpLType As New Typ_LTYPE
        Dim bolIsLType As Boolean = False
        '
        Dim pattern_length As Integer
        ' pattern_length, declared above, is the index of the last dash written rather than a
        ' length, starting at -1 after code 73; pattern_length_sum becomes the slot count after a
        ' code 74 shrinks the array.
        Dim pattern_length_sum As Integer
        ' Absolute length of the element removed by a nonzero code 74, waiting to be added to the
        ' next code 49 value.
        Dim pattern_dash_value_pre_AbsValue As Double
        '
        Dim bolDotAddToPrevValue As Boolean = False
        '
        Try
            ReadSequenceOfCodes()
            '
            While String.Equals(strValue, "ENDTAB") = False
                '
                If Object.Equals(Code, 0) AndAlso String.Equals(strValue, "LTYPE") = True Then
                    ' Each new record stores the previous one; the last record is stored after the
                    ' loop.
                    If bolIsLType = True Then DXF_LINETYPES.Add(tmpLType)
                    tmpLType = New Typ_LTYPE
                    ' An empty array keeps dash_length.Length usable for records that never get a
                    ' code 73.
                    ReDim tmpLType.dash_length(-1)
                    bolIsLType = True
                    '
                ElseIf bolIsLType = True Then
                    '
                    If Object.Equals(Code, 2) Then
                        tmpLType.name = strValue
                    ElseIf Object.Equals(Code, 3) Then
                        tmpLType.description = strValue
                    ElseIf Object.Equals(Code, 40) Then
                        tmpLType.total_pattern_length = Double.Parse(unEdImportMain.StringToNumber(strValue))
                        '
                    ElseIf Object.Equals(Code, 49) Then
                        ' Example: after 73 = 3, the 49 values 0.5, -0.25 and 0.25 land in slots
                        ' 0, 1 and 2.
                        pattern_length += 1
                        tmpLType.dash_length(pattern_length) = Double.Parse(unEdImportMain.StringToNumber(strValue))
                        ' Set only by a preceding nonzero code 74 and cleared after one use, so it
                        ' affects exactly one dash.
                        If bolDotAddToPrevValue = True Then
                            tmpLType.dash_length(pattern_length) = tmpLType.dash_length(pattern_length) + pattern_dash_value_pre_AbsValue
                            bolDotAddToPrevValue = False
                        End If
                        '
                    ElseIf Object.Equals(Code, 70) Then
                        If Byte.TryParse(strValue, tmpLType.flag) = False Then tmpLType.flag = 0
                        '
                    ElseIf Object.Equals(Code, 73) Then
                        ' Example: 73 = 2 gives a two-slot array and index -1, so the next 49
                        ' writes slot 0; 73 = 0 gives an empty array.
                        pattern_length = CInt(strValue)
                        If pattern_length = 0 Then
                            ReDim tmpLType.dash_length(-1)
                        Else
                            ReDim tmpLType.dash_length(pattern_length - 1)
                        End If
                        pattern_length = -1
                        '
                    ElseIf Object.Equals(Code, 74) Then
                        'Code definující počet "teček" v celé lince
                        'Všechny jsou vždy v jednom hodnotě
                        pattern_length_sum = CInt(strValue)
                        ' A nonzero 74 drops the element just read: its absolute length is kept,
                        ' the array shrinks by one slot and the index steps back, so the next 49
                        ' writes into the freed slot with that length added. Example: 73 = 3, then
                        ' 49 = 0.5, 49 = -0.1 followed by 74 = 2, then 49 = -0.3, leaves {0.5,
                        ' -0.2}.
                        If pattern_length_sum <> 0 Then
                            pattern_dash_value_pre_AbsValue = Math.Abs(tmpLType.dash_length(pattern_length))
                            pattern_length_sum = tmpLType.dash_length.Length - 1
                            ReDim Preserve tmpLType.dash_length(pattern_length_sum - 1)
                            pattern_length -= 1
                            bolDotAddToPrevValue = True
                        End If
                        '
                    End If
                    '
                End If
                '
                ReadSequenceOfCodes()
            End While
            '
            If bolIsLType = True Then DXF_LINETYPES.Add(tmpLType)
            'Založení řezeb čar do seznamu dostupných na straně unEd.Service
            If DXF_LINETYPES.Count > 0 Then
                ' One style object is created, and its pen is refilled by
                ' SetPenStructUserStyle_DXFLine for each qualifying linetype before being passed
                ' to AddStyleTypeLine under that linetype's name.
                Dim tmpStyle As TypeLib.IGraphicObjectStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(TypeLib.enumGraphicObjectType.UsekObjekt)
                '
                For i As Integer = 0 To DXF_LINETYPES.Count - 1
                    tmpLType = DXF_LINETYPES.Item(i)
                    ' Linetypes with no positive total length, or with at most one dash value, are
                    ' not registered; InsertEntityIntoVertexesAndStyle draws those with a solid
                    ' pen.
                    If tmpLType.total_pattern_length > 0.0# AndAlso tmpLType.dash_length.Length > 1 Then
                        ' The pen is reached by viewing the UsekObjekt style as
                        ' IGraphicObjectEdgeStyle.
                        SetPenStructUserStyle_DXFLine(i, CType(tmpStyle, TypeLib.IGraphicObjectEdgeStyle).Pen)
                        unEdImportMain.unEdService.AddStyleTypeLine(tmpLType.name, CType(tmpStyle, TypeLib.IGraphicObjectEdgeStyle).Pen)
                    End If
                Next
            End If
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:ReadTables_LTYPE", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads each BLOCK up to ENDBLK into DXF_BLOCKS, with its entity records read through
    ''' ReadEntity in block coordinates. When Entity_InsertBlock_as_MarkStylePoint is set, the
    ''' block's entities are also turned into features and registered as a mark style named after
    ''' the block, which a mark-style INSERT later refers to by name.
    ''' </summary>
    Private Sub ReadBlocksSection()
        Dim tmpBlock As Typ_BLOCK
        Dim tmpEntity As New Typ_ENTITY
        '
        Try
            ReadSequenceOfCodes()
            '
            While String.Equals(strValue, "ENDSEC") = False
                ' Pairs between blocks, including the pairs of each ENDBLK record, are skipped
                ' here one at a time.
                If Object.Equals(Code, 0) AndAlso String.Equals(strValue, "BLOCK") = True Then
                    tmpBlock = New Typ_BLOCK
                    tmpBlock.Entities = New List(Of Typ_ENTITY)
                    ' Each block gets its own base point object, so no two blocks share one.
                    tmpBlock.BasePoint = New TypeLib.unEdPoint
                    '
                    ReadSequenceOfCodes()
                    '
                    While String.Equals(strValue, "ENDBLK") = False
                        ' Both code 2 and code 3 set the name, so whichever of them comes later in
                        ' the record wins.
                        If Object.Equals(Code, 2) Then
                            tmpBlock.name = strValue
                        ElseIf Object.Equals(Code, 3) Then
                            tmpBlock.name = strValue
                        ElseIf Object.Equals(Code, 10) Then
                            tmpBlock.BasePoint.X = Double.Parse(unEdImportMain.StringToNumber(strValue))
                        ElseIf Object.Equals(Code, 20) Then
                            tmpBlock.BasePoint.Y = Double.Parse(unEdImportMain.StringToNumber(strValue))
                        ElseIf Object.Equals(Code, 30) Then
                            tmpBlock.BasePoint.Z = Double.Parse(unEdImportMain.StringToNumber(strValue))
                        ElseIf Object.Equals(Code, 70) Then
                            ' CByte throws for values above 255; the error is logged and ends the
                            ' reading of this section.
                            tmpBlock.TypeFlag = CByte(strValue)
                        ElseIf Object.Equals(Code, 0) Then
                            ' Types known to ReadEntity are stored; others are skipped through
                            ' Read_UnknownEntity. Both leave the ending code 0 pair to be read
                            ' again by the read at the end of this loop.
                            If ReadThisEntityOrNot(strValue) = True Then
                                tmpEntity = ReadEntity()
                                tmpBlock.Entities.Add(tmpEntity)
                            Else
                                tmpEntity = Read_UnknownEntity()
                            End If
                        End If
                        ReadSequenceOfCodes()
                    End While
                    '
                    DXF_BLOCKS.Add(tmpBlock)
                    '
                    If unEdImportMain.Entity_InsertBlock_as_MarkStylePoint = True Then
                        'Načítání jednotlivých objektů a definic jejich stylu jako Styl Značky
                        Dim lstEntity As List(Of Typ_ENTITY) = tmpBlock.Entities
                        If lstEntity.Count > 0 Then
                            Dim insgot As TypeLib.enumGraphicObjectType = TypeLib.enumGraphicObjectType.None
                            Dim prStyle As TypeLib.IGraphicObjectStyle = Nothing
                            Dim prObject As TypeLib.IGraphicObject = Nothing
                            Dim prVertexes As List(Of TypeLib.unEdPoint) = Nothing
                            Dim prFeature As TypeLib.IFeature = Nothing
                            '
                            For e As Integer = 0 To lstEntity.Count - 1
                                prStyle = Nothing
                                tmpEntity = lstEntity.Item(e)
                                ' Only the local copy changes; the entity stored in the block
                                ' keeps its own visible flag, which still applies when the block
                                ' is exploded later.
                                tmpEntity.visible = True        'HARD CODE (někdy jsou objekty v bloku viditelnost nastavena na false!!)
                                ' Block coordinates are used as they stand, with no pivot and
                                ' angle 0.
                                insgot = InsertEntityIntoVertexesAndStyle(tmpEntity, prVertexes, prStyle, 0.0#, 0.0#, 0.0#, 0)
                                If insgot <> TypeLib.enumGraphicObjectType.None AndAlso prStyle IsNot Nothing Then
                                    prObject = unEdImportMain.objFactory.GetNewGraphicObject(insgot, prVertexes)
                                    prFeature = unEdImportMain.objFactory.GetNewFeature(prObject)
                                    prFeature.Style = prStyle
                                    ' Each convertible entity is registered separately under the
                                    ' same block name; entities that give None or no style are
                                    ' left out.
                                    unEdImportMain.unEdService.AddStyleTypeMark(tmpBlock.name, prFeature, True)
                                End If
                            Next
                            '
                        End If
                    End If
                    '
                End If
                ReadSequenceOfCodes()
            End While
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:ReadBlocksSection", ex, strValue)
        End Try
    End Sub

#Region "ReadEntities"

    ''' <summary>
    ''' Reads exactly three pairs and stores codes 10, 20 and 30 in the point's X, Y and Z; any
    ''' other code among the three is consumed and ignored.
    ''' </summary>
    Private Sub Read3DPoint(ByRef tmpPoint As TypeLib.unEdPoint)
        Try
            For p As Integer = 0 To 2
                ReadSequenceOfCodes()
                If Object.Equals(Code, 10) Then
                    tmpPoint.X = Double.Parse(unEdImportMain.StringToNumber(strValue))
                ElseIf Object.Equals(Code, 20) Then
                    tmpPoint.Y = Double.Parse(unEdImportMain.StringToNumber(strValue))
                ElseIf Object.Equals(Code, 30) Then
                    tmpPoint.Z = Double.Parse(unEdImportMain.StringToNumber(strValue))
                End If
            Next
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:Read3DPoint", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Converts each ENTITIES record into features until ENDSEC. Plain entities go through
    ''' InsertEntityIntoVertexesAndStyle and InsertGraphicObjectIntoTable; an INSERT either becomes
    ''' one point feature or is exploded into its block's entities, depending on
    ''' Entity_InsertBlock_as_MarkStylePoint.
    ''' </summary>
    Private Sub ReadEntitiesSection(ByVal dstType As TypeLib.enumDataSourceType, ByRef objTablePoint As TypeLib.IFeatureTable, ByRef objTableText As TypeLib.IFeatureTable, ByRef objTablePolyline As TypeLib.IFeatureTable, ByRef objTablePolygon As TypeLib.IFeatureTable)
        Dim prStyle As TypeLib.IGraphicObjectStyle = Nothing
        Dim prVertexes As List(Of TypeLib.unEdPoint) = Nothing
        Dim tmpEntity As Typ_ENTITY
        Dim tab_values As Dictionary(Of String, Object) = Nothing

        Try
            '
            If dstType = TypeLib.enumDataSourceType.unEd Then
                ' Attribute values are gathered only for the unEd data source type; otherwise
                ' tab_values stays Nothing and InsertGraphicObjectIntoTable fills no data rows.
                tab_values = New Dictionary(Of String, Object)
                tab_values.Add("_LAYER", String.Empty)
                ' Starting values for the six keys; InsertGraphicObjectIntoTable overwrites every
                ' one of them before each feature is added.
                tab_values.Add("_COLOR", -1)
                tab_values.Add("_WIDTH", Single.MinValue)
                tab_values.Add("_STYLE", String.Empty)
                '
                tab_values.Add("_INSERT_ID", String.Empty)
                tab_values.Add("_BLOCK_NAME", String.Empty)
            End If
            '
            Dim insgot As TypeLib.enumGraphicObjectType
            ' Running number of top-level INSERT records, used as the Tag shared by all features
            ' that come from one insert.
            Dim int_count As Integer = 0
            '
            Do    'Je Do while, takže zajistí posunutí v poslední řádce před "ENDSEC"
                ' After an entity reader has stepped back, this read returns the code 0 pair that
                ' ended the previous record.
                ReadSequenceOfCodes()
                '
                If Code = 0 Then
                    '
                    Select Case strValue
                        '
                        Case "ENDSEC"
                            Exit Do
                        Case Else
                            ' Types ReadEntity does not know come back as a default structure with
                            ' visible False, so InsertEntityIntoVertexesAndStyle returns None at
                            ' once, and this loop then walks through the unknown record's pairs
                            ' until the next code 0.
                            tmpEntity = ReadEntity()
                            '
                            insgot = TypeLib.enumGraphicObjectType.None
                            '
                            'Zjsíťování, zda se nejedná o objekt INSERT
                            If String.Equals(tmpEntity.type, "INSERT") = True Then
                                ' Nothing gives an empty block structure; its list and base point
                                ' must exist before SetBlockToEntity fills them.
                                Dim BlocksEntities As Typ_BLOCK = Nothing
                                BlocksEntities.Entities = New List(Of Typ_ENTITY)
                                BlocksEntities.BasePoint = New TypeLib.unEdPoint
                                int_count += 1
                                ' Every feature of this insert, including its exploded entities,
                                ' carries this number.
                                tmpEntity.Tag = int_count.ToString
                                If unEdImportMain.Entity_InsertBlock_as_MarkStylePoint = True Then
                                    prStyle = Nothing
                                    ' Mark-style mode: the insert itself becomes a POINT feature
                                    ' whose point style names the block.
                                    insgot = InsertEntityIntoVertexesAndStyle(tmpEntity, prVertexes, prStyle, 0.0#, 0.0#, 0.0#)
                                    If insgot <> TypeLib.enumGraphicObjectType.None AndAlso prStyle IsNot Nothing Then
                                        InsertGraphicObjectIntoTable(tmpEntity, prVertexes, insgot, prStyle, objTablePoint, objTableText, objTablePolyline, objTablePolygon, tab_values)
                                    End If
                                Else
                                    ' Fills BlocksEntities with a working copy of the named block;
                                    ' when no block matches, its list stays empty and nothing is
                                    ' drawn for this insert.
                                    SetBlockToEntity(tmpEntity, BlocksEntities)
                                    Dim lstEntity As List(Of Typ_ENTITY) = GetListOfEntitiesFromBlock(tmpEntity, BlocksEntities)
                                    'Načtení entit z bloků
                                    If lstEntity.Count > 0 Then
                                        For b As Integer = 0 To lstEntity.Count - 1
                                            prStyle = Nothing
                                            ' Each block entity, already placed by
                                            ' GetListOfEntitiesFromBlock, is turned about the
                                            ' insertion point by the insert's angle.
                                            insgot = InsertEntityIntoVertexesAndStyle(lstEntity.Item(b), prVertexes, prStyle, tmpEntity.Vertexes(0).X, tmpEntity.Vertexes(0).Y, tmpEntity.Vertexes(0).Z, tmpEntity.angle)
                                            If insgot <> TypeLib.enumGraphicObjectType.None AndAlso prStyle IsNot Nothing Then
                                                InsertGraphicObjectIntoTable(lstEntity.Item(b), prVertexes, insgot, prStyle, objTablePoint, objTableText, objTablePolyline, objTablePolygon, tab_values)
                                            End If
                                        Next
                                    End If
                                End If
                                '
                            Else
                                prStyle = Nothing
                                ' Plain entities are converted in file coordinates, with no pivot
                                ' and no turn.
                                insgot = InsertEntityIntoVertexesAndStyle(tmpEntity, prVertexes, prStyle, 0.0#, 0.0#, 0.0#)
                                If insgot <> TypeLib.enumGraphicObjectType.None AndAlso prStyle IsNot Nothing Then
                                    InsertGraphicObjectIntoTable(tmpEntity, prVertexes, insgot, prStyle, objTablePoint, objTableText, objTablePolyline, objTablePolygon, tab_values)
                                End If
                            End If
                    End Select

                End If

            Loop Until Code = 0 AndAlso String.Equals(strValue, "ENDSEC") = True
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:ReadEntitiesSection", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches on strValue to the reader for that entity type and expects Code 0 with the type
    ''' name current. Each reader returns with position stepped back to the code 0 pair that ended
    ''' the record; any other type, or a failing reader, yields a default structure whose visible is
    ''' False, so the caller makes no feature from it.
    ''' </summary>
    Private Function ReadEntity() As Typ_ENTITY
        Dim tmpEntity As Typ_ENTITY
        '
        Try
            If Code = 0 Then
                Select Case strValue
                    Case "3DFACE"
                        tmpEntity = Read_3DFACE()
                    Case "ARC"
                        tmpEntity = Read_ARC()
                    Case "ATTDEF", "ATTRIB"
                        tmpEntity = Read_ATTDEF()
                    Case "CIRCLE"
                        tmpEntity = Read_CIRCLE()
                    Case "ELLIPSE"
                        tmpEntity = Read_ELLIPSE()
                    Case "INSERT"
                        tmpEntity = Read_INSERT()
                    Case "LINE"
                        tmpEntity = Read_LINE()
                    Case "LWPOLYLINE"
                        'Každý segment má střed kružnice, který proláklá 2 body
                        'segmentu. Obloukem mezi koncovými uzly segmentu je kružnice.
                        'Z uzlů segmentu je i tečna. Pokud je BULGE<0 je střed nalevo
                        'od bodů segmentu.
                        tmpEntity = Read_LWPOLYLINE()
                    Case "MLINE"
                        tmpEntity = Read_MLINE()
                    Case "MTEXT"
                        tmpEntity = Read_MTEXT()
                    Case "POINT"
                        tmpEntity = Read_POINT()
                    Case "POLYLINE"
                        tmpEntity = Read_POLYLINE()
                    Case "SHAPE"
                        tmpEntity = Read_SHAPE()
                    Case "SOLID"
                        tmpEntity = Read_SOLID()
                    Case "SPLINE"
                        tmpEntity = Read_SPLINE()
                    Case "TEXT"
                        tmpEntity = Read_TEXT()
                    Case "TRACE"
                        tmpEntity = Read_TRACE()
                    Case Else
                End Select
            End If
        Catch ex As Exception
            ' Errors from a reader are logged inside that reader; this catch covers only the
            ' dispatch itself.
            unEdImportMain.GlobalWriteError("unEdImportDXF:ReadEntity", ex)
        End Try
        '
        Return tmpEntity
    End Function

    ''' <summary>
    ''' Skips every pair up to the next code 0 and steps back so that pair is read again; the
    ''' returned entity carries only its type name, and ReadBlocksSection discards it.
    ''' </summary>
    Private Function Read_UnknownEntity() As Typ_ENTITY
        Try
            Dim tmpEntity As Typ_ENTITY = GetEntity(strValue)
            Do
                ReadSequenceOfCodes()
            Loop Until Code = 0
            position = position - 2
            Return tmpEntity
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:Read_UnknownEntity", ex)
        End Try
        '
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the four corners of a face: codes 10 to 13 give X, 20 to 23 give Y and 30 to 33 give
    ''' Z, and the corner index is the code minus 10, 20 or 30.
    ''' </summary>
    Private Function Read_3DFACE() As Typ_ENTITY
        Try
            Dim tmpEntity As Typ_ENTITY = GetEntity(strValue)
            Dim tmpPoint As TypeLib.unEdPoint
            '
            For b As Integer = 0 To 3
                ' All four corners exist before reading, so a corner the record leaves out keeps
                ' the values of a new unEdPoint.
                Dim pp As New TypeLib.unEdPoint
                tmpEntity.Vertexes.Add(pp)
            Next

            Do
                ReadSequenceOfCodes()
                '
                If Read_CommonAttributes(tmpEntity) = False Then
                    If Object.Equals(Code, 10) OrElse Object.Equals(Code, 11) OrElse Object.Equals(Code, 12) OrElse Object.Equals(Code, 13) Then
                        tmpPoint = tmpEntity.Vertexes(Code - 10)
                        tmpPoint.X = Double.Parse(unEdImportMain.StringToNumber(strValue))
                        tmpEntity.Vertexes(Code - 10) = tmpPoint
                        ' When the third corner's value arrives it is copied to the fourth as
                        ' well, so a record without 13, 23 and 33 ends with the fourth corner
                        ' equal to the third; a later fourth-corner value overwrites the copy.
                        If Object.Equals(Code, 12) Then
                            tmpPoint = tmpEntity.Vertexes(3)
                            tmpPoint.X = tmpEntity.Vertexes(2).X
                            tmpEntity.Vertexes(3) = tmpPoint
                        End If
                    ElseIf Object.Equals(Code, 20) OrElse Object.Equals(Code, 21) OrElse Object.Equals(Code, 22) OrElse Object.Equals(Code, 23) Then
                        tmpPoint = tmpEntity.Vertexes(Code - 20)
                        tmpPoint.Y = Double.Parse(unEdImportMain.StringToNumber(strValue))
                        tmpEntity.Vertexes(Code - 20) = tmpPoint
                        If Object.Equals(Code, 22) Then
                            tmpPoint = tmpEntity.Vertexes(3)
                            tmpPoint.Y = tmpEntity.Vertexes(2).Y
                            tmpEntity.Vertexes(3) = tmpPoint
                        End If
                    ElseIf Object.Equals(Code, 30) OrElse Object.Equals(Code, 31) OrElse Object.Equals(Code, 32) OrElse Object.Equals(Code, 33) Then
                        tmpPoint = tmpEntity.Vertexes(Code - 30)
                        tmpPoint.Z = Double.Parse(unEdImportMain.StringToNumber(strValue))
                        tmpEntity.Vertexes(Code - 30) = tmpPoint
                        If Object.Equals(Code, 32) Then
                            tmpPoint = tmpEntity.Vertexes(3)
                            tmpPoint.Z = tmpEntity.Vertexes(2).Z
                            tmpEntity.Vertexes(3) = tmpPoint
                        End If
                    ElseIf Object.Equals(Code, 70) Then
                        ' CByte throws for values above 255; the error is logged and the record
                        ' comes back as a default structure with visible False.
                        tmpEntity.flag = CByte(strValue)
                    End If
                End If
            Loop Until Code = 0
            '
            position = position - 2
            Return tmpEntity
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:Read_3DFACE", ex)
        End Try
        '
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads an arc's centre from 10, 20 and 30, its radius from 40 and its start and end angles
    ''' from 50 and 51; InsertEntityIntoVertexesAndStyle later expands it into points with
    ''' unEdImportMath.GetPointsOf_ARC.
    ''' </summary>
    Private Function Read_ARC() As Typ_ENTITY
        Dim tmpPoint As TypeLib.unEdPoint
        '
        Try
            Dim tmpEntity As Typ_ENTITY = GetEntity(strValue)
            '
            Dim firstpoint As New TypeLib.unEdPoint
            tmpEntity.Vertexes.Add(firstpoint)
            '
            Do
                ReadSequenceOfCodes()
                '
                If Read_CommonAttributes(tmpEntity) = False Then
                    '
                    If Object.Equals(Code, 10) Then
                        tmpPoint = tmpEntity.Vertexes.Item(0)
                        tmpPoint.X = Double.Parse(unEdImportMain.StringToNumber(strValue))
                        tmpEntity.Vertexes.Item(0) = tmpPoint
                    ElseIf Object.Equals(Code, 20) Then
                        tmpPoint = tmpEntity.Vertexes.Item(0)
                        tmpPoint.Y = Double.Parse(unEdImportMain.StringToNumber(strValue))
                        tmpEntity.Vertexes.Item(0) = tmpPoint
                    ElseIf Object.Equals(Code, 30) Then
                        tmpPoint = tmpEntity.Vertexes.Item(0)
                        tmpPoint.Z = Double.Parse(unEdImportMain.StringToNumber(strValue))
                        tmpEntity.Vertexes.Item(0) = tmpPoint
                        '
                    ElseIf Object.Equals(Code, 40) Then
                        ' Radius is kept as Single, like every other size field of the record.
                        tmpEntity.radius = CSng(unEdImportMain.StringToNumber(strValue))
                    ElseIf Object.Equals(Code, 50) Then
                        ' Both arc angles are stored as read and only shifted by BlockAngle when a
                        ' block is exploded.
                        tmpEntity.angle = CSng(unEdImportMain.StringToNumber(strValue))
                    ElseIf Object.Equals(Code, 51) Then
                        tmpEntity.Angle2 = CSng(unEdImportMain.StringToNumber(strValue))
                    End If
                    '
                End If
                '
            Loop Until Code = 0
            '
            position = position - 2
            Return tmpEntity
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:Read_ARC", ex)
        End Try
        '
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads an ATTDEF or ATTRIB text record: value text from code 1, tag from code 2, first
    ''' alignment point from 10, 20 and 30 and, when code 11 appears, a second point from 11, 21 and
    ''' 31. Read_ATTRIB_SEQENCE uses it for each ATTRIB that follows an INSERT.
    ''' </summary>
    Private Function Read_ATTDEF() As Typ_ENTITY
        Dim tmpPoint As TypeLib.unEdPoint
        '
        Try
            Dim tmpEntity As Typ_ENTITY = GetEntity(strValue)
            '
            Dim firstpoint As New TypeLib.unEdPoint
            tmpEntity.Vertexes.Add(firstpoint)
            '
            Do
                ReadSequenceOfCodes()
                '
                If Read_CommonAttributes(tmpEntity) = False Then
                    Select Case Code
                        Case 1
                            tmpEntity.text = strValue
                        Case 2
                            ' This tag is what GetListOfEntitiesFromBlock matches between a
                            ' block's ATTDEF and an insert's ATTRIB values.
                            tmpEntity.Tag = strValue
                        Case 7
                            tmpEntity.TextStyleName = strValue
                        Case 10
                            tmpPoint = tmpEntity.Vertexes.Item(0)
                            tmpPoint.X = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes.Item(0) = tmpPoint
                        ' Code 11 appends the second vertex; codes 21 and 31 write into index 1
                        ' and so rely on code 11 having come first.
                        Case 11
                            Dim lastpoint As New TypeLib.unEdPoint
                            tmpEntity.Vertexes.Add(lastpoint)
                            tmpPoint = tmpEntity.Vertexes.Item(1)
                            tmpPoint.X = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes.Item(1) = tmpPoint
                        Case 20
                            tmpPoint = tmpEntity.Vertexes.Item(0)
                            tmpPoint.Y = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes.Item(0) = tmpPoint
                        Case 21
                            tmpPoint = tmpEntity.Vertexes.Item(1)
                            tmpPoint.Y = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes.Item(1) = tmpPoint
                        Case 30
                            tmpPoint = tmpEntity.Vertexes.Item(0)
                            tmpPoint.Z = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes.Item(0) = tmpPoint
                        Case 31
                            tmpPoint = tmpEntity.Vertexes.Item(1)
                            tmpPoint.Z = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes.Item(1) = tmpPoint
                        Case 40
                            tmpEntity.TextHeight = CSng(unEdImportMain.StringToNumber(strValue))
                        Case 41
                            '?? Definice šířky/výšky textu (zmenšení prostrkání ..?? někdy se vyskytuje TEXTSTYLE a
                            ' takto definovaný název se nenachází v DXF_BLOCKS
                        Case 50
                            tmpEntity.angle = CSng(unEdImportMain.StringToNumber(strValue))
                        Case 51
                            tmpEntity.Angle2 = CSng(unEdImportMain.StringToNumber(strValue))
                        Case 70
                            tmpEntity.flag = CByte(strValue)
                        ' Values 0, 1 and 2 are cast straight to StringAlignment, giving Near,
                        ' Center and Far; 4 centres the text both ways, and 3 or 5 leave the
                        ' alignment as it was.
                        Case 72
                            If CInt(strValue) < 3 Then
                                tmpEntity.HorizAlignment = CInt(strValue)
                            ElseIf Object.Equals(CInt(strValue), 4) Then
                                tmpEntity.HorizAlignment = StringAlignment.Center
                                tmpEntity.VertAlignment = StringAlignment.Center
                            End If
                        ' Vertical alignment: 0 and 1 give Far, 2 gives Center and 3 gives Near;
                        ' any other value keeps the current setting.
                        Case 74
                            '???
                            Select Case CInt(strValue)
                                Case 0, 1
                                    tmpEntity.VertAlignment = StringAlignment.Far
                                Case 2
                                    tmpEntity.VertAlignment = StringAlignment.Center
                                Case 3
                                    tmpEntity.VertAlignment = StringAlignment.Near
                                Case Else
                            End Select
                        Case Else
                    End Select
                End If
            Loop Until Code = 0
            '
            position = position - 2
            Return tmpEntity
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:Read_ATTDEF", ex)
        End Try
        '
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads centre and radius; InsertEntityIntoVertexesAndStyle later turns the circle into an
    ''' ELLIPSE object described by two corners of its bounding square.
    ''' </summary>
    Private Function Read_CIRCLE() As Typ_ENTITY
        Dim tmpPoint As TypeLib.unEdPoint
        '
        Try
            Dim tmpEntity As Typ_ENTITY = GetEntity(strValue)
            '
            Dim firstpoint As New TypeLib.unEdPoint
            tmpEntity.Vertexes.Add(firstpoint)
            '
            Do
                ReadSequenceOfCodes()
                '
                If Read_CommonAttributes(tmpEntity) = False Then
                    '
                    Select Case Code
                        Case 10
                            tmpPoint = tmpEntity.Vertexes.Item(0)
                            tmpPoint.X = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes.Item(0) = tmpPoint
                        Case 20
                            tmpPoint = tmpEntity.Vertexes.Item(0)
                            tmpPoint.Y = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes.Item(0) = tmpPoint
                        Case 30
                            tmpPoint = tmpEntity.Vertexes.Item(0)
                            tmpPoint.Z = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes.Item(0) = tmpPoint
                        Case 40
                            tmpEntity.radius = CSng(unEdImportMain.StringToNumber(strValue))
                    End Select
                End If
            Loop Until Code = 0
            '
            position = position - 2
            Return tmpEntity
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:Read_CIRCLE", ex)
        End Try
        '
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the centre into vertex 0 and the end of the major axis, relative to the centre, into
    ''' vertex 1; code 40 goes to radius, 41 to angle and 42 to Angle2.
    ''' </summary>
    Private Function Read_ELLIPSE() As Typ_ENTITY
        Dim tmpPoint As TypeLib.unEdPoint
        '
        Try
            Dim tmpEntity As Typ_ENTITY = GetEntity(strValue)
            '
            For b As Integer = 0 To 1
                Dim pp As New TypeLib.unEdPoint
                tmpEntity.Vertexes.Add(pp)
            Next
            '
            Do
                ReadSequenceOfCodes()
                '
                If Read_CommonAttributes(tmpEntity) = False Then
                    Select Case Code
                        Case 10, 11
                            tmpPoint = tmpEntity.Vertexes(Code - 10)
                            tmpPoint.X = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes(Code - 10) = tmpPoint
                        Case 20, 21
                            tmpPoint = tmpEntity.Vertexes(Code - 20)
                            tmpPoint.Y = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes(Code - 20) = tmpPoint
                        Case 30, 31
                            tmpPoint = tmpEntity.Vertexes(Code - 30)
                            tmpPoint.Z = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes(Code - 30) = tmpPoint
                            ' After code 31, vertex 1's Z becomes the sum of both Z values, while
                            ' its X and Y stay relative to the centre. Example: centre Z 5 and
                            ' axis Z 0 give vertex 1 a Z of 5.
                            If Object.Equals(Code, 31) = True Then
                                tmpPoint = tmpEntity.Vertexes(1)
                                tmpPoint.Z = tmpEntity.Vertexes(0).Z + tmpEntity.Vertexes(1).Z
                                tmpEntity.Vertexes(1) = tmpPoint
                            End If
                        Case 40
                            ' The ratio is stored in radius; InsertEntityIntoVertexesAndStyle
                            ' multiplies it by the major half-length for files of version 14 and
                            ' above.
                            tmpEntity.radius = CSng(unEdImportMain.StringToNumber(strValue))
                        Case 41
                            tmpEntity.angle = CSng(unEdImportMain.StringToNumber(strValue))
                        Case 42
                            tmpEntity.Angle2 = CSng(unEdImportMain.StringToNumber(strValue))
                    End Select
                End If
            Loop Until Code = 0
            '
            position = position - 2
            Return tmpEntity
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:Read_ELLIPSE", ex)
        End Try
        '
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads an INSERT: block name from 2, insertion point from 10, 20 and 30, scales from 41 to
    ''' 43, angle from 50, counts from 70 and 71 and spacing from 44 and 45. A code 0 ATTRIB pair
    ''' starts the attribute list; any other code 0 ends the record.
    ''' </summary>
    Private Function Read_INSERT() As Typ_ENTITY
        Dim tmpPoint As TypeLib.unEdPoint
        '
        Try
            Dim tmpEntity As Typ_ENTITY = GetEntity(strValue)
            '
            Dim firstpoint As New TypeLib.unEdPoint
            tmpEntity.Vertexes.Add(firstpoint)
            '
            Do
                ReadSequenceOfCodes()
                '
                If Read_CommonAttributes(tmpEntity) = False Then
                    '
                    Select Case Code
                        Case 0
                            'Očekávám, že zde nyní bude sekvence ATTRIB sekvencí
                            If String.Equals(strValue, "ATTRIB") = False Then Exit Do
                            tmpEntity.InsertEntity_ListOfAttribEntity = Read_ATTRIB_SEQENCE()
                            ' Read_ATTRIB_SEQENCE returns with position just past the SEQEND pair,
                            ' so this read takes the first pair after SEQEND; the pairs up to the
                            ' next code 0 then run through this same loop, and common codes among
                            ' them, such as layer code 8, also apply to the insert.
                            ReadSequenceOfCodes()   'Chceme, aby se kurzor posunul před další Code=0 strValue=EntityType
                        Case 2
                            ' SetBlockToEntity looks the block up by this name, and a mark-style
                            ' point uses it as its style name.
                            tmpEntity.InsertBlockName = strValue
                        Case 5
                            tmpEntity.Tag = strValue
                        Case 10
                            tmpPoint = tmpEntity.Vertexes.Item(0)
                            tmpPoint.X = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes.Item(0) = tmpPoint
                        Case 20
                            tmpPoint = tmpEntity.Vertexes.Item(0)
                            tmpPoint.Y = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes.Item(0) = tmpPoint
                        Case 30
                            tmpPoint = tmpEntity.Vertexes.Item(0)
                            tmpPoint.Z = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes.Item(0) = tmpPoint
                        ' The scales default to 1 in NullEntity, so an insert without codes 41 to
                        ' 43 keeps the block's sizes.
                        Case 41
                            tmpEntity.InsertXScale = CSng(unEdImportMain.StringToNumber(strValue))
                        Case 42
                            tmpEntity.InsertYScale = CSng(unEdImportMain.StringToNumber(strValue))
                        Case 43
                            tmpEntity.InsertZScale = CSng(unEdImportMain.StringToNumber(strValue))
                        Case 50
                            ' Degrees; handed on as BlockAngle when the insert is exploded.
                            tmpEntity.angle = CSng(unEdImportMain.StringToNumber(strValue))
                        Case 44
                            tmpEntity.InsertColumnSpacing = CSng(unEdImportMain.StringToNumber(strValue))
                        Case 45
                            tmpEntity.InsertRowSpacing = CSng(unEdImportMain.StringToNumber(strValue))
                        Case 66
                            ' Code 66 is stored in flag; whether attributes follow is decided by
                            ' the code 0 ATTRIB test above, not by this value.
                            tmpEntity.flag = CByte(strValue)
                        Case 70
                            tmpEntity.InsertColumnCount = CInt(strValue)
                        Case 71
                            tmpEntity.InsertRowCount = CInt(strValue)
                    End Select
                End If
            Loop Until Code = 0
            '
            position = position - 2
            Return tmpEntity
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:Read_INSERT", ex)
        End Try
        '
        Return Nothing
    End Function

    Private Function Read_LINE() As Typ_ENTITY
        Dim tmpPoint As TypeLib.unEdPoint
        '
        Try
            Dim tmpEntity As Typ_ENTITY = GetEntity(strValue)
            '
            For b As Integer = 0 To 1
                Dim pp As New TypeLib.unEdPoint
                tmpEntity.Vertexes.Add(pp)
            Next
            '
            Do
                ReadSequenceOfCodes()
                '
                If Read_CommonAttributes(tmpEntity) = False Then
                    If Object.Equals(Code, 10) OrElse Object.Equals(Code, 11) Then
                        tmpPoint = tmpEntity.Vertexes(Code - 10)
                        tmpPoint.X = Double.Parse(unEdImportMain.StringToNumber(strValue))
                        tmpEntity.Vertexes(Code - 10) = tmpPoint
                    ElseIf Object.Equals(Code, 20) OrElse Object.Equals(Code, 21) Then
                        tmpPoint = tmpEntity.Vertexes(Code - 20)
                        tmpPoint.Y = Double.Parse(unEdImportMain.StringToNumber(strValue))
                        tmpEntity.Vertexes(Code - 20) = tmpPoint
                    ElseIf Object.Equals(Code, 30) OrElse Object.Equals(Code, 31) Then
                        tmpPoint = tmpEntity.Vertexes(Code - 30)
                        tmpPoint.Z = Double.Parse(unEdImportMain.StringToNumber(strValue))
                        tmpEntity.Vertexes(Code - 30) = tmpPoint
                    End If
                End If
            Loop Until Code = 0
            '
            position = position - 2
            Return tmpEntity
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:Read_LINE", ex)
        End Try
        '
        Return Nothing
    End Function

    Private Function Read_LWPOLYLINE() As Typ_ENTITY
        Try
            Dim tmpEntity As Typ_ENTITY = GetEntity(strValue)
            Dim bulge As Single = 0.0F
            Dim last_bulge As Single = 0.0F
            Dim tmpPointStart As New TypeLib.unEdPoint
            '
            Do
                ReadSequenceOfCodes()
                '
                If Read_CommonAttributes(tmpEntity) = False Then
                    If Object.Equals(Code, 10) Then
                        last_bulge = bulge
                        tmpPointStart.X = Double.Parse(unEdImportMain.StringToNumber(strValue))
                    ElseIf Object.Equals(Code, 20) Then
                        tmpPointStart.Y = Double.Parse(unEdImportMain.StringToNumber(strValue))
                        If last_bulge <> 0.0F Then
                            Dim tmpVerts As List(Of TypeLib.unEdPoint) = GetPointsOfBulge(tmpEntity.Vertexes.Item(tmpEntity.Vertexes.Count - 1), tmpPointStart, last_bulge)
                            For b As Integer = 1 To tmpVerts.Count - 2
                                tmpEntity.Vertexes.Add(tmpVerts.Item(b))
                            Next
                        End If
                        tmpEntity.Vertexes.Add(New TypeLib.unEdPoint(tmpPointStart))
                        bulge = 0.0F
                    ElseIf Object.Equals(Code, 38) Then
                        tmpEntity.Elevation = Double.Parse(unEdImportMain.StringToNumber(strValue))
                    ElseIf Object.Equals(Code, 42) Then
                        bulge = Single.Parse(unEdImportMain.StringToNumber(strValue))
                    ElseIf Object.Equals(Code, 70) Then
                        tmpEntity.flag = CByte(strValue)
                        If (tmpEntity.flag And 1) = 1 Then
                            tmpEntity.closed = True
                        Else
                            tmpEntity.closed = False
                        End If
                    End If
                End If
            Loop Until Code = 0
            '
            If tmpEntity.closed = True AndAlso bulge <> 0.0F Then
                ' For a closed outline, the closing segment from the last vertex back to the first
                ' is bent with bulge, the code 42 read after the last vertex.
                Dim tmpVerts As List(Of TypeLib.unEdPoint) = GetPointsOfBulge(tmpEntity.Vertexes.Item(tmpEntity.Vertexes.Count - 1), tmpEntity.Vertexes.Item(0), bulge)
                For b As Integer = 1 To tmpVerts.Count - 2
                    tmpEntity.Vertexes.Add(tmpVerts.Item(b))
                Next
            End If
            '
            position = position - 2
            Return tmpEntity
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:Read_LWPOLYLINE", ex)
        End Try
        '
        Return Nothing
    End Function

    Private Function Read_MLINE() As Typ_ENTITY
        Dim tmpPoint As TypeLib.unEdPoint
        Dim b As Integer
        '
        Try
            Dim tmpEntity As Typ_ENTITY = GetEntity(strValue)
            '
            Do
                ReadSequenceOfCodes()
                '
                If Read_CommonAttributes(tmpEntity) = False Then
                    Select Case Code
                        Case 2
                            tmpEntity.text = strValue
                        Case 11
                            Dim firstpoint As New TypeLib.unEdPoint
                            tmpEntity.Vertexes.Add(firstpoint)
                            b = tmpEntity.Vertexes.Count - 1
                            tmpPoint = tmpEntity.Vertexes(b)
                            tmpPoint.X = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes(b) = tmpPoint
                        Case 21
                            tmpPoint = tmpEntity.Vertexes(b)
                            tmpPoint.Y = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes(b) = tmpPoint
                        Case 31
                            tmpPoint = tmpEntity.Vertexes(b)
                            tmpPoint.Z = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes(b) = tmpPoint
                        Case 71
                            tmpEntity.flag = CByte(strValue)
                            If (tmpEntity.flag And 2) = 2 Then
                                tmpEntity.closed = True
                            Else
                                tmpEntity.closed = False
                            End If
                        Case Else
                            '40 Multiline scale
                            '41 Value of element offset parameter in MLINESTYLE
                            '49 Value of element parameter in MLINESTYLE
                            '12 Final X of filler in MLINESTYLE
                            '42 Bulge of filler in MLINESTYLE
                            '62 Color of element in MLINESTYLE
                            '6 DXF: name of line type of element parameter in MLINESTYLE
                    End Select
                End If
            Loop Until Code = 0
            '
            position = position - 2
            Return tmpEntity
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:Read_MLINE", ex)
        End Try
        '
        Return Nothing
    End Function

    Private Function Read_MTEXT() As Typ_ENTITY
        Dim tmpPoint As TypeLib.unEdPoint
        '
        Try
            Dim tmpEntity As Typ_ENTITY = GetEntity(strValue)
            '
            Dim firstpoint As New TypeLib.unEdPoint
            tmpEntity.Vertexes.Add(firstpoint)
            '
            Do
                ReadSequenceOfCodes()
                '
                If Read_CommonAttributes(tmpEntity) = False Then
                    Select Case Code
                        Case 1, 3
                            tmpEntity.text = tmpEntity.text & strValue
                        Case 7
                            tmpEntity.TextStyleName = strValue
                        Case 10
                            tmpPoint = tmpEntity.Vertexes.Item(0)
                            tmpPoint.X = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes.Item(0) = tmpPoint
                        Case 20
                            tmpPoint = tmpEntity.Vertexes.Item(0)
                            tmpPoint.Y = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes.Item(0) = tmpPoint
                        Case 30
                            tmpPoint = tmpEntity.Vertexes.Item(0)
                            tmpPoint.Z = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes.Item(0) = tmpPoint
                        Case 11
                            tmpEntity.Angle2 = CSng(unEdImportMain.StringToNumber(strValue))
                        Case 21
                            tmpEntity.angle = CSng(unEdImportMain.StringToNumber(strValue))
                            '??!!! Vypočítávání úhlu rotace MTEXTu je nepřesné v některých 2.kv. a 3.kv. bodech

                            Dim d As Double = Math.Atan(tmpEntity.angle / tmpEntity.Angle2) * (180 / Math.PI)
                            If d > 0 Then
                                If tmpEntity.angle < 0 AndAlso tmpEntity.Angle2 < 0 Then
                                    d = d + 180.0#
                                End If
                            Else
                                If tmpEntity.Angle2 < 0 Then
                                    d = d + 180.0#
                                Else
                                    d = d + 360.0#
                                End If
                            End If
                            tmpEntity.angle = CSng(d)
                        Case 40
                            tmpEntity.TextHeight = CSng(unEdImportMain.StringToNumber(strValue))
                        Case 41
                            '??
                        Case 50
                            tmpEntity.angle = CSng(unEdImportMain.StringToNumber(strValue))
                        Case 71
                            '1 = Top left;
                            '2 = Top center;
                            '3 = Top right;
                            '4 = Middle left;
                            '5 = Middle center;
                            '6 = Middle right;
                            '7 = Bottom left;
                            '8 = Bottom center;
                            '9 = Bottom right
                            If String.Equals(strValue, "1") Then
                                tmpEntity.HorizAlignment = StringAlignment.Near
                                tmpEntity.VertAlignment = StringAlignment.Near
                            ElseIf String.Equals(strValue, "2") Then
                                tmpEntity.HorizAlignment = StringAlignment.Center
                                tmpEntity.VertAlignment = StringAlignment.Near
                            ElseIf String.Equals(strValue, "3") Then
                                tmpEntity.HorizAlignment = StringAlignment.Far
                                tmpEntity.VertAlignment = StringAlignment.Near
                            ElseIf String.Equals(strValue, "4") Then
                                tmpEntity.HorizAlignment = StringAlignment.Near
                                tmpEntity.VertAlignment = StringAlignment.Center
                            ElseIf String.Equals(strValue, "5") Then
                                tmpEntity.HorizAlignment = StringAlignment.Center
                                tmpEntity.VertAlignment = StringAlignment.Center
                            ElseIf String.Equals(strValue, "6") Then
                                tmpEntity.HorizAlignment = StringAlignment.Far
                                tmpEntity.VertAlignment = StringAlignment.Center
                            ElseIf String.Equals(strValue, "7") Then
                                tmpEntity.HorizAlignment = StringAlignment.Near
                                tmpEntity.VertAlignment = StringAlignment.Far
                            ElseIf String.Equals(strValue, "8") Then
                                tmpEntity.HorizAlignment = StringAlignment.Center
                                tmpEntity.VertAlignment = StringAlignment.Far
                            ElseIf String.Equals(strValue, "9") Then
                                tmpEntity.HorizAlignment = StringAlignment.Far
                                tmpEntity.VertAlignment = StringAlignment.Far
                            End If
                    End Select
                End If
            Loop Until Code = 0
            '
            position = position - 2
            Return tmpEntity
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:Read_MTEXT", ex)
        End Try
        '
        Return Nothing
    End Function

    Private Function Read_POINT() As Typ_ENTITY
        Dim tmpPoint As TypeLib.unEdPoint
        '
        Try
            Dim tmpEntity As Typ_ENTITY = GetEntity(strValue)
            '
            Dim firstpoint As New TypeLib.unEdPoint
            tmpEntity.Vertexes.Add(firstpoint)
            '
            Do
                ReadSequenceOfCodes()
                '
                If Read_CommonAttributes(tmpEntity) = False Then
                    Select Case Code
                        Case 10
                            tmpPoint = tmpEntity.Vertexes.Item(0)
                            tmpPoint.X = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes.Item(0) = tmpPoint
                        Case 20
                            tmpPoint = tmpEntity.Vertexes.Item(0)
                            tmpPoint.Y = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes.Item(0) = tmpPoint
                        Case 30
                            tmpPoint = tmpEntity.Vertexes.Item(0)
                            tmpPoint.Z = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes.Item(0) = tmpPoint
                    End Select
                End If
            Loop Until Code = 0
            '
            position = position - 2
            Return tmpEntity
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:Read_POINT", ex)
        End Try
        '
        Return Nothing
    End Function

    Private Function Read_POLYLINE() As Typ_ENTITY
        Try
            Dim tmpEntity As Typ_ENTITY = GetEntity(strValue)
            Dim last_bulge As Single = 0.0F
            '
            Do
                ReadSequenceOfCodes()
                '
                If Read_CommonAttributes(tmpEntity) = False Then
                    Select Case Code
                        Case 0
                            If String.Equals(strValue, "VERTEX") = False Then Exit Do
                            tmpEntity.Vertexes = Read_VERTEX_SEQENCE(last_bulge)
                        Case 10
                            'For compatibility with LWPOLYLINE entity values: "bulge" and "X"
                            tmpEntity.Vertexes.Clear()
                        Case 30
                            tmpEntity.Elevation = Double.Parse(unEdImportMain.StringToNumber(strValue))
                        Case 70
                            tmpEntity.flag = CByte(strValue)
                            If (tmpEntity.flag And 1) = 1 Then
                                tmpEntity.closed = True
                            Else
                                tmpEntity.closed = False
                            End If
                    End Select
                End If
            Loop Until Code = 0
            '
            If tmpEntity.closed = True AndAlso last_bulge <> 0.0F Then
                Dim tmpVerts As List(Of TypeLib.unEdPoint) = GetPointsOfBulge(tmpEntity.Vertexes.Item(tmpEntity.Vertexes.Count - 1), tmpEntity.Vertexes.Item(0), last_bulge)
                For b As Integer = 1 To tmpVerts.Count - 2
                    tmpEntity.Vertexes.Add(tmpVerts.Item(b))
                Next
            End If
            position = position - 2
            Return tmpEntity
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:Read_POLYLINE", ex)
        End Try
        '
        Return Nothing
    End Function

    Private Function Read_SHAPE() As Typ_ENTITY
        Dim tmpPoint As TypeLib.unEdPoint
        '
        Try
            Dim tmpEntity As Typ_ENTITY = GetEntity(strValue)
            '
            Dim firstpoint As New TypeLib.unEdPoint
            tmpEntity.Vertexes.Add(firstpoint)
            '
            Do
                ReadSequenceOfCodes()
                '
                If Read_CommonAttributes(tmpEntity) = False Then
                    '
                    Select Case Code
                        Case 2
                            tmpEntity.text = strValue
                        Case 10
                            tmpPoint = tmpEntity.Vertexes.Item(0)
                            tmpPoint.X = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes.Item(0) = tmpPoint
                        Case 20
                            tmpPoint = tmpEntity.Vertexes.Item(0)
                            tmpPoint.Y = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes.Item(0) = tmpPoint
                        Case 30
                            tmpPoint = tmpEntity.Vertexes.Item(0)
                            tmpPoint.Z = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes.Item(0) = tmpPoint
                        Case 40
                            tmpEntity.radius = CSng(unEdImportMain.StringToNumber(strValue))
                        Case 41
                            tmpEntity.InsertXScale = CSng(unEdImportMain.StringToNumber(strValue))
                        Case 50
                            tmpEntity.angle = CSng(unEdImportMain.StringToNumber(strValue))
                        Case 51
                            tmpEntity.Angle2 = CSng(unEdImportMain.StringToNumber(strValue))
                    End Select
                End If
            Loop Until Code = 0
            '
            position = position - 2
            Return tmpEntity
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:Read_SHAPE", ex)
        End Try
        '
        Return Nothing
    End Function

    Private Function Read_SOLID() As Typ_ENTITY
        Dim tmpPoint As TypeLib.unEdPoint
        '
        Try
            Dim tmpEntity As Typ_ENTITY = GetEntity(strValue)
            '
            For b As Integer = 0 To 3
                Dim pp As New TypeLib.unEdPoint
                tmpEntity.Vertexes.Add(pp)
            Next
            '
            Do
                ReadSequenceOfCodes()
                '
                If Read_CommonAttributes(tmpEntity) = False Then
                    '
                    If Object.Equals(Code, 10) OrElse Object.Equals(Code, 11) OrElse Object.Equals(Code, 12) OrElse Object.Equals(Code, 13) Then
                        tmpPoint = tmpEntity.Vertexes(Code - 10)
                        tmpPoint.X = Double.Parse(unEdImportMain.StringToNumber(strValue))
                        tmpEntity.Vertexes(Code - 10) = tmpPoint
                        If Object.Equals(Code, 12) Then
                            tmpPoint = tmpEntity.Vertexes(3)
                            tmpPoint.X = tmpEntity.Vertexes(2).X
                            tmpEntity.Vertexes(3) = tmpPoint
                        End If
                    ElseIf Object.Equals(Code, 20) OrElse Object.Equals(Code, 21) OrElse Object.Equals(Code, 22) OrElse Object.Equals(Code, 23) Then
                        tmpPoint = tmpEntity.Vertexes(Code - 20)
                        tmpPoint.Y = Double.Parse(unEdImportMain.StringToNumber(strValue))
                        tmpEntity.Vertexes(Code - 20) = tmpPoint
                        If Object.Equals(Code, 22) Then
                            tmpPoint = tmpEntity.Vertexes(3)
                            tmpPoint.Y = tmpEntity.Vertexes(2).Y
                            tmpEntity.Vertexes(3) = tmpPoint
                        End If
                    ElseIf Object.Equals(Code, 30) OrElse Object.Equals(Code, 31) OrElse Object.Equals(Code, 32) OrElse Object.Equals(Code, 33) Then
                        tmpPoint = tmpEntity.Vertexes(Code - 30)
                        tmpPoint.Z = Double.Parse(unEdImportMain.StringToNumber(strValue))
                        tmpEntity.Vertexes(Code - 30) = tmpPoint
                        If Object.Equals(Code, 32) Then
                            tmpPoint = tmpEntity.Vertexes(3)
                            tmpPoint.Z = tmpEntity.Vertexes(2).Z
                            tmpEntity.Vertexes(3) = tmpPoint
                        End If
                    End If
                End If
            Loop Until Code = 0
            '
            position = position - 2
            Return tmpEntity
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:Read_SOLID", ex)
        End Try
        '
        Return Nothing
    End Function

    Private Function Read_SPLINE() As Typ_ENTITY
        Dim tmpPoint As TypeLib.unEdPoint
        Dim i As Integer
        '
        Try
            Dim tmpEntity As Typ_ENTITY = GetEntity(strValue)
            '
            Do
                ReadSequenceOfCodes()
                '
                If Read_CommonAttributes(tmpEntity) = False Then
                    Select Case Code
                        Case 11
                            Dim firstpoint As New TypeLib.unEdPoint
                            tmpEntity.Vertexes.Add(firstpoint)
                            i = tmpEntity.Vertexes.Count - 1

                            tmpPoint = tmpEntity.Vertexes(i)
                            tmpPoint.X = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes(i) = tmpPoint
                        Case 21
                            tmpPoint = tmpEntity.Vertexes(i)
                            tmpPoint.Y = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes(i) = tmpPoint
                        Case 31
                            tmpPoint = tmpEntity.Vertexes(i)
                            tmpPoint.Z = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes(i) = tmpPoint
                            '
                        Case 40
                            'Knot Values usually set by DXF
                        Case 42
                            'List of control point weights
                        Case 70
                            Dim inttmp As Integer = CInt(strValue)
                            If inttmp <= 255 Then tmpEntity.flag = CByte(inttmp)
                            '
                            If (inttmp And 1) = 1 Then
                                tmpEntity.closed = True
                            Else
                                tmpEntity.closed = False
                            End If
                        Case Else

                    End Select
                End If
            Loop Until Code = 0
            '
            position = position - 2
            Return tmpEntity
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:Read_SPLINE", ex)
        End Try
        '
        Return Nothing
    End Function

    Private Function Read_TEXT() As Typ_ENTITY
        Dim tmpPoint As TypeLib.unEdPoint
        Dim bolIsMinimal As Boolean = False
        '
        Try
            Dim tmpEntity As Typ_ENTITY = GetEntity(strValue)
            '
            For b As Integer = 0 To 1
                Dim pp As New TypeLib.unEdPoint
                tmpEntity.Vertexes.Add(pp)
            Next
            '
            Do
                ReadSequenceOfCodes()
                '
                If Read_CommonAttributes(tmpEntity) = False Then
                    '
                    Select Case Code
                        Case 1
                            tmpEntity.text = strValue
                        Case 7
                            tmpEntity.TextStyleName = strValue
                        Case 10
                            tmpPoint = tmpEntity.Vertexes(0)
                            tmpPoint.X = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes(0) = tmpPoint
                        Case 20
                            tmpPoint = tmpEntity.Vertexes(0)
                            tmpPoint.Y = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes(0) = tmpPoint
                        Case 30
                            tmpPoint = tmpEntity.Vertexes(0)
                            tmpPoint.Z = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes(0) = tmpPoint
                        Case 11
                            bolIsMinimal = True
                            tmpPoint = tmpEntity.Vertexes(1)
                            tmpPoint.X = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes(1) = tmpPoint
                        Case 21
                            tmpPoint = tmpEntity.Vertexes(1)
                            tmpPoint.Y = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes(1) = tmpPoint
                        Case 31
                            tmpPoint = tmpEntity.Vertexes(1)
                            tmpPoint.Z = Double.Parse(unEdImportMain.StringToNumber(strValue))
                            tmpEntity.Vertexes(1) = tmpPoint
                        Case 40
                            tmpEntity.TextHeight = CSng(unEdImportMain.StringToNumber(strValue))
                        Case 41
                            tmpEntity.InsertXScale = CSng(unEdImportMain.StringToNumber(strValue))
                        Case 50
                            tmpEntity.angle = CSng(unEdImportMain.StringToNumber(strValue))
                        Case 51
                            tmpEntity.Angle2 = CSng(unEdImportMain.StringToNumber(strValue))
                        Case 71
                            tmpEntity.flag = CByte(strValue)
                        Case 72
                            If CInt(strValue) < 3 Then
                                tmpEntity.HorizAlignment = CInt(strValue)
                            Else
                                tmpEntity.HorizAlignment = StringAlignment.Center
                                tmpEntity.VertAlignment = StringAlignment.Far
                            End If
                        Case 73
                            Select Case CInt(strValue)
                                Case 0, 1
                                    tmpEntity.VertAlignment = StringAlignment.Far
                                Case 2
                                    tmpEntity.VertAlignment = StringAlignment.Center
                                Case 3
                                    tmpEntity.VertAlignment = StringAlignment.Near
                                Case Else
                            End Select
                    End Select
                End If
            Loop Until Code = 0
            '
            position = position - 2
            If bolIsMinimal = True Then
                If tmpEntity.Vertexes.Item(1).X <> 0.0# AndAlso tmpEntity.Vertexes.Item(1).Y <> 0.0# Then
                    tmpEntity.Vertexes.Item(0).Copy(tmpEntity.Vertexes.Item(1))
                End If
            Else
                tmpEntity.Vertexes.RemoveAt(1)
            End If
            Return tmpEntity
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:Read_TEXT", ex)
        End Try
        '
        Return Nothing
    End Function

    Private Function Read_TRACE() As Typ_ENTITY
        Dim tmpPoint As TypeLib.unEdPoint
        '
        Try
            Dim tmpEntity As Typ_ENTITY = GetEntity(strValue)
            '
            For b As Integer = 0 To 3
                Dim pp As New TypeLib.unEdPoint
                tmpEntity.Vertexes.Add(pp)
            Next
            '
            Do
                ReadSequenceOfCodes()
                '
                If Read_CommonAttributes(tmpEntity) = False Then
                    If Object.Equals(Code, 10) OrElse Object.Equals(Code, 11) OrElse Object.Equals(Code, 12) OrElse Object.Equals(Code, 13) Then
                        tmpPoint = tmpEntity.Vertexes(Code - 10)
                        tmpPoint.X = Double.Parse(unEdImportMain.StringToNumber(strValue))
                        tmpEntity.Vertexes(Code - 10) = tmpPoint
                    ElseIf Object.Equals(Code, 20) OrElse Object.Equals(Code, 21) OrElse Object.Equals(Code, 22) OrElse Object.Equals(Code, 23) Then
                        tmpPoint = tmpEntity.Vertexes(Code - 20)
                        tmpPoint.Y = Double.Parse(unEdImportMain.StringToNumber(strValue))
                        tmpEntity.Vertexes(Code - 20) = tmpPoint
                    ElseIf Object.Equals(Code, 30) OrElse Object.Equals(Code, 31) OrElse Object.Equals(Code, 32) OrElse Object.Equals(Code, 33) Then
                        tmpPoint = tmpEntity.Vertexes(Code - 30)
                        tmpPoint.Z = Double.Parse(unEdImportMain.StringToNumber(strValue))
                        tmpEntity.Vertexes(Code - 30) = tmpPoint
                    End If
                End If
            Loop Until Code = 0
            '
            position = position - 2
            Return tmpEntity
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:Read_TRACE", ex)
        End Try
        '
        Return Nothing
    End Function

    Private Function Read_ATTRIB_SEQENCE() As List(Of Typ_ENTITY)
        'Code = 0: strValue = ATTRIB
        'Code = 0: strValue = SEQEND
        'Formát této sekvence je stejný jako u objektu ATTDEF, u kterého ale neexistuje
        'Code 48 "Linetype Scale" a Code 66 "Attribute Fields Follow Flag".
        'Code 66 není, protože po načitání ATTRIB sekvence je následující sekvence SEQEND.
        '**Code 1 neexistuje a nahrazuje se Code 2
        Try
            Dim lstAttribEnity As List(Of Typ_ENTITY) = New List(Of Typ_ENTITY)
            Dim tmpEntity As Typ_ENTITY
            '
            Do
                If Code = 0 AndAlso String.Equals(strValue, "ATTRIB") = True Then
                    tmpEntity = Read_ATTDEF()
                    lstAttribEnity.Add(tmpEntity)
                Else
                    Exit Do
                End If
                'V tomto místě by měl být (code 0-string.Equals("SEQEND"))
                position = position + 2
            Loop Until String.Equals(strValue, "SEQEND")
            '
            Return lstAttribEnity
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:Read_ATTRIB_SEQENCE", ex)
        End Try
        Return Nothing
    End Function

    Private Function Read_VERTEX_SEQENCE(ByRef bulge_to_start_point As Single) As List(Of TypeLib.unEdPoint)
        Dim vertexes As List(Of TypeLib.unEdPoint)
        Dim bulge_to_next_point As Single
        Dim last_bulge As Single
        '
        Try
            vertexes = New List(Of TypeLib.unEdPoint)
            bulge_to_next_point = 0.0F
            last_bulge = 0.0F
            Do
                If Code = 0 AndAlso String.Equals(strValue, "VERTEX") = True Then
                    bulge_to_next_point = 0.0F
                    Dim tmpPoint As TypeLib.unEdPoint = Read_VERTEX(bulge_to_next_point)
                    If last_bulge <> 0.0F Then
                        'Náčrt uzlů PolyLine v případě existence bulge <> 0
                        Dim tmpVerts As List(Of TypeLib.unEdPoint) = GetPointsOfBulge(vertexes.Item(vertexes.Count - 1), tmpPoint, last_bulge)
                        For b As Integer = 1 To tmpVerts.Count - 2
                            vertexes.Add(tmpVerts.Item(b))
                        Next
                    End If
                    vertexes.Add(tmpPoint)
                    last_bulge = bulge_to_next_point
                Else
                    Exit Do
                End If
                '
            Loop Until String.Equals(strValue, "SEQEND")
            bulge_to_start_point = last_bulge
            Return vertexes
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:Read_VERTEX_SEQENCE", ex)
        End Try
        Return Nothing
    End Function

    Private Function Read_VERTEX(ByRef bulge_to_next_point As Single) As TypeLib.unEdPoint
        '
        Dim tmpPoint As New TypeLib.unEdPoint
        '
        Try
            bulge_to_next_point = 0.0F
            Do
                ReadSequenceOfCodes()
                '
                Select Case Code
                    Case 10
                        tmpPoint.X = Double.Parse(unEdImportMain.StringToNumber(strValue))
                    Case 20
                        tmpPoint.Y = Double.Parse(unEdImportMain.StringToNumber(strValue))
                    Case 30
                        tmpPoint.Z = Double.Parse(unEdImportMain.StringToNumber(strValue))
                    Case 42
                        bulge_to_next_point = Single.Parse(unEdImportMain.StringToNumber(strValue))
                End Select
            Loop Until Code = 0
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:Read_VERTEX", ex)
        End Try
        '
        Return tmpPoint
    End Function

    Private Function Read_CommonAttributes(ByRef tmpEntity As Typ_ENTITY) As Boolean
        Dim bolResult As Boolean = True
        '
        Try
            If Not (Object.Equals(Code, 5)) Then
                If Object.Equals(Code, 6) Then
                    tmpEntity.LineType = strValue
                ElseIf Object.Equals(Code, 8) Then
                    tmpEntity.LayerName = strValue
                    'Conversion layer attributes to entity ?
                    For i As Integer = 0 To DXF_LAYERS.Count - 1
                        If String.Equals(tmpEntity.LayerName, DXF_LAYERS.Item(i).name) = True Then
                            tmpEntity.color = DXF_LAYERS.Item(i).color
                            tmpEntity.color_index = DXF_LAYERS.Item(i).color_index
                            tmpEntity.LineThickness = DXF_LAYERS.Item(i).lineweight
                            tmpEntity.LineType = DXF_LAYERS.Item(i).linetype
                            tmpEntity.visible = DXF_LAYERS.Item(i).visible
                            Exit For
                        End If
                    Next
                ElseIf Object.Equals(Code, 39) Then     '39th on the contrary of 370th is not standard constant
                    tmpEntity.LineThickness = CSng(unEdImportMain.StringToNumber(strValue))
                ElseIf Object.Equals(Code, 48) Then
                    '??Linetype Scale (DXF: correct in DIMENSION)
                ElseIf Object.Equals(Code, 60) Then
                    tmpEntity.visible = CBool(IIf(strValue = "0", True, False))
                ElseIf Object.Equals(Code, 62) Then
                    tmpEntity.color_index = CInt(strValue)
                    If String.Equals(strValue.ToUpper, "BYLAYER") = False AndAlso String.Equals(strValue, "256") = False Then
                        '
                        tmpEntity.color = ReturnRGBColor(tmpEntity.color_index)
                    End If
                ElseIf Object.Equals(Code, 67) Then
                    '?? = Objekty v prostoru
                ElseIf Object.Equals(Code, 100) Then
                    'Code 100 Subclass marker (DXF: text value AcDbEntity)
                ElseIf Object.Equals(Code, 370) Then
                    tmpEntity.LineThickness = CSng(unEdImportMain.StringToNumber(strValue))
                Else
                    bolResult = False
                End If
            End If

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:Read_CommonAttributes", ex)
        End Try
        Return bolResult
    End Function

#End Region

    Private Function ReadThisEntityOrNot(ByVal tmpEntity As String) As Boolean
        Dim bolResult As Boolean = False
        Dim StringsArr() As String = {"3DFACE", "ARC", "ATTDEF", "ATTRIB", "CIRCLE", "ELLIPSE", "INSERT", "LINE", "LWPOLYLINE", "MLINE", "MTEXT", "POINT", "POLYLINE", "SHAPE", "SOLID", "SPLINE", "TEXT", "TRACE"}
        Try
            For m As Integer = 0 To StringsArr.Length - 1
                If tmpEntity = StringsArr(m) Then
                    bolResult = True
                    Exit For
                End If
            Next

        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:ReadThisEntityOrNot", ex)
        End Try
        '
        Return bolResult
    End Function

    Private Sub NullEntity(ByRef tmpEntity As Typ_ENTITY)
        '
        Try
            tmpEntity.Vertexes.Clear()
            tmpEntity.visible = True
            tmpEntity.closed = False
            tmpEntity.LayerName = String.Empty
            tmpEntity.color = 0
            tmpEntity.LineType = String.Empty
            tmpEntity.LineThickness = 0.0F
            tmpEntity.Elevation = 0.0#
            tmpEntity.radius = 0.0F
            tmpEntity.TextStyleName = "Arial Narrow"
            tmpEntity.text = String.Empty
            tmpEntity.TextHeight = 0.0F
            tmpEntity.HorizAlignment = StringAlignment.Near
            tmpEntity.VertAlignment = StringAlignment.Far
            tmpEntity.Tag = String.Empty
            tmpEntity.angle = 0.0F
            tmpEntity.Angle2 = 0.0F
            tmpEntity.InsertBlockName = String.Empty
            tmpEntity.InsertXScale = 1.0F
            tmpEntity.InsertYScale = 1.0F
            tmpEntity.InsertZScale = 1.0F
            tmpEntity.InsertColumnCount = 1
            tmpEntity.InsertRowCount = 1
            tmpEntity.InsertColumnSpacing = 1.0F
            tmpEntity.InsertRowSpacing = 1.0F
            tmpEntity.flag = 0
            tmpEntity.InsertEntity_ListOfAttribEntity.Clear()
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:NullEntity", ex)
        End Try
    End Sub

    Private Sub CopyEntity(ByRef TargetEntity As Typ_ENTITY, ByVal SourceEntity As Typ_ENTITY)
        Try
            TargetEntity.Vertexes.Clear()
            If SourceEntity.Vertexes.Count > 0 Then
                For v As Integer = 0 To SourceEntity.Vertexes.Count - 1
                    TargetEntity.Vertexes.Add(New TypeLib.unEdPoint(SourceEntity.Vertexes.Item(v)))
                Next
            End If
            TargetEntity.type = SourceEntity.type
            TargetEntity.visible = SourceEntity.visible
            TargetEntity.closed = SourceEntity.closed
            TargetEntity.LayerName = SourceEntity.LayerName
            TargetEntity.color = SourceEntity.color
            TargetEntity.LineType = SourceEntity.LineType
            TargetEntity.LineThickness = SourceEntity.LineThickness
            TargetEntity.Elevation = SourceEntity.Elevation
            TargetEntity.radius = SourceEntity.radius
            TargetEntity.TextStyleName = SourceEntity.TextStyleName
            TargetEntity.text = SourceEntity.text
            TargetEntity.TextHeight = SourceEntity.TextHeight
            TargetEntity.HorizAlignment = SourceEntity.HorizAlignment
            TargetEntity.VertAlignment = SourceEntity.VertAlignment
            TargetEntity.Tag = SourceEntity.Tag
            TargetEntity.angle = SourceEntity.angle
            TargetEntity.Angle2 = SourceEntity.Angle2
            TargetEntity.InsertBlockName = SourceEntity.InsertBlockName
            TargetEntity.InsertXScale = SourceEntity.InsertXScale
            TargetEntity.InsertYScale = SourceEntity.InsertYScale
            TargetEntity.InsertZScale = SourceEntity.InsertZScale
            TargetEntity.InsertColumnCount = SourceEntity.InsertColumnCount
            TargetEntity.InsertRowCount = SourceEntity.InsertRowCount
            TargetEntity.InsertColumnSpacing = SourceEntity.InsertColumnSpacing
            TargetEntity.InsertRowSpacing = SourceEntity.InsertRowSpacing
            TargetEntity.flag = SourceEntity.flag
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:NullEntity", ex)
        End Try
    End Sub

    Private Function GetEntity(ByVal entity_type As String) As Typ_ENTITY
        Dim tmpEntity As New Typ_ENTITY
        tmpEntity.Vertexes = New List(Of TypeLib.unEdPoint)
        tmpEntity.InsertEntity_ListOfAttribEntity = New List(Of Typ_ENTITY)
        NullEntity(tmpEntity)
        tmpEntity.type = entity_type
        Return tmpEntity
    End Function

    Private Function SetBlockToEntity(ByRef ParentEntity As Typ_ENTITY, ByRef InsertBlock As Typ_BLOCK) As Integer
        Dim intReturn As Integer = 0
        '
        Try
            If DXF_BLOCKS.Count > 0 Then
                Dim intCount As Integer = DXF_BLOCKS.Count - 1
                For i As Integer = 0 To intCount
                    If String.Equals(DXF_BLOCKS.Item(i).name, ParentEntity.InsertBlockName) = True Then
                        InsertBlock.name = DXF_BLOCKS.Item(i).name
                        InsertBlock.TypeFlag = DXF_BLOCKS.Item(i).TypeFlag
                        InsertBlock.BasePoint.Copy(DXF_BLOCKS.Item(i).BasePoint)
                        InsertBlock.Entities.Clear()
                        '
                        If DXF_BLOCKS.Item(i).Entities.Count > 0 Then
                            For b As Integer = 0 To DXF_BLOCKS.Item(i).Entities.Count - 1
                                Dim tmpEntity As New Typ_ENTITY
                                tmpEntity.Vertexes = New List(Of TypeLib.unEdPoint)
                                CopyEntity(tmpEntity, DXF_BLOCKS.Item(i).Entities.Item(b))
                                ' An ATTDEF keeps its tag, which GetListOfEntitiesFromBlock matches
                                ' with the tags of the insert's ATTRIB values.
                                If Not String.Equals(tmpEntity.type, "ATTDEF") Then tmpEntity.Tag = ParentEntity.Tag
                                tmpEntity.InsertBlockName = ParentEntity.InsertBlockName
                                InsertBlock.Entities.Add(tmpEntity)
                            Next
                        End If
                        intReturn = i
                        Exit For
                    End If
                Next
                If intReturn <= intCount Then
                    ' BasePoint becomes the insertion point less the block's own base point, scaled.
                    ' GetListOfEntitiesFromBlock then adds it to every scaled vertex, so the base
                    ' point lands on the insertion point.
                    InsertBlock.BasePoint.X = ParentEntity.Vertexes(0).X - InsertBlock.BasePoint.X * ParentEntity.InsertXScale
                    InsertBlock.BasePoint.Y = ParentEntity.Vertexes(0).Y - InsertBlock.BasePoint.Y * ParentEntity.InsertYScale
                    InsertBlock.BasePoint.Z = ParentEntity.Vertexes(0).Z - InsertBlock.BasePoint.Z * ParentEntity.InsertZScale
                End If
            End If
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:SetBlockToEntity", ex)
        End Try
        Return intReturn
    End Function

    Private Function GetListOfEntitiesFromBlock(ByVal tmpEntity As Typ_ENTITY, ByVal tmpBlock As Typ_BLOCK) As List(Of Typ_ENTITY)
        Dim tmpEnt As Typ_ENTITY
        Dim lstResult As New List(Of Typ_ENTITY)
        '
        Try
            If tmpBlock.Entities.Count > 0 Then
                Dim int_count_attrib As Integer = tmpEntity.InsertEntity_ListOfAttribEntity.Count
                For e As Integer = 0 To tmpBlock.Entities.Count - 1
                    tmpEnt = tmpBlock.Entities.Item(e)
                    If String.Equals(tmpEnt.type, "INSERT") = False Then
                        tmpEnt.InsertBlockName = tmpEntity.InsertBlockName
                        tmpEnt.Tag = tmpEntity.Tag
                        If String.Equals(tmpEnt.LineType.ToUpper, "BYBLOCK") = True Then
                            tmpEnt.LineType = tmpEntity.LineType
                        End If
                        If Object.Equals(tmpEnt.color, 0) Then
                            tmpEnt.color = tmpEntity.color
                        End If
                        tmpEnt.LayerName = tmpEntity.LayerName
                        '
                        If tmpEnt.LineThickness < 0 Then
                            Select Case tmpEnt.LineThickness
                                Case -1
                                    For lh As Integer = 0 To DXF_LAYERS.Count - 1
                                        If String.Equals(tmpEntity.LayerName, DXF_LAYERS.Item(lh).name) Then
                                            tmpEnt.LineThickness = DXF_LAYERS.Item(lh).lineweight
                                            Exit For
                                        End If
                                    Next
                                Case -2
                                    tmpEnt.LineThickness = tmpEntity.LineThickness
                                Case Else
                                    tmpEnt.LineThickness = 10.0F
                            End Select
                        End If
                    End If
                    '
                    For ll As Integer = 0 To tmpBlock.Entities.Item(e).Vertexes.Count - 1
                        ' The vertex is placed as BasePoint + vertex × scale, writing into the
                        ' copied point objects. Example: insertion (100, 50), block base (2, 3), X
                        ' and Y scale 2, block vertex (1, 1) gives X = 96 + 2 = 98 and Y = 44 +
                        ' 2 = 46.
                        tmpEnt.Vertexes(ll).X = tmpBlock.BasePoint.X + tmpEnt.Vertexes(ll).X * tmpEntity.InsertXScale
                        tmpEnt.Vertexes(ll).Y = tmpBlock.BasePoint.Y + tmpEnt.Vertexes(ll).Y * tmpEntity.InsertYScale
                        tmpEnt.Vertexes(ll).Z = tmpBlock.BasePoint.Z + tmpEnt.Vertexes(ll).Z * tmpEntity.InsertZScale
                    Next
                    tmpEnt.radius = tmpEnt.radius * tmpEntity.InsertXScale
                    '
                    If String.Equals(tmpEnt.type, "ATTDEF") AndAlso int_count_attrib > 0 Then
                        For a As Integer = 0 To int_count_attrib - 1
                            If String.Equals(tmpBlock.Entities.Item(e).Tag, tmpEntity.InsertEntity_ListOfAttribEntity.Item(a).Tag) Then
                                tmpEnt.type = "ATTRIB"
                                tmpEnt.text = tmpEntity.InsertEntity_ListOfAttribEntity.Item(a).text
                                ' The value stands where the file's ATTRIB puts it, already placed
                                ' and turned, as ATTRIB entities are drawn without the block's turn.
                                tmpEnt.Vertexes = tmpEntity.InsertEntity_ListOfAttribEntity.Item(a).Vertexes
                                tmpEnt.angle = tmpEntity.InsertEntity_ListOfAttribEntity.Item(a).angle
                                Exit For
                            End If
                        Next
                    End If
                    lstResult.Add(tmpEnt)
                Next
            End If
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:GetListOfEntitiesFromBlock", ex)
        End Try
        Return lstResult
    End Function

    Private Function ReturnRGBColor(ByVal DXFCode As Integer) As Integer
        Dim prColor As Color
        '
        Try
            Select Case DXFCode
                Case 0  'BLACK
                    prColor = Color.FromArgb(255, 0, 0, 0)
                Case 1  'RED
                    prColor = Color.FromArgb(255, 255, 0, 0)
                Case 2  'YELLOW
                    prColor = Color.FromArgb(255, 255, 255, 0)
                Case 3  'GREEN
                    prColor = Color.FromArgb(255, 0, 255, 0)
                Case 4  'CYAN
                    prColor = Color.FromArgb(255, 0, 255, 255)
                Case 5  'BLUE
                    prColor = Color.FromArgb(255, 0, 0, 255)
                Case 6  'MAGENTA
                    prColor = Color.FromArgb(255, 255, 0, 255)
                Case 7  'BLACK ?
                    prColor = Color.Black
                Case 8
                    prColor = Color.FromArgb(255, 65, 65, 65)
                Case 9
                    prColor = Color.FromArgb(255, 128, 128, 128)
                Case 10
                    prColor = Color.FromArgb(255, 255, 0, 0)
                Case 11
                    prColor = Color.FromArgb(255, 255, 170, 170)
                Case 12
                    prColor = Color.FromArgb(255, 189, 0, 0)
                Case 13
                    prColor = Color.FromArgb(255, 189, 126, 126)
                Case 14
                    prColor = Color.FromArgb(255, 129, 0, 0)
                Case 15
                    prColor = Color.FromArgb(255, 129, 86, 86)
                Case 16
                    prColor = Color.FromArgb(255, 104, 0, 0)
                Case 17
                    prColor = Color.FromArgb(255, 104, 69, 69)
                Case 18
                    prColor = Color.FromArgb(255, 79, 0, 0)
                Case 19
                    prColor = Color.FromArgb(255, 79, 53, 53)
                Case 20
                    prColor = Color.FromArgb(255, 255, 63, 0)
                Case 21
                    prColor = Color.FromArgb(255, 255, 191, 170)
                Case 22
                    prColor = Color.FromArgb(255, 189, 46, 0)
                Case 23
                    prColor = Color.FromArgb(255, 189, 141, 126)
                Case 24
                    prColor = Color.FromArgb(255, 129, 31, 0)
                Case 25
                    prColor = Color.FromArgb(255, 129, 96, 86)
                Case 26
                    prColor = Color.FromArgb(255, 104, 25, 0)
                Case 27
                    prColor = Color.FromArgb(255, 104, 78, 69)
                Case 28
                    prColor = Color.FromArgb(255, 79, 19, 0)
                Case 29
                    prColor = Color.FromArgb(255, 79, 59, 53)
                Case 30
                    prColor = Color.FromArgb(255, 255, 127, 0)
                Case 31
                    prColor = Color.FromArgb(255, 255, 212, 170)
                Case 32
                    prColor = Color.FromArgb(255, 189, 94, 0)
                Case 33
                    prColor = Color.FromArgb(255, 189, 157, 126)
                Case 34
                    prColor = Color.FromArgb(255, 129, 64, 0)
                Case 35
                    prColor = Color.FromArgb(255, 129, 107, 86)
                Case 36
                    prColor = Color.FromArgb(255, 104, 52, 0)
                Case 37
                    prColor = Color.FromArgb(255, 104, 86, 69)
                Case 38
                    prColor = Color.FromArgb(255, 79, 39, 0)
                Case 39
                    prColor = Color.FromArgb(255, 79, 66, 53)
                Case 40
                    prColor = Color.FromArgb(255, 255, 191, 0)
                Case 41
                    prColor = Color.FromArgb(255, 255, 234, 170)
                Case 42
                    prColor = Color.FromArgb(255, 189, 141, 0)
                Case 43
                    prColor = Color.FromArgb(255, 189, 173, 126)
                Case 44
                    prColor = Color.FromArgb(255, 129, 96, 0)
                Case 45
                    prColor = Color.FromArgb(255, 129, 118, 86)
                Case 46
                    prColor = Color.FromArgb(255, 104, 78, 0)
                Case 47
                    prColor = Color.FromArgb(255, 104, 95, 69)
                Case 48
                    prColor = Color.FromArgb(255, 79, 59, 0)
                Case 49
                    prColor = Color.FromArgb(255, 79, 73, 53)
                Case 50
                    prColor = Color.FromArgb(255, 255, 255, 0)
                Case 51
                    prColor = Color.FromArgb(255, 255, 255, 170)
                Case 52
                    prColor = Color.FromArgb(255, 189, 189, 0)
                Case 53
                    prColor = Color.FromArgb(255, 189, 189, 126)
                Case 54
                    prColor = Color.FromArgb(255, 129, 129, 0)
                Case 55
                    prColor = Color.FromArgb(255, 129, 129, 86)
                Case 56
                    prColor = Color.FromArgb(255, 104, 104, 0)
                Case 57
                    prColor = Color.FromArgb(255, 104, 104, 69)
                Case 58
                    prColor = Color.FromArgb(255, 79, 79, 0)
                Case 59
                    prColor = Color.FromArgb(255, 79, 79, 53)
                Case 60
                    prColor = Color.FromArgb(255, 191, 255, 0)
                Case 61
                    prColor = Color.FromArgb(255, 234, 255, 170)
                Case 62
                    prColor = Color.FromArgb(255, 141, 189, 0)
                Case 63
                    prColor = Color.FromArgb(255, 173, 189, 126)
                Case 64
                    prColor = Color.FromArgb(255, 96, 129, 0)
                Case 65
                    prColor = Color.FromArgb(255, 118, 129, 86)
                Case 66
                    prColor = Color.FromArgb(255, 78, 104, 0)
                Case 67
                    prColor = Color.FromArgb(255, 95, 104, 69)
                Case 68
                    prColor = Color.FromArgb(255, 59, 79, 0)
                Case 69
                    prColor = Color.FromArgb(255, 73, 79, 53)
                Case 70
                    prColor = Color.FromArgb(255, 127, 255, 0)
                Case 71
                    prColor = Color.FromArgb(255, 212, 255, 170)
                Case 72
                    prColor = Color.FromArgb(255, 94, 189, 0)
                Case 73
                    prColor = Color.FromArgb(255, 157, 189, 126)
                Case 74
                    prColor = Color.FromArgb(255, 64, 129, 0)
                Case 75
                    prColor = Color.FromArgb(255, 107, 129, 86)
                Case 76
                    prColor = Color.FromArgb(255, 52, 104, 0)
                Case 77
                    prColor = Color.FromArgb(255, 86, 104, 69)
                Case 78
                    prColor = Color.FromArgb(255, 39, 79, 0)
                Case 79
                    prColor = Color.FromArgb(255, 66, 79, 53)
                Case 80
                    prColor = Color.FromArgb(255, 63, 255, 0)
                Case 81
                    prColor = Color.FromArgb(255, 191, 255, 170)
                Case 82
                    prColor = Color.FromArgb(255, 46, 189, 0)
                Case 83
                    prColor = Color.FromArgb(255, 141, 189, 126)
                Case 84
                    prColor = Color.FromArgb(255, 31, 129, 0)
                Case 85
                    prColor = Color.FromArgb(255, 96, 129, 86)
                Case 86
                    prColor = Color.FromArgb(255, 25, 104, 0)
                Case 87
                    prColor = Color.FromArgb(255, 78, 104, 69)
                Case 88
                    prColor = Color.FromArgb(255, 19, 79, 0)
                Case 89
                    prColor = Color.FromArgb(255, 59, 79, 53)
                Case 90
                    prColor = Color.FromArgb(255, 0, 255, 0)
                Case 91
                    prColor = Color.FromArgb(255, 170, 255, 170)
                Case 92
                    prColor = Color.FromArgb(255, 0, 189, 0)
                Case 93
                    prColor = Color.FromArgb(255, 126, 189, 126)
                Case 94
                    prColor = Color.FromArgb(255, 0, 129, 0)
                Case 95
                    prColor = Color.FromArgb(255, 86, 129, 86)
                Case 96
                    prColor = Color.FromArgb(255, 0, 104, 0)
                Case 97
                    prColor = Color.FromArgb(255, 69, 104, 69)
                Case 98
                    prColor = Color.FromArgb(255, 0, 79, 0)
                Case 99
                    prColor = Color.FromArgb(255, 53, 79, 53)
                Case 100
                    prColor = Color.FromArgb(255, 0, 255, 63)
                Case 101
                    prColor = Color.FromArgb(255, 170, 255, 191)
                Case 102
                    prColor = Color.FromArgb(255, 0, 189, 46)
                Case 103
                    prColor = Color.FromArgb(255, 126, 189, 141)
                Case 104
                    prColor = Color.FromArgb(255, 0, 129, 31)
                Case 105
                    prColor = Color.FromArgb(255, 86, 129, 96)
                Case 106
                    prColor = Color.FromArgb(255, 0, 104, 25)
                Case 107
                    prColor = Color.FromArgb(255, 69, 104, 78)
                Case 108
                    prColor = Color.FromArgb(255, 0, 79, 19)
                Case 109
                    prColor = Color.FromArgb(255, 53, 79, 59)
                Case 110
                    prColor = Color.FromArgb(255, 0, 255, 127)
                Case 111
                    prColor = Color.FromArgb(255, 170, 255, 212)
                Case 112
                    prColor = Color.FromArgb(255, 0, 189, 94)
                Case 113
                    prColor = Color.FromArgb(255, 126, 189, 157)
                Case 114
                    prColor = Color.FromArgb(255, 0, 129, 64)
                Case 115
                    prColor = Color.FromArgb(255, 86, 129, 107)
                Case 116
                    prColor = Color.FromArgb(255, 0, 104, 52)
                Case 117
                    prColor = Color.FromArgb(255, 69, 104, 86)
                Case 118
                    prColor = Color.FromArgb(255, 0, 79, 39)
                Case 119
                    prColor = Color.FromArgb(255, 53, 79, 66)
                Case 120
                    prColor = Color.FromArgb(255, 0, 255, 191)
                Case 121
                    prColor = Color.FromArgb(255, 170, 255, 234)
                Case 122
                    prColor = Color.FromArgb(255, 0, 189, 141)
                Case 123
                    prColor = Color.FromArgb(255, 126, 189, 173)
                Case 124
                    prColor = Color.FromArgb(255, 0, 129, 96)
                Case 125
                    prColor = Color.FromArgb(255, 86, 129, 118)
                Case 126
                    prColor = Color.FromArgb(255, 0, 104, 78)
                Case 127
                    prColor = Color.FromArgb(255, 69, 104, 95)
                Case 128
                    prColor = Color.FromArgb(255, 0, 79, 59)
                Case 129
                    prColor = Color.FromArgb(255, 53, 79, 73)
                Case 130
                    prColor = Color.FromArgb(255, 0, 255, 255)
                Case 131
                    prColor = Color.FromArgb(255, 170, 255, 255)
                Case 132
                    prColor = Color.FromArgb(255, 0, 189, 189)
                Case 133
                    prColor = Color.FromArgb(255, 126, 189, 189)
                Case 134
                    prColor = Color.FromArgb(255, 0, 129, 129)
                Case 135
                    prColor = Color.FromArgb(255, 86, 129, 129)
                Case 136
                    prColor = Color.FromArgb(255, 0, 104, 104)
                Case 137
                    prColor = Color.FromArgb(255, 69, 104, 104)
                Case 138
                    prColor = Color.FromArgb(255, 0, 79, 79)
                Case 139
                    prColor = Color.FromArgb(255, 53, 79, 79)
                Case 140
                    prColor = Color.FromArgb(255, 0, 191, 255)
                Case 141
                    prColor = Color.FromArgb(255, 170, 234, 255)
                Case 142
                    prColor = Color.FromArgb(255, 0, 141, 189)
                Case 143
                    prColor = Color.FromArgb(255, 126, 173, 189)
                Case 144
                    prColor = Color.FromArgb(255, 0, 96, 129)
                Case 145
                    prColor = Color.FromArgb(255, 86, 118, 129)
                Case 146
                    prColor = Color.FromArgb(255, 0, 78, 104)
                Case 147
                    prColor = Color.FromArgb(255, 69, 95, 104)
                Case 148
                    prColor = Color.FromArgb(255, 0, 59, 79)
                Case 149
                    prColor = Color.FromArgb(255, 53, 73, 79)
                Case 150
                    prColor = Color.FromArgb(255, 0, 127, 255)
                Case 151
                    prColor = Color.FromArgb(255, 170, 212, 255)
                Case 152
                    prColor = Color.FromArgb(255, 0, 94, 189)
                Case 153
                    prColor = Color.FromArgb(255, 126, 157, 189)
                Case 154
                    prColor = Color.FromArgb(255, 0, 64, 129)
                Case 155
                    prColor = Color.FromArgb(255, 86, 107, 129)
                Case 156
                    prColor = Color.FromArgb(255, 0, 52, 104)
                Case 157
                    prColor = Color.FromArgb(255, 69, 86, 104)
                Case 158
                    prColor = Color.FromArgb(255, 0, 39, 79)
                Case 159
                    prColor = Color.FromArgb(255, 53, 66, 79)
                Case 160
                    prColor = Color.FromArgb(255, 0, 63, 255)
                Case 161
                    prColor = Color.FromArgb(255, 170, 191, 255)
                Case 162
                    prColor = Color.FromArgb(255, 0, 46, 189)
                Case 163
                    prColor = Color.FromArgb(255, 126, 141, 189)
                Case 164
                    prColor = Color.FromArgb(255, 0, 31, 129)
                Case 165
                    prColor = Color.FromArgb(255, 86, 96, 129)
                Case 166
                    prColor = Color.FromArgb(255, 0, 25, 104)
                Case 167
                    prColor = Color.FromArgb(255, 69, 78, 104)
                Case 168
                    prColor = Color.FromArgb(255, 0, 19, 79)
                Case 169
                    prColor = Color.FromArgb(255, 53, 59, 79)
                Case 170
                    prColor = Color.FromArgb(255, 0, 0, 255)
                Case 171
                    prColor = Color.FromArgb(255, 170, 170, 255)
                Case 172
                    prColor = Color.FromArgb(255, 0, 0, 189)
                Case 173
                    prColor = Color.FromArgb(255, 126, 126, 189)
                Case 174
                    prColor = Color.FromArgb(255, 0, 0, 129)
                Case 175
                    prColor = Color.FromArgb(255, 86, 86, 129)
                Case 176
                    prColor = Color.FromArgb(255, 0, 0, 104)
                Case 177
                    prColor = Color.FromArgb(255, 69, 69, 104)
                Case 178
                    prColor = Color.FromArgb(255, 0, 0, 79)
                Case 179
                    prColor = Color.FromArgb(255, 53, 53, 79)
                Case 180
                    prColor = Color.FromArgb(255, 63, 0, 255)
                Case 181
                    prColor = Color.FromArgb(255, 191, 170, 255)
                Case 182
                    prColor = Color.FromArgb(255, 46, 0, 189)
                Case 183
                    prColor = Color.FromArgb(255, 141, 126, 189)
                Case 184
                    prColor = Color.FromArgb(255, 31, 0, 129)
                Case 185
                    prColor = Color.FromArgb(255, 96, 86, 129)
                Case 186
                    prColor = Color.FromArgb(255, 25, 0, 104)
                Case 187
                    prColor = Color.FromArgb(255, 78, 69, 104)
                Case 188
                    prColor = Color.FromArgb(255, 19, 0, 79)
                Case 189
                    prColor = Color.FromArgb(255, 59, 53, 79)
                Case 190
                    prColor = Color.FromArgb(255, 127, 0, 255)
                Case 191
                    prColor = Color.FromArgb(255, 212, 170, 255)
                Case 192
                    prColor = Color.FromArgb(255, 94, 0, 189)
                Case 193
                    prColor = Color.FromArgb(255, 157, 126, 189)
                Case 194
                    prColor = Color.FromArgb(255, 64, 0, 129)
                Case 195
                    prColor = Color.FromArgb(255, 107, 86, 129)
                Case 196
                    prColor = Color.FromArgb(255, 52, 0, 104)
                Case 197
                    prColor = Color.FromArgb(255, 86, 69, 104)
                Case 198
                    prColor = Color.FromArgb(255, 39, 0, 79)
                Case 199
                    prColor = Color.FromArgb(255, 66, 53, 79)
                Case 200
                    prColor = Color.FromArgb(255, 191, 0, 255)
                Case 201
                    prColor = Color.FromArgb(255, 234, 170, 255)
                Case 202
                    prColor = Color.FromArgb(255, 141, 0, 189)
                Case 203
                    prColor = Color.FromArgb(255, 173, 126, 189)
                Case 204
                    prColor = Color.FromArgb(255, 96, 0, 129)
                Case 205
                    prColor = Color.FromArgb(255, 118, 86, 129)
                Case 206
                    prColor = Color.FromArgb(255, 78, 0, 104)
                Case 207
                    prColor = Color.FromArgb(255, 95, 69, 104)
                Case 208
                    prColor = Color.FromArgb(255, 59, 0, 79)
                Case 209
                    prColor = Color.FromArgb(255, 73, 53, 79)
                Case 210
                    prColor = Color.FromArgb(255, 255, 0, 255)
                Case 211
                    prColor = Color.FromArgb(255, 255, 170, 255)
                Case 212
                    prColor = Color.FromArgb(255, 189, 0, 189)
                Case 213
                    prColor = Color.FromArgb(255, 189, 126, 189)
                Case 214
                    prColor = Color.FromArgb(255, 129, 0, 129)
                Case 215
                    prColor = Color.FromArgb(255, 129, 86, 129)
                Case 216
                    prColor = Color.FromArgb(255, 104, 0, 104)
                Case 217
                    prColor = Color.FromArgb(255, 104, 69, 104)
                Case 218
                    prColor = Color.FromArgb(255, 79, 0, 79)
                Case 219
                    prColor = Color.FromArgb(255, 79, 53, 79)
                Case 220
                    prColor = Color.FromArgb(255, 255, 0, 191)
                Case 221
                    prColor = Color.FromArgb(255, 255, 170, 234)
                Case 222
                    prColor = Color.FromArgb(255, 189, 0, 141)
                Case 223
                    prColor = Color.FromArgb(255, 189, 126, 173)
                Case 224
                    prColor = Color.FromArgb(255, 129, 0, 96)
                Case 225
                    prColor = Color.FromArgb(255, 129, 86, 118)
                Case 226
                    prColor = Color.FromArgb(255, 104, 0, 78)
                Case 227
                    prColor = Color.FromArgb(255, 104, 69, 95)
                Case 228
                    prColor = Color.FromArgb(255, 79, 0, 59)
                Case 229
                    prColor = Color.FromArgb(255, 79, 53, 73)
                Case 230
                    prColor = Color.FromArgb(255, 255, 0, 127)
                Case 231
                    prColor = Color.FromArgb(255, 255, 170, 212)
                Case 232
                    prColor = Color.FromArgb(255, 189, 0, 94)
                Case 233
                    prColor = Color.FromArgb(255, 189, 126, 157)
                Case 234
                    prColor = Color.FromArgb(255, 129, 0, 64)
                Case 235
                    prColor = Color.FromArgb(255, 129, 86, 107)
                Case 236
                    prColor = Color.FromArgb(255, 104, 0, 52)
                Case 237
                    prColor = Color.FromArgb(255, 104, 69, 86)
                Case 238
                    prColor = Color.FromArgb(255, 79, 0, 39)
                Case 239
                    prColor = Color.FromArgb(255, 79, 53, 66)
                Case 240
                    prColor = Color.FromArgb(255, 255, 0, 63)
                Case 241
                    prColor = Color.FromArgb(255, 255, 170, 191)
                Case 242
                    prColor = Color.FromArgb(255, 189, 0, 46)
                Case 243
                    prColor = Color.FromArgb(255, 189, 126, 141)
                Case 244
                    prColor = Color.FromArgb(255, 129, 0, 31)
                Case 245
                    prColor = Color.FromArgb(255, 129, 86, 96)
                Case 246
                    prColor = Color.FromArgb(255, 104, 0, 25)
                Case 247
                    prColor = Color.FromArgb(255, 104, 69, 78)
                Case 248
                    prColor = Color.FromArgb(255, 79, 0, 19)
                Case 249
                    prColor = Color.FromArgb(255, 79, 53, 59)
                Case 250
                    prColor = Color.FromArgb(255, 51, 51, 51)
                Case 251
                    prColor = Color.FromArgb(255, 80, 80, 80)
                Case 252
                    prColor = Color.FromArgb(255, 105, 105, 105)
                Case 253
                    prColor = Color.FromArgb(255, 130, 130, 130)
                Case 254
                    prColor = Color.FromArgb(255, 190, 190, 190)
                Case 255
                    prColor = Color.Black
            End Select
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:ReturnRGBColor", ex)
        End Try
        '
        Return System.Drawing.ColorTranslator.ToWin32(prColor)
    End Function

    Private Function ReturnDXFVersion(ByVal tmpStr As String) As Integer
        Dim intReturn As Integer = 0
        '
        Try
            If tmpStr.Contains(".") = True Then
                tmpStr = tmpStr.Substring(2, 1)
                If Integer.TryParse(tmpStr, intReturn) = False Then intReturn = 0
            Else
                Select Case tmpStr
                    Case "AC1001"
                        intReturn = 2
                    Case "AC1002"
                        intReturn = 2
                    Case "AC1003"
                        intReturn = 2
                    Case "AC1004"
                        intReturn = 9
                    Case "AC1006"
                        intReturn = 10
                    Case "AC1009"
                        intReturn = 11
                    Case "AC1010", "AC1011", "AC1012"
                        intReturn = 13
                    Case Else
                        tmpStr = tmpStr.Substring(3)
                        If Integer.TryParse(tmpStr, intReturn) = False Then intReturn = 0
                End Select
            End If
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:ReturnDXFVersion", ex)
        End Try
        '
        Return intReturn
    End Function

    Private Function GetPointsOfBulge(ByVal start_point As TypeLib.unEdPoint, ByVal end_point As TypeLib.unEdPoint, ByVal bulge As Single) As List(Of TypeLib.unEdPoint)
        Dim tmpPoints As New List(Of TypeLib.unEdPoint)
        '
        If bulge <> 0.0F Then
            '
            'Create maximized PointList
            '
            Dim middle_point As New TypeLib.unEdPoint((start_point.X + end_point.X) / 2.0#, (start_point.Y + end_point.Y) / 2.0#, (start_point.Z + end_point.Z) / 2.0#)
            Dim prDistance As Double = unEdImportMath.PointToPointDistance(start_point, end_point)
            Dim arch_bulge As Double = 4.0# * Math.Atan(Math.Abs(bulge))
            Dim radius As Double = Math.Abs((prDistance / 2.0#) / Math.Sin(arch_bulge / 2.0#))
            Dim arch_width As Double
            Dim isClockwiseDirection As Boolean = False
            '
            'Definition bulge direction in relation to points direction
            If bulge > 0.0F Then isClockwiseDirection = True
            '
            'Definition of direction shifting of the arch point to opposite side from chord
            Dim direction_of_jump As Integer = 1
            If 1.0F < bulge Then
                direction_of_jump = 1
            ElseIf 0.0F < bulge AndAlso bulge < 1.0F Then
                direction_of_jump = -1
            ElseIf -1.0F < bulge AndAlso bulge < 0.0F Then
                direction_of_jump = 1
            ElseIf bulge < -1.0F Then
                direction_of_jump = -1
            End If
            '
            'Definition of arch height (distance midle point area form chord)
            arch_width = Math.Sqrt(Math.Pow(radius, 2.0#) - Math.Pow(prDistance / 2.0#, 2.0#))
            Dim mustBeNearAch As TypeLib.unEdPoint = unEdImportMath.GetPointOnPerpendicularLine(start_point, middle_point, direction_of_jump * arch_width)
            '
            Dim arch_length As Double = Math.Abs(2.0# * Math.PI * radius * (arch_bulge / (2.0# * Math.PI)))
            Dim intEdges As Integer = CInt(arch_length / unEdImportMain.DXF_BulgeVertexesDistance)
            If arch_length > intEdges * unEdImportMain.DXF_BulgeVertexesDistance Then intEdges += 1
            '
            Call unEdImportMath.ArcOfCirclePartAngleByThreePoints(start_point, mustBeNearAch, end_point, tmpPoints, intEdges, isClockwiseDirection)
        Else
            tmpPoints.Add(New TypeLib.unEdPoint(start_point))
            tmpPoints.Add(New TypeLib.unEdPoint(start_point))
        End If
        '
        Return tmpPoints
    End Function

    Private Function InsertEntityIntoVertexesAndStyle(ByRef tmpEntity As Typ_ENTITY, ByRef sVertexes As List(Of TypeLib.unEdPoint), ByRef graphic_style As TypeLib.IGraphicObjectStyle, Optional ByVal BlockBasePointX As Double = 0.0#, Optional ByVal BlockBasePointY As Double = 0.0#, Optional ByVal BlockBasePointZ As Double = 0.0#, Optional ByVal BlockAngle As Single = 0.0F) As TypeLib.enumGraphicObjectType
        '
        'Function enumGraphicObjectType = 0 jestliže
        '1. Objekt nebyl nastaven na viditelný.
        '2. Objekt nenese geometrická data.
        If tmpEntity.visible = False Then Return TypeLib.enumGraphicObjectType.None
        '
        Try
            Dim intCount As Integer = 0
            Dim tmpPenStruct As TypeLib.IPen = unEdImportMain.objFactory.GetNewPen
            Dim linetype_index As Integer = -1
            Dim enttype As TypeLib.enumGraphicObjectType
            '
            'Naplnění struktury pera podle stylové čáry
            If DXF_LINETYPES.Count > 0 Then
                intCount = DXF_LINETYPES.Count - 1
                Dim i As Integer
                For i = 0 To intCount
                    If String.Equals(DXF_LINETYPES.Item(i).name, tmpEntity.LineType) = True Then
                        If DXF_LINETYPES.Item(i).dash_length.Length = 0 Then
                            'ByLayer (Solid)
                            tmpPenStruct.DashStyle = Drawing2D.DashStyle.Solid
                        ElseIf DXF_LINETYPES.Item(i).dash_length.Length > 0 Then
                            If DXF_LINETYPES.Item(i).dash_length.Length = 1 Then
                                tmpPenStruct.DashStyle = Drawing2D.DashStyle.Solid
                            Else
                                tmpPenStruct.DashStyle = Drawing2D.DashStyle.DashDotDot
                                Call SetPenStructUserStyle_DXFLine(i, tmpPenStruct)
                            End If
                        End If
                        linetype_index = i
                        Exit For
                    End If
                Next
                If linetype_index > intCount Then
                    tmpPenStruct.DashStyle = Drawing2D.DashStyle.Solid
                End If
            Else
                tmpPenStruct.DashStyle = Drawing2D.DashStyle.Solid
            End If
            '
            If tmpEntity.LineThickness < 0.0F Then
                tmpPenStruct.Width = 1.0F
            ElseIf tmpEntity.LineThickness = 0.0F Then
                tmpPenStruct.Width = 1.0F
            Else
                tmpPenStruct.Width = CSng(CLng(tmpEntity.LineThickness / 10.0F))
                If tmpPenStruct.Width = 0.0F Then tmpPenStruct.Width = 1.0F
            End If
            '

            If tmpEntity.Vertexes.Count > 0 Then
                sVertexes = New List(Of TypeLib.unEdPoint)
                intCount = tmpEntity.Vertexes.Count - 1
                For area As Integer = 0 To intCount
                    sVertexes.Add(New TypeLib.unEdPoint(tmpEntity.Vertexes.Item(area)))
                Next
                '
                If Not (String.Equals(tmpEntity.type, "ATTRIB")) AndAlso BlockAngle <> 0.0F Then
                    'Block transformation - only rotation
                    Dim prRadians As Double = (360.0F - BlockAngle) * (Math.PI / 180.0#)
                    intCount = tmpEntity.Vertexes.Count - 1
                    For p As Integer = 0 To intCount
                        ' Rotates about the block base point, which is the insertion point for
                        ' exploded inserts, by BlockAngle degrees counter-clockwise. With
                        ' prRadians = 360 − angle, the cosine stays cos(angle) and the sine
                        ' changes sign. Example: at angle 90, a point one unit right of the pivot
                        ' ends one unit above it. Only X and Y of the copies in sVertexes change.
                        ' Z and ATTRIB entities keep their values; arc angles and text orientation
                        ' turn by BlockAngle below. The circle corners are built from the turned
                        ' centre, the ellipse corners from tmpEntity.Vertexes.
                        sVertexes.Item(p).X = BlockBasePointX + (tmpEntity.Vertexes.Item(p).X - BlockBasePointX) * Math.Cos(prRadians) + (tmpEntity.Vertexes.Item(p).Y - BlockBasePointY) * Math.Sin(prRadians)
                        sVertexes.Item(p).Y = BlockBasePointY + (tmpEntity.Vertexes.Item(p).Y - BlockBasePointY) * Math.Cos(prRadians) - (tmpEntity.Vertexes.Item(p).X - BlockBasePointX) * Math.Sin(prRadians)
                    Next
                End If
            Else
                Return TypeLib.enumGraphicObjectType.None
            End If
            Dim colorPrivate As TypeLib.IColor = tmpPenStruct.Color
            colorPrivate.SetColor(tmpEntity.color)
            Call unEdImportMain.CopyColorToObject(colorPrivate, tmpPenStruct)
            '
            enttype = TypeLib.enumGraphicObjectType.None
            Select Case tmpEntity.type
                Case "3DFACE", "SOLID", "TRACE"
                    enttype = TypeLib.enumGraphicObjectType.enumPolygon
                    graphic_style = unEdImportMain.objFactory.GetNewGraphicObjectStyle(enttype)
                    With CType(graphic_style, TypeLib.IGraphicObjectRegionStyle)
                        .Pen = unEdImportMain.objFactory.GetNewPen
                        .Pen.Copy(tmpPenStruct)
                        .Brush = unEdImportMain.objFactory.GetNewBrush(TypeLib.enumBrushType.NoBrush)
                    End With
                Case "ARC"
                    enttype = TypeLib.enumGraphicObjectType.UsekObjekt
                    Call unEdImportMath.GetPointsOf_ARC(sVertexes(0).X, sVertexes(0).Y, tmpEntity.radius, tmpEntity.radius, tmpEntity.angle + BlockAngle, tmpEntity.Angle2 + BlockAngle, sVertexes, 0, True)
                    graphic_style = unEdImportMain.objFactory.GetNewGraphicObjectStyle(enttype)
                    With CType(graphic_style, TypeLib.IGraphicObjectEdgeStyle)
                        .Pen = unEdImportMain.objFactory.GetNewPen
                        .Pen.Copy(tmpPenStruct)
                    End With
                Case "ATTRIB", "ATTDEF", "TEXT", "MTEXT"
                    '
                    Dim tmpStrings() As String = TranslateText(tmpEntity.text)
                    Dim mBuilder As New System.Text.StringBuilder
                    intCount = tmpStrings.Length - 1
                    For ltext As Integer = 0 To intCount
                        If ltext = intCount Then
                            mBuilder.Append(tmpStrings(ltext))
                        Else
                            mBuilder.AppendLine(tmpStrings(ltext))
                        End If
                    Next
                    enttype = TypeLib.enumGraphicObjectType.enumText
                    graphic_style = unEdImportMain.objFactory.GetNewGraphicObjectStyle(enttype)
                    With CType(graphic_style, TypeLib.IGraphicObjectTextStyle)
                        .Text = mBuilder.ToString
                        Dim tmpFont As TypeLib.IFont = .Font
                        With tmpFont
                            .Name = "Arial Narrow"
                            .Size = tmpEntity.TextHeight
                            .Orientation = tmpEntity.angle + If(String.Equals(tmpEntity.type, "ATTRIB"), 0.0F, BlockAngle)
                            Call unEdImportMain.CopyColorToObject(tmpPenStruct.Color, tmpFont)
                            .Alignment = tmpEntity.HorizAlignment
                            .LineAlignment = tmpEntity.VertAlignment
                        End With
                        .Font = tmpFont
                    End With
                Case "CIRCLE"
                    Dim centre As TypeLib.unEdPoint = sVertexes(0)
                    sVertexes.Clear()
                    sVertexes.Add(New TypeLib.unEdPoint)
                    sVertexes.Add(New TypeLib.unEdPoint)
                    sVertexes(0).X = centre.X - tmpEntity.radius
                    sVertexes(1).X = centre.X + tmpEntity.radius
                    sVertexes(0).Y = centre.Y + tmpEntity.radius
                    sVertexes(1).Y = centre.Y - tmpEntity.radius
                    enttype = TypeLib.enumGraphicObjectType.ELLIPSE
                    graphic_style = unEdImportMain.objFactory.GetNewGraphicObjectStyle(enttype)
                    With CType(graphic_style, TypeLib.IGraphicObjectRegionStyle)
                        .Pen = unEdImportMain.objFactory.GetNewPen
                        .Pen.Copy(tmpPenStruct)
                        .Brush = unEdImportMain.objFactory.GetNewBrush(TypeLib.enumBrushType.NoBrush)
                    End With
                Case "ELLIPSE"
                    sVertexes.Clear()
                    sVertexes.Add(New TypeLib.unEdPoint)
                    sVertexes.Add(New TypeLib.unEdPoint)
                    If tmpEntity.Vertexes.Item(1).X <> 0.0# AndAlso tmpEntity.Vertexes.Item(1).Y = 0.0# Then
                        sVertexes(0).X = tmpEntity.Vertexes(0).X - tmpEntity.Vertexes(1).X
                        sVertexes(1).X = tmpEntity.Vertexes(0).X + tmpEntity.Vertexes(1).X
                        If DXF_HEADER.ACADVER < 14 Then
                            sVertexes(0).Y = tmpEntity.Vertexes(0).Y + tmpEntity.radius
                            sVertexes(1).Y = tmpEntity.Vertexes(0).Y - tmpEntity.radius
                        Else
                            sVertexes(0).Y = tmpEntity.Vertexes(0).Y + tmpEntity.radius * tmpEntity.Vertexes(1).X
                            sVertexes(1).Y = tmpEntity.Vertexes(0).Y - tmpEntity.radius * tmpEntity.Vertexes(1).X
                        End If
                    ElseIf tmpEntity.Vertexes.Item(1).X = 0.0# AndAlso tmpEntity.Vertexes.Item(1).Y <> 0.0# Then
                        sVertexes(0).Y = tmpEntity.Vertexes(0).Y + tmpEntity.Vertexes(1).Y
                        sVertexes(1).Y = tmpEntity.Vertexes(0).Y - tmpEntity.Vertexes(1).Y
                        If DXF_HEADER.ACADVER < 14 Then
                            sVertexes(0).X = tmpEntity.Vertexes(0).X + tmpEntity.radius
                            sVertexes(1).X = tmpEntity.Vertexes(0).X - tmpEntity.radius
                        Else
                            sVertexes(0).X = tmpEntity.Vertexes(0).X + tmpEntity.radius * tmpEntity.Vertexes(1).Y
                            sVertexes(1).X = tmpEntity.Vertexes(0).X - tmpEntity.radius * tmpEntity.Vertexes(1).Y
                        End If
                    End If
                    enttype = TypeLib.enumGraphicObjectType.ELLIPSE
                    graphic_style = unEdImportMain.objFactory.GetNewGraphicObjectStyle(enttype)
                    With CType(graphic_style, TypeLib.IGraphicObjectRegionStyle)
                        .Pen = unEdImportMain.objFactory.GetNewPen
                        .Pen.Copy(tmpPenStruct)
                        .Brush = unEdImportMain.objFactory.GetNewBrush(TypeLib.enumBrushType.NoBrush)
                    End With
                Case "INSERT"
                    'Vypsání entity přímo jako Point a jako Point Style
                    enttype = TypeLib.enumGraphicObjectType.POINT
                    graphic_style = unEdImportMain.objFactory.GetNewGraphicObjectStyle(enttype)
                    With CType(graphic_style, TypeLib.IGraphicObjectPointStyle)
                        .Pen = unEdImportMain.objFactory.GetNewPen
                        .Pen.Copy(tmpPenStruct)
                        .Brush = unEdImportMain.objFactory.GetNewBrush(TypeLib.enumBrushType.NoBrush)
                        .unEdPointStyle = tmpEntity.InsertBlockName
                        .Diameter = Math.Max(tmpEntity.InsertXScale, tmpEntity.InsertYScale)
                    End With
                Case "LINE"
                    enttype = TypeLib.enumGraphicObjectType.UsekObjekt
                    graphic_style = unEdImportMain.objFactory.GetNewGraphicObjectStyle(enttype)
                    With CType(graphic_style, TypeLib.IGraphicObjectEdgeStyle)
                        .Pen = unEdImportMain.objFactory.GetNewPen
                        .Pen.Copy(tmpPenStruct)
                    End With
                Case "LWPOLYLINE", "MLINE", "POLYLINE"
                    If tmpEntity.closed = False AndAlso unEdImportMath.PointToPointDistance(tmpEntity.Vertexes(0), tmpEntity.Vertexes(tmpEntity.Vertexes.Count - 1)) < unEdImportMain.DXF_PolygonizeLineStringFirstLastPointDistance Then
                        tmpEntity.closed = True
                    End If
                    If tmpEntity.closed = True Then
                        enttype = TypeLib.enumGraphicObjectType.enumPolygon
                        graphic_style = unEdImportMain.objFactory.GetNewGraphicObjectStyle(enttype)
                        CType(graphic_style, TypeLib.IGraphicObjectRegionStyle).Brush = unEdImportMain.objFactory.GetNewBrush(TypeLib.enumBrushType.NoBrush)
                    Else
                        enttype = TypeLib.enumGraphicObjectType.UsekObjekt
                        graphic_style = unEdImportMain.objFactory.GetNewGraphicObjectStyle(enttype)
                    End If
                    With CType(graphic_style, TypeLib.IGraphicObjectEdgeStyle)
                        .Pen = unEdImportMain.objFactory.GetNewPen
                        .Pen.Copy(tmpPenStruct)
                    End With
                Case "POINT"
                    enttype = TypeLib.enumGraphicObjectType.POINT
                    graphic_style = unEdImportMain.objFactory.GetNewGraphicObjectStyle(enttype)
                    With CType(graphic_style, TypeLib.IGraphicObjectPointStyle)
                        .Pen = unEdImportMain.objFactory.GetNewPen
                        .Pen.Copy(tmpPenStruct)
                    End With
                Case "SHAPE"
                    '?
                Case "SPLINE"
                    enttype = TypeLib.enumGraphicObjectType.GRIP
                    graphic_style = unEdImportMain.objFactory.GetNewGraphicObjectStyle(enttype)
                    With CType(graphic_style, TypeLib.IGraphicObjectEdgeStyle)
                        .Pen = unEdImportMain.objFactory.GetNewPen
                        .Pen.Copy(tmpPenStruct)
                    End With
                Case Else
                    '???
            End Select
            If linetype_index > -1 AndAlso graphic_style IsNot Nothing AndAlso DXF_LINETYPES.Item(linetype_index).dash_length.Length > 1 Then
                If CObj(graphic_style).GetType Is GetType(TypeLib.IGraphicObjectEdgeStyle) OrElse CObj(graphic_style).GetType Is GetType(TypeLib.IGraphicObjectRegionStyle) OrElse String.Equals(CObj(graphic_style).GetType.Name, "clsGraphicObjectEdgeStyle") OrElse String.Equals(CObj(graphic_style).GetType.Name, "clsGraphicObjectRegionStyle") Then
                    CType(graphic_style, TypeLib.IGraphicObjectEdgeStyle).unEdEdgeStyle = DXF_LINETYPES.Item(linetype_index).name
                    CType(graphic_style, TypeLib.IGraphicObjectEdgeStyle).Pen.Width = -1.0F * CType(graphic_style, TypeLib.IGraphicObjectEdgeStyle).Pen.Width
                End If
            End If
            Return enttype
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:InsertEntityIntoVertexesAndStyle", ex)
        End Try
        '
        Return TypeLib.enumGraphicObjectType.None
    End Function

    Private Sub InsertGraphicObjectIntoTable(ByVal tmpEntity As Typ_ENTITY, ByVal sVertexes As List(Of TypeLib.unEdPoint), ByVal graphic_object_type As TypeLib.enumGraphicObjectType, ByVal graphic_style As TypeLib.IGraphicObjectStyle, ByRef objTablePoint As TypeLib.IFeatureTable, ByRef objTableText As TypeLib.IFeatureTable, ByRef objTablePolyline As TypeLib.IFeatureTable, ByRef objTablePolygon As TypeLib.IFeatureTable, ByVal values As Dictionary(Of String, Object))
        Try
            Dim tmpGo As TypeLib.IGraphicObject
            Dim tmpFe As TypeLib.IFeature
            Dim tmpGoText As TypeLib.IGraphicObjectTextStyle
            Dim tmpGoLine As TypeLib.IGraphicObjectEdgeStyle
            '
            If values IsNot Nothing Then
                If tmpEntity.Tag.Length > 0 Then
                    values.Item("_INSERT_ID") = tmpEntity.Tag
                Else
                    values.Item("_INSERT_ID") = String.Empty
                End If
                If tmpEntity.InsertBlockName.Length > 0 Then
                    values.Item("_BLOCK_NAME") = tmpEntity.InsertBlockName
                Else
                    values.Item("_BLOCK_NAME") = String.Empty
                End If
                values.Item("_LAYER") = tmpEntity.LayerName
                values.Item("_COLOR") = tmpEntity.color_index
                '
                If graphic_style.FeatureType = TypeLib.enumFeatureType.enumText Then
                    tmpGoText = CType(graphic_style, TypeLib.IGraphicObjectTextStyle)
                    If tmpGoText.Font IsNot Nothing Then
                        values.Item("_WIDTH") = tmpGoText.Font.Size
                    Else
                        values.Item("_WIDTH") = 10
                    End If
                    values.Item("_STYLE") = tmpGoText.Text
                    tmpGoText = Nothing
                Else
                    tmpGoLine = CType(graphic_style, TypeLib.IGraphicObjectEdgeStyle)
                    If tmpGoLine.Pen IsNot Nothing Then
                        values.Item("_WIDTH") = tmpGoLine.Pen.Width
                    Else
                        values.Item("_WIDTH") = 1
                    End If
                    values.Item("_STYLE") = tmpEntity.LineType
                    tmpGoLine = Nothing
                End If
            End If
            '
            tmpGo = unEdImportMain.objFactory.GetNewGraphicObject(graphic_object_type, sVertexes)
            tmpFe = unEdImportMain.objFactory.GetNewFeature(tmpGo)
            tmpFe.Style = graphic_style
            Select Case graphic_object_type
                Case TypeLib.enumGraphicObjectType.POINT
                    objTablePoint.FeatureAdd(tmpFe)
                    If tmpFe IsNot Nothing AndAlso values IsNot Nothing Then
                        With tmpFe
                            unEdImportMain.FillDataRowByValues(.DataRow, values)
                        End With
                    End If
                Case TypeLib.enumGraphicObjectType.enumText
                    objTableText.FeatureAdd(tmpFe)
                    If tmpFe IsNot Nothing AndAlso values IsNot Nothing Then
                        With tmpFe
                            unEdImportMain.FillDataRowByValues(.DataRow, values)
                            If tmpEntity.Vertexes.Count = 2 Then
                                .DataRow.Item("_X_ALIGN") = tmpEntity.Vertexes.Item(1).X
                                .DataRow.Item("_Y_ALIGN") = tmpEntity.Vertexes.Item(1).Y
                            End If
                        End With
                    End If
                Case TypeLib.enumGraphicObjectType.UsekObjekt, TypeLib.enumGraphicObjectType.GRIP
                    objTablePolyline.FeatureAdd(tmpFe)
                    If tmpFe IsNot Nothing AndAlso values IsNot Nothing Then
                        With tmpFe
                            unEdImportMain.FillDataRowByValues(.DataRow, values)
                        End With
                    End If
                Case TypeLib.enumGraphicObjectType.enumPolygon, TypeLib.enumGraphicObjectType.ELLIPSE
                    objTablePolygon.FeatureAdd(tmpFe)
                    If tmpFe IsNot Nothing AndAlso values IsNot Nothing Then
                        With tmpFe
                            unEdImportMain.FillDataRowByValues(.DataRow, values)
                        End With
                    End If
            End Select
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:InsertGraphicObjectIntoTable", ex)
        End Try
    End Sub

    Private Sub SetPenStructUserStyle_DXFLine(ByVal index As Integer, ByRef GSPen As TypeLib.IPen)
        Dim intCount As Integer
        '
        Try
            If DXF_LINETYPES.Item(index).dash_length.Length > 0 Then
                intCount = DXF_LINETYPES.Item(index).dash_length.Length - 1
                Dim arrDashPattern() As Single
                GSPen.DashStyle = Drawing2D.DashStyle.Custom
                ReDim arrDashPattern(intCount)
                Dim float_value As Single = 0
                Dim procento As Double = 10
                If DXF_LINETYPES.Item(index).total_pattern_length > 20.0# Then procento = 20.0# / DXF_LINETYPES.Item(index).total_pattern_length
                For i As Integer = 0 To intCount
                    float_value = Math.Abs(CSng(procento * DXF_LINETYPES.Item(index).dash_length(i)))
                    If float_value < 0.5 Then float_value = 0.5
                    arrDashPattern(i) = float_value
                Next
                GSPen.DashPattern = arrDashPattern.ToList
            End If
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:SetPenStructUserStyle_DXFLine", ex)
        End Try
    End Sub

    Private Function TranslateText(ByVal txtValue As String) As String()
        '
        Try
            If txtValue.Length > 0 Then
                '
                ' normal text: Hello
                ' overlining: %%oHello{\=o;H\=ooverlined\=H; \=H\=hoo\=H\=h}ello%%o
                ' underlining:%%uHello{\=u;H\=ounderlined\=H; \=H\=hu\=H\=h}ello%%u
                ' %%dHello %%pDHello %%cHello

                '-------------------------------------------
                '~~~~~~~>> Definice jednoho fontu pro text textu a pozadí
                txtValue = TranslateText_SingleFontDefinition(txtValue)
                '~~~~~~~>> Definice unicode znaků a speciálních pro formát textů
                txtValue = TranslateText_UnicodeCharacters(txtValue)
                txtValue = TranslateText_UnicodeNumericCharacters(txtValue)
                txtValue = TranslateText_UnicodeNonNumericCharacters(txtValue)
                '~~~~~~~>> DXF specifické znaky a syntaxe pro definici formátů textů
                txtValue = TranslateText_SpecialFormatingCharacters(txtValue)
                '~~~~~~~>> Definice unicode a special znaků pro Češtinu !!!!! speciální řešení
                txtValue = TranslateText_ArraysOfCzechCharacters(txtValue)
                '-------------------------------------------

                '-------------------------------------------
                If txtValue.Length > 0 Then
                    If String.Equals(txtValue.Substring(0, 1), "{") AndAlso String.Equals(txtValue.Substring(txtValue.Length - 1, 1), "}") Then txtValue = txtValue.Substring(1, txtValue.Length - 2)
                    If txtValue.Contains("^I") Then txtValue = txtValue.Replace("^I", "  ")
                    If txtValue.ToLower.Contains("\p") = True Then Return txtValue.Split(New String() {"\P", "\p"}, StringSplitOptions.RemoveEmptyEntries)
                End If
                '-------------------------------------------

            End If
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:TranslateText", ex)
        End Try
        Return New String() {txtValue}
    End Function

    Private Function TranslateText_SingleFontDefinition(ByVal strValue As String) As String
        '{\f[char_Font][var_Rewrite];[char_MapChars];[char_Font][var_Rewrite];[char_MapChars]{([lng_DoubleFontLimit]) letter value repetation - 1}}[char_UnamedUnicodedFont]
        Dim twopart_divider As Integer
        '
        Try
            Dim chctrl_POF As String = "{\f"
            '
            If strValue.ToLower.Contains(chctrl_POF) = True Then
                Dim twopart_control() As String = {"\f", "\F"}
                Dim txtBeginCode_start As Integer = 0
                Dim txtBeginCode_end As Integer = 0
                Dim txtBeginCode_text As String = String.Empty
                Dim txtString_text As String = String.Empty
                Dim txtEndCode_text As String = String.Empty
                Dim txtString_equal_partsArr() As String = Nothing
                '
                Do
                    txtBeginCode_start = strValue.ToLower.IndexOf(chctrl_POF, 0)
                    If txtBeginCode_start > -1 Then  'Hledej znak pole
                        txtBeginCode_end = strValue.IndexOf("}", txtBeginCode_start)
                        If txtBeginCode_end > -1 Then
                            txtBeginCode_text = strValue.Substring(0, txtBeginCode_start)
                            txtString_text = strValue.Substring(txtBeginCode_start + 1, txtBeginCode_end - txtBeginCode_start - 1)
                            txtEndCode_text = strValue.Substring(txtBeginCode_end + 1)
                            '
                            'Odstranit jakýkoliv možný FontDefinition text
                            txtString_equal_partsArr = txtString_text.Split(twopart_control, StringSplitOptions.RemoveEmptyEntries)
                            txtString_text = String.Empty
                            For tx As Integer = 0 To txtString_equal_partsArr.Length - 1
                                If txtString_equal_partsArr(tx).Contains(";") Then
                                    twopart_divider = txtString_equal_partsArr(tx).LastIndexOf(";"c)
                                    txtString_equal_partsArr(tx) = txtString_equal_partsArr(tx).Substring(twopart_divider + 1)
                                End If
                                txtString_text = txtString_text + txtString_equal_partsArr(tx)
                            Next
                            '
                            strValue = txtBeginCode_text + txtString_text + txtEndCode_text
                        Else
                            txtBeginCode_start = -1
                        End If
                    End If
                Loop While txtBeginCode_start > -1
                '
            End If
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:TranslateText_SingleFontDefinition", ex)
        End Try
        '
        Return strValue
    End Function

    Private Function TranslateText_UnicodeCharacters(ByVal strValue As String) As String
        '[char_Text]\u+[char_Unicode]
        Try
            Dim uni As String = "\u+"
            If strValue.ToLower.Contains(uni) = True Then
                Dim int_UNI As Integer = 0
                Dim str_UNI As String = String.Empty
                Dim int_conv As Integer = 0
                Dim str_out As New System.Text.StringBuilder
                '
                Do
                    int_UNI = strValue.ToLower.IndexOf(uni)
                    If int_UNI > -1 Then
                        str_UNI = strValue.Substring(int_UNI + 3, 4)
                        If str_UNI.Length = 4 Then
                            int_conv = Convert.ToInt32(str_UNI, 16)
                            str_out.Clear()
                            str_out.Append(strValue.Substring(0, int_UNI))
                            str_out.Append(Convert.ToChar(int_conv).ToString)
                            str_out.Append(strValue.Substring(int_UNI + 7))
                            '
                            strValue = str_out.ToString
                        End If
                    End If
                Loop Until int_UNI <= -1
            End If
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:TranslateText_UnicodeCharacters", ex)
        End Try
        '
        Return strValue
    End Function

    Private Function TranslateText_UnicodeNumericCharacters(ByVal strValue As String) As String
        Try
            Dim enabled_to_process As Boolean
            Dim inputstring As String
            Dim output As String
            '
            If strValue.Contains("%%") Then
                Dim finput As Integer = 0
                inputstring = String.Empty
                enabled_to_process = False
                '
                Do
                    finput = strValue.IndexOf("%%", 0)
                    If finput > -1 Then
                        'Hledej znak Numeric Unicode
                        enabled_to_process = False
                        'Softwarove rozpoznej jestili moznost ze bude po kode cislo
                        If strValue.Length > finput + 4 Then
                            '3 characters process
                            inputstring = strValue.Substring(finput + 2, 3)
                            If IsNumeric(inputstring) = True Then
                                'This is Number - correct Replace
                                output = Convert.ToChar(Integer.Parse(inputstring))
                                strValue = strValue.Replace(strValue.Substring(finput, 5), output)
                                enabled_to_process = True
                            End If
                        End If
                        '
                        If enabled_to_process = False AndAlso strValue.Length > finput + 3 Then
                            '2 characters process
                            inputstring = strValue.Substring(finput + 2, 2)
                            If IsNumeric(inputstring) Then
                                'This is Number - correct Replace
                                output = Convert.ToChar(Integer.Parse(inputstring))
                                strValue = strValue.Replace(strValue.Substring(finput, 4), output)
                                enabled_to_process = True
                            End If
                        End If
                        '
                        If enabled_to_process = False Then finput = -1
                    End If
                Loop Until finput <= -1
            End If
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:TranslateText_UnicodeNumericCharacters", ex)
        End Try
        Return strValue
    End Function

    Private Function TranslateText_UnicodeNonNumericCharacters(ByVal strValue As String) As String
        Dim output As Char
        Dim typeOfReplace() As String
        Try
            If strValue.Contains("%%") Then
                typeOfReplace = {"%%o", "%%u", "%%d", "%%p", "%%c", "%%%"}
                For v As Integer = 0 To typeOfReplace.Length - 1
                    Select Case typeOfReplace(v)
                        Case "%%o"
                            'OVerLine
                            strValue = strValue.Replace(typeOfReplace(v), "")
                        Case "%%u"
                            'UnderLine
                            strValue = strValue.Replace(typeOfReplace(v), "")
                        Case "%%d"  'Degree symbol (°)
                            'DEGREE
                            output = Chr(176)
                            strValue = strValue.Replace(typeOfReplace(v), output)
                        Case "%%p"  'Plus/minus tolerance symbol (±)
                            '±
                            output = Chr(177)
                            strValue = strValue.Replace(typeOfReplace(v), output)
                        Case "%%c"  'CENTERLINE
                            output = "o"c
                            strValue = strValue.Replace(typeOfReplace(v), output)
                        Case "%%%"  'Percent sign (%)
                            output = "%"c
                            strValue = strValue.Replace(typeOfReplace(v), output)
                        Case Else
                            strValue = strValue.Replace(typeOfReplace(v), "")
                    End Select
                Next
            End If
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:TranslateText_UnicodeNonNumericCharacters", ex)
        End Try
        '
        Return strValue
    End Function

    Private Function TranslateText_SpecialFormatingCharacters(ByVal strValue As String) As String
        Try
            Dim typeOfReplace() As String = {"{\c", "\c", "{\f", "\f", "{\h", "\h", "{\t", "\t", "{\q", "\q", "{\w", "\w", "{\a", "\a"}
            Dim int_pref As Integer = 0
            Dim intEnd As Integer = 0
            Dim intDirectFinal As Integer = 0
            '
            For f As Integer = 0 To typeOfReplace.Length - 1
                If strValue.ToLower.Contains(typeOfReplace(f)) Then
                    Do
                        int_pref = strValue.ToLower.IndexOf(typeOfReplace(f))
                        If int_pref > -1 Then
                            intEnd = strValue.IndexOf(";")
                            If typeOfReplace(f).Length = 3 Then
                                intDirectFinal = strValue.IndexOf("}", int_pref)
                            Else
                                intDirectFinal = -1
                            End If
                            'Pokus o nalezení příkazů, které mají být odstraněny
                            If int_pref > -1 AndAlso intEnd > int_pref Then
                                If intDirectFinal > -1 Then
                                    strValue = strValue.Substring(0, int_pref) + strValue.Substring(intEnd + 1, intDirectFinal - intEnd - 1) + strValue.Substring(intDirectFinal + 1)
                                Else
                                    strValue = strValue.Substring(0, int_pref) + strValue.Substring(intEnd + 1)
                                End If
                            End If
                        End If
                    Loop Until int_pref <= -1 OrElse intEnd <= int_pref
                End If
            Next
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:TranslateText_SpecialFormatingCharacters", ex)
        End Try
        '
        Return strValue
    End Function

    Private Function TranslateText_ArraysOfCzechCharacters(ByVal strValue As String) As String
        Try
            Dim prvText As String() = {"Á", "Č", "Ď", "É", "Ě", "Í", "Ň", "Ó", "Ř", "Š", "Ť", "Ú", "Ů", "Ý", "Ž", "á", "č", "ď", "é", "ě", "í", "ň", "ó", "ř", "š", "ť", "ú", "ů", "ý", "ž"}
            Dim intCount As Integer = prvText.Length - 1
            Dim unicode_numeric() As String
            Dim unicode_nonnumeric() As String
            '
            If strValue.Contains("%%") Then
                unicode_numeric = {"193", "268", "270", "201", "282", "205", "327", "211", "344", "352", "356", "218", "366", "221", "381", "225", "269", "271", "233", "283", "237", "328", "243", "345", "353", "357", "250", "367", "253", "382"}
                For lloo As Integer = 0 To intCount
                    If strValue.Contains("%%" + unicode_numeric(lloo)) Then
                        strValue = strValue.Replace("%%" + unicode_numeric(lloo), prvText(lloo))
                    End If
                Next
            End If
            '
            If strValue.Contains("U+") OrElse strValue.Contains("u+") Then
                unicode_nonnumeric = {"U+00C1", "U+010C", "U+010E", "U+00C9", "U+011A", "U+00CD", "U+0147", "U+00D3", "U+0158", "U+0160", "U+0164", "U+00DA", "U+016E", "U+00DD", "U+017D", _
                "U+00E1", "U+010D", "U+010F", "U+00E9", "U+011B", "U+00ED", "U+0148", "U+00F3", "U+0159", "U+0161", "U+0165", "U+00FA", "U+016F", "U+00FD", "U+017E"}
                For lloo As Integer = 0 To intCount
                    If strValue.Contains(unicode_nonnumeric(lloo)) OrElse strValue.Contains(unicode_nonnumeric(lloo).ToLower) Then
                        'Jestliže string obsahuje daný řetězec, lze jej nahradit
                        If strValue.Contains(unicode_nonnumeric(lloo)) Then
                            strValue = strValue.Replace(unicode_nonnumeric(lloo), prvText(lloo))
                        Else
                            strValue = strValue.Replace(unicode_nonnumeric(lloo).ToLower, prvText(lloo))
                        End If
                    End If
                Next
            End If
            '
            unicode_numeric = {"%C3%81", "%C4%8C", "%C4%8E", "%C3%89", "%C4%9A", "%C3%8D", "%C5%87", "%C3%93", "%C5%98", "%C5%A0", "%C5%A4", "%C3%9A", "%C5%AE", "%C3%9D", "%C5%BD", _
            "%C3%A1", "%C4%8D", "%C4%8F", "%C3%A9", "%C4%9B", "%C3%AD", "%C5%88", "%C3%B3", "%C5%99", "%C5%A1", "%C5%A5", "%C3%BA", "%C5%AF", "%C3%BD", "%C5%BE"}
            For lloo As Integer = 0 To intCount
                If strValue.Contains(unicode_numeric(lloo)) Then strValue = strValue.Replace(unicode_numeric(lloo), prvText(lloo))
            Next
            '
        Catch ex As Exception
            unEdImportMain.GlobalWriteError("unEdImportDXF:TranslateText_ArraysOfCzechCharacters", ex)
        End Try
        '
        Return strValue
    End Function

End Module
