Imports sellaTia.TypeLib
Imports sellaTia.Style
Imports sellaTia.Common

Imports System.Math
Imports System.IO

Module sellaTiaExportDXF

#Region " Sypboling Variables "
    Private Const ViewportHandle As Integer = 8
    Private Const BlockRecordHandle As Integer = 9
    Private Const LineTypesHandle As Integer = 10
    Private Const LayersHandle As Integer = 11
    Private Const StylesHandle As Integer = 12
    Private Const ViewHandle As Integer = 13
    Private Const UcsHandle As Integer = 14
    Private Const DimStylesHandle As Integer = 15
    Private Const ModelSpaceBlockRecordHandle As Integer = 20
    Private Const PaperSpaceBlockRecordHandle As Integer = 21
    Private Const StyleStandardTextHandle As Integer = 90
    Private Const StyleStandardTextName As String = "Standard"
    Private Const StyleLinesTextHandle As Integer = 91
    Private Const StyleLinesTextName As String = "LineStyleText"
#End Region

    Private entity_handle As Long = 100
    Private dxf_version As Integer = 1009

#Region " Public Functions "

    ''' <summary>
    ''' Builds the whole DXF text in memory and then writes it to strFileName. Only tables named in
    ''' lstOfTables become layers and entities. MapPlanName chooses plan or thematic styling; empty
    ''' means each layer's default look. boolSelectedOnly limits the export to selected features.
    ''' </summary>
    Public Sub SaveDXFFile(strFileName As String, lstOfTables As System.Collections.Generic.List(Of String), Optional MapPlanName As String = "", Optional boolSelectedOnly As Boolean = False)
        Try
            Dim sTable As IFeatureTable = Nothing
            Dim pMax, pMin As New unEdPoint
            'get the max and min points of DXF file
            For i As Integer = 0 To lstOfTables.Count - 1 Step 1
                sTable = unEdExportMain.unEdService.Table(lstOfTables(i))
                If i = 0 Then
                    pMax.X = sTable.Extends.Xmax
                    pMax.Y = sTable.Extends.Ymax
                    pMin.X = sTable.Extends.Xmin
                    pMin.Y = sTable.Extends.Ymin
                Else
                    If pMax.X < sTable.Extends.Xmax Then pMax.X = sTable.Extends.Xmax
                    If pMax.Y < sTable.Extends.Ymax Then pMax.Y = sTable.Extends.Ymax
                    If pMin.X > sTable.Extends.Xmin Then pMin.X = sTable.Extends.Xmin
                    If pMin.Y > sTable.Extends.Ymin Then pMin.Y = sTable.Extends.Ymin
                End If
            Next i
            '-----------------------------------------------------------------------
            If lstOfTables.Count > 0 Then
                ' Exceptions inside the section writers are logged there and the export goes on,
                ' so the file is still written without the part that failed. Only an exception
                ' that reaches this Try stops the write.
                Dim str_DXF As New System.Text.StringBuilder
                'dxf begin
                GetSequenceOfCodes(str_DXF, 999, "DXF created by BraraRex 4.x")
                'dxf header section
                GetHeaderSection(str_DXF, lstOfTables, pMax, pMin)
                'dxf table section
                GetTablesSection(str_DXF, lstOfTables, pMax, pMin)
                'dxf block section
                GetBlockSection(str_DXF)
                'dxf entities section
                GetEntitiesSection(str_DXF, lstOfTables, MapPlanName, boolSelectedOnly)
                'dxf end
                GetSequenceOfCodes(str_DXF, 0, "EOF")
                ' This StreamWriter constructor replaces any existing content and writes UTF-8.
                ' Non-ASCII text in TEXT entities has already been escaped.
                Using sw As New StreamWriter(strFileName)
                    sw.Write(str_DXF.ToString)
                    sw.Close()
                End Using
            End If
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:SaveDXFFile", ex)
        End Try
    End Sub

#End Region
#Region " Private Functions "

    Private Sub GetHeaderSection(ByRef dxf_sb As System.Text.StringBuilder, lstOfTables As System.Collections.Generic.List(Of String), EXTMAX As unEdPoint, EXTMIN As unEdPoint)
        Try
            GetSequenceOfCodes(dxf_sb, 0, "SECTION")
            GetSequenceOfCodes(dxf_sb, 2, "HEADER")
            '
            GetSequenceOfCodes(dxf_sb, 9, "$ACADVER")
            ' The version is set here, before the tables, blocks and entities are written, so with
            ' 1009 every "dxf_version >= 1014" test in this module is false. No handles or
            ' subclass markers are written, polylines go out as POLYLINE with VERTEX records, and
            ' ellipses go out as circles. Keep this value in step with the $ACADVER string on the
            ' next line.
            dxf_version = 1009
            GetSequenceOfCodes(dxf_sb, 1, "AC1009")
            '
            GetSequenceOfCodes(dxf_sb, 9, "$INSBASE")
            Get3DPoint(dxf_sb, New unEdPoint(0, 0, 0))
            '
            GetSequenceOfCodes(dxf_sb, 9, "$EXTMIN")
            Get2DPoint(dxf_sb, EXTMIN)
            '
            GetSequenceOfCodes(dxf_sb, 9, "$EXTMAX")
            Get2DPoint(dxf_sb, EXTMAX)
            '
            GetSequenceOfCodes(dxf_sb, 9, "$LIMMIN")
            ' Drawing limits are fixed and do not follow the extents computed above.
            Get2DPoint(dxf_sb, New unEdPoint(0, 0, 0))
            '
            GetSequenceOfCodes(dxf_sb, 9, "$LIMMAX")
            Get2DPoint(dxf_sb, New unEdPoint(420, 297, 0))
            '
            GetSequenceOfCodes(dxf_sb, 0, "ENDSEC")
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetHeaderSection", ex)
        End Try
    End Sub

    Private Sub GetTablesSection(ByRef dxf_sb As System.Text.StringBuilder, lstOfTables As System.Collections.Generic.List(Of String), EXTMAX As unEdPoint, EXTMIN As unEdPoint)
        Try
            GetSequenceOfCodes(dxf_sb, 0, "SECTION")
            GetSequenceOfCodes(dxf_sb, 2, "TABLES")
            '
            GetTables_LTYPE(dxf_sb, lstOfTables)
            GetTables_LAYER(dxf_sb, lstOfTables)
            GetTables_STYLE(dxf_sb)
            '
            GetSequenceOfCodes(dxf_sb, 0, "ENDSEC")
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetTablesSection", ex)
        End Try
    End Sub

    Private Sub GetTables_VPORT(ByRef dxf_sb As System.Text.StringBuilder, EXTMAX As unEdPoint, EXTMIN As unEdPoint)
        Try
            ' The view height is enlarged until height × aspect ratio covers the width. Example:
            ' extents 2000 wide and 500 high give 500 × 2.1286 ≈ 1064, which is less than 2000, so
            ' the height becomes 2000 / 2.1286 ≈ 939.6.
            Dim view_height As Double = Abs(EXTMAX.Y - EXTMIN.Y)
            Dim view_width As Double = Abs(EXTMAX.X - EXTMIN.X)
            Dim aspect_ration As Double = 2.128571428571428
            '
            If view_height * aspect_ration < view_width Then
                view_height = view_width / aspect_ration
            End If
            '
            GetSequenceOfCodes(dxf_sb, 0, "TABLE")
            GetSequenceOfCodes(dxf_sb, 2, "VPORT")
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 5, ViewportHandle.ToString) 'handle
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbSymbolTable")
            GetSequenceOfCodes(dxf_sb, 70, "1")
            '
            GetSequenceOfCodes(dxf_sb, 0, "VPORT")
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 5, GetEntityHandle.ToString) 'handle
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbSymbolTableRecord")
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbViewportTableRecord")
            GetSequenceOfCodes(dxf_sb, 2, "*Active")
            GetSequenceOfCodes(dxf_sb, 70, "0")
            Get2DPoint(dxf_sb, New unEdPoint(0, 0, 0)) '(.Datovy tvar:10(x),20(y))
            Get2DPoint(dxf_sb, New unEdPoint(1, 1, 0), 1) '(.Datovy tvar:11(x),21(y))
            ' The view centre is the middle of the drawing extents.
            Get2DPoint(dxf_sb, New unEdPoint((EXTMAX.X + EXTMIN.X) / 2, (EXTMAX.Y + EXTMIN.Y) / 2, 0), 2) '(.Datovy tvar:12(x),22(y))
            Get2DPoint(dxf_sb, New unEdPoint(0, 0, 0), 3) '(.Datovy tvar:13(x),23(y))
            Get2DPoint(dxf_sb, New unEdPoint(10, 10, 0), 4) '(.Datovy tvar:14(x),24(y))
            Get2DPoint(dxf_sb, New unEdPoint(10, 10, 0), 5) '(.Datovy tvar:15(x),25(y))
            Get3DPoint(dxf_sb, New unEdPoint(0, 0, 1), 6) '(.Datovy tvar:16(x),26(y),36(z))
            Get3DPoint(dxf_sb, New unEdPoint(0, 0, 0), 7) '(.Datovy tvar:17(x),27(y),37(z))
            GetSequenceOfCodes(dxf_sb, 40, view_height.ToString) 'svisla velkost da sa vyratat, podla dlzky X* aspect ratio
            GetSequenceOfCodes(dxf_sb, 41, aspect_ration.ToString)
            GetVPORT_AddGroup_40_50(dxf_sb)
            GetVPORT_AddGroup_70(dxf_sb)
            GetSequenceOfCodes(dxf_sb, 0, "ENDTAB")
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetTables_VPORT", ex)
        End Try
    End Sub

    Private Sub GetTables_LTYPE(ByRef dxf_sb As System.Text.StringBuilder, lstOfTables As System.Collections.Generic.List(Of String))
        Try
            GetSequenceOfCodes(dxf_sb, 0, "TABLE")
            GetSequenceOfCodes(dxf_sb, 2, "LTYPE")
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 5, LineTypesHandle.ToString) 'handle
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbSymbolTable")
            ' The count 3 must match the GetLTYPE_Simple calls below. This table is written before
            ' the LAYER table because layer records name these linetypes.
            GetSequenceOfCodes(dxf_sb, 70, "3")
            GetLTYPE_Simple(dxf_sb, "CONTINUOUS", "Solid Line", Nothing)
            GetLTYPE_Simple(dxf_sb, "DASH", "Dash Line", New Double() {12, -3})
            GetLTYPE_Simple(dxf_sb, "DASH_DOT", "Dash Dot Line", New Double() {12, -3, 0.5, -3})
            '
            GetSequenceOfCodes(dxf_sb, 0, "ENDTAB")
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetTables_LTYPE", ex)
        End Try
    End Sub

    Private Sub GetTables_LAYER(ByRef dxf_sb As System.Text.StringBuilder, lstOfTables As System.Collections.Generic.List(Of String))
        Try
            GetSequenceOfCodes(dxf_sb, 0, "TABLE")
            GetSequenceOfCodes(dxf_sb, 2, "LAYER")
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 5, LayersHandle.ToString) 'handle
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbSymbolTable")
            ' The count is one record per table plus one for ENTITY_LINE_SYMBOLS. Keep it in step
            ' with the loop and the extra GetLAYER call below.
            GetSequenceOfCodes(dxf_sb, 70, (lstOfTables.Count + 1).ToString)
            '
            For i As Integer = 0 To lstOfTables.Count - 1 Step 1
                GetLAYER(dxf_sb, lstOfTables(i))
            Next
            ' add layer for line symbols
            GetLAYER(dxf_sb, "ENTITY_LINE_SYMBOLS")
            '
            GetSequenceOfCodes(dxf_sb, 0, "ENDTAB")
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetTables_LAYER", ex)
        End Try
    End Sub

    Private Sub GetTables_STYLE(ByRef dxf_sb As System.Text.StringBuilder)
        Try
            GetSequenceOfCodes(dxf_sb, 0, "TABLE")
            GetSequenceOfCodes(dxf_sb, 2, "STYLE")
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 5, StylesHandle.ToString) 'handle
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbSymbolTable")
            ' Below 1014 the STYLE table is written with a count of 0 and no records.
            ' GetEntity_TEXT also writes style group 7 only from 1014 on, so a TEXT entity never
            ' names a style absent from this table.
            If dxf_version >= 1014 Then
                GetSequenceOfCodes(dxf_sb, 70, "1") 'vyskyt 1x
                GetSTYLE_StandardText(dxf_sb)
            Else
                GetSequenceOfCodes(dxf_sb, 70, "0")
            End If
            GetSequenceOfCodes(dxf_sb, 0, "ENDTAB")
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetTables_STYLE", ex)
        End Try
    End Sub

    Private Sub GetTables_VIEW(ByRef dxf_sb As System.Text.StringBuilder)
        Try
            GetSequenceOfCodes(dxf_sb, 0, "TABLE")
            GetSequenceOfCodes(dxf_sb, 2, "VIEW")
            GetSequenceOfCodes(dxf_sb, 5, ViewHandle.ToString) 'handle
            GetSequenceOfCodes(dxf_sb, 100, "AcDbSymbolTable")
            GetSequenceOfCodes(dxf_sb, 70, "0")
            GetSequenceOfCodes(dxf_sb, 0, "ENDTAB")
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetTables_VIEW", ex)
        End Try
    End Sub

    Private Sub GetTables_UCS(ByRef dxf_sb As System.Text.StringBuilder)
        Try
            GetSequenceOfCodes(dxf_sb, 0, "TABLE")
            GetSequenceOfCodes(dxf_sb, 2, "UCS")
            GetSequenceOfCodes(dxf_sb, 5, UcsHandle.ToString) 'handle
            GetSequenceOfCodes(dxf_sb, 100, "AcDbSymbolTable")
            GetSequenceOfCodes(dxf_sb, 70, "0")
            GetSequenceOfCodes(dxf_sb, 0, "ENDTAB")
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetTables_UCS", ex)
        End Try
    End Sub

    Private Sub GetTables_DIMSTYLE(ByRef dxf_sb As System.Text.StringBuilder)
        Try
            GetSequenceOfCodes(dxf_sb, 0, "TABLE")
            GetSequenceOfCodes(dxf_sb, 2, "DIMSTYLE")
            GetSequenceOfCodes(dxf_sb, 5, DimStylesHandle.ToString) 'handle
            GetSequenceOfCodes(dxf_sb, 100, "AcDbSymbolTable")
            GetSequenceOfCodes(dxf_sb, 70, "1") '1 entity
            GetSequenceOfCodes(dxf_sb, 0, "DIMSTYLE")
            ' DIMSTYLE records carry their own handle in group 105 rather than 5.
            GetSequenceOfCodes(dxf_sb, 105, GetEntityHandle.ToString)
            GetSequenceOfCodes(dxf_sb, 100, "AcDbSymbolTableRecord")
            GetSequenceOfCodes(dxf_sb, 100, "AcDbDimStyleTableRecord")
            GetSequenceOfCodes(dxf_sb, 2, "ISO-25")
            GetSequenceOfCodes(dxf_sb, 70, "0")
            GetSequenceOfCodes(dxf_sb, 3, "")
            GetSequenceOfCodes(dxf_sb, 4, "")
            GetSequenceOfCodes(dxf_sb, 5, "")
            GetSequenceOfCodes(dxf_sb, 6, "")
            GetSequenceOfCodes(dxf_sb, 7, "")
            GetSequenceOfCodes(dxf_sb, 40, "1.0")
            GetSequenceOfCodes(dxf_sb, 41, "2.5")
            GetSequenceOfCodes(dxf_sb, 42, "0.625")
            GetSequenceOfCodes(dxf_sb, 43, "3.75")
            GetSequenceOfCodes(dxf_sb, 44, "1.25")
            GetSequenceOfCodes(dxf_sb, 45, "0.0")
            GetSequenceOfCodes(dxf_sb, 46, "0.0")
            GetSequenceOfCodes(dxf_sb, 47, "0.0")
            GetSequenceOfCodes(dxf_sb, 48, "0.0")
            GetSequenceOfCodes(dxf_sb, 140, "2.5")
            GetSequenceOfCodes(dxf_sb, 141, "2.5")
            GetSequenceOfCodes(dxf_sb, 142, "0.0")
            GetSequenceOfCodes(dxf_sb, 143, "0.03937007874016")
            GetSequenceOfCodes(dxf_sb, 144, "1.0")
            GetSequenceOfCodes(dxf_sb, 145, "0.0")
            GetSequenceOfCodes(dxf_sb, 146, "1.0")
            GetSequenceOfCodes(dxf_sb, 147, "0.625")
            GetSequenceOfCodes(dxf_sb, 71, "0")
            GetSequenceOfCodes(dxf_sb, 72, "0")
            GetSequenceOfCodes(dxf_sb, 73, "0")
            GetSequenceOfCodes(dxf_sb, 74, "0")
            GetSequenceOfCodes(dxf_sb, 75, "0")
            GetSequenceOfCodes(dxf_sb, 76, "0")
            GetSequenceOfCodes(dxf_sb, 77, "1")
            GetSequenceOfCodes(dxf_sb, 78, "8")
            GetSequenceOfCodes(dxf_sb, 170, "0")
            GetSequenceOfCodes(dxf_sb, 171, "3")
            GetSequenceOfCodes(dxf_sb, 172, "1")
            GetSequenceOfCodes(dxf_sb, 173, "0")
            GetSequenceOfCodes(dxf_sb, 174, "0")
            GetSequenceOfCodes(dxf_sb, 175, "0")
            GetSequenceOfCodes(dxf_sb, 176, "0")
            GetSequenceOfCodes(dxf_sb, 177, "0")
            GetSequenceOfCodes(dxf_sb, 178, "0")
            GetSequenceOfCodes(dxf_sb, 270, "2")
            GetSequenceOfCodes(dxf_sb, 271, "2")
            GetSequenceOfCodes(dxf_sb, 272, "2")
            GetSequenceOfCodes(dxf_sb, 273, "2")
            GetSequenceOfCodes(dxf_sb, 274, "3")
            ' This handle must equal the one GetSTYLE_StandardText writes for the Standard style.
            GetSequenceOfCodes(dxf_sb, 340, StyleStandardTextHandle.ToString)
            GetSequenceOfCodes(dxf_sb, 275, "0")
            GetSequenceOfCodes(dxf_sb, 280, "0")
            GetSequenceOfCodes(dxf_sb, 281, "0")
            GetSequenceOfCodes(dxf_sb, 282, "0")
            GetSequenceOfCodes(dxf_sb, 283, "0")
            GetSequenceOfCodes(dxf_sb, 284, "8")
            GetSequenceOfCodes(dxf_sb, 285, "0")
            GetSequenceOfCodes(dxf_sb, 286, "0")
            GetSequenceOfCodes(dxf_sb, 287, "3")
            GetSequenceOfCodes(dxf_sb, 288, "0")
            GetSequenceOfCodes(dxf_sb, 0, "ENDTAB")

        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetTables_DIMSTYLE", ex)
        End Try
    End Sub

    Private Sub GetTables_BLOCK_RECORD(ByRef dxf_sb As System.Text.StringBuilder)
        Try
            GetSequenceOfCodes(dxf_sb, 0, "TABLE")
            GetSequenceOfCodes(dxf_sb, 2, "BLOCK_RECORD")
            GetSequenceOfCodes(dxf_sb, 5, BlockRecordHandle.ToString) 'handle
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 330, "0")
            GetSequenceOfCodes(dxf_sb, 100, "AcDbSymbolTable")
            GetSequenceOfCodes(dxf_sb, 70, "100")

            GetSequenceOfCodes(dxf_sb, 0, "BLOCK_RECORD")
            GetSequenceOfCodes(dxf_sb, 5, ModelSpaceBlockRecordHandle.ToString) 'handle ModelSpace
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 330, BlockRecordHandle.ToString)
            GetSequenceOfCodes(dxf_sb, 100, "AcDbSymbolTableRecord")
            GetSequenceOfCodes(dxf_sb, 100, "AcDbBlockTableRecord")
            GetSequenceOfCodes(dxf_sb, 2, "*Model_Space")

            GetSequenceOfCodes(dxf_sb, 0, "BLOCK_RECORD")
            GetSequenceOfCodes(dxf_sb, 5, PaperSpaceBlockRecordHandle.ToString) 'handle PaperSpace
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 330, BlockRecordHandle.ToString)
            GetSequenceOfCodes(dxf_sb, 100, "AcDbSymbolTableRecord")
            GetSequenceOfCodes(dxf_sb, 100, "AcDbBlockTableRecord")
            GetSequenceOfCodes(dxf_sb, 2, "*Paper_Space")

            ' add to block-records for style sheet
            Dim dicOfStyleMarks As Dictionary(Of String, clsUnEdStyleMark) = unEdExportMain.unEdService.GetUnEdStyle_StyleMarks()
            If Not (dicOfStyleMarks Is Nothing) AndAlso dicOfStyleMarks.Count > 0 Then
                Dim intCounter As Integer = 1
                For Each sMark As KeyValuePair(Of String, clsUnEdStyleMark) In dicOfStyleMarks
                    GetSequenceOfCodes(dxf_sb, 0, "BLOCK_RECORD")
                    ' Style-mark records get handles 22, 23 and so on, in dictionary order.
                    ' GetBlockSection_sellaTiaStyle derives each block's owner as
                    ' PaperSpaceBlockRecordHandle plus its position, so both loops must see the
                    ' marks in the same order for blocks and records to pair up.
                    GetSequenceOfCodes(dxf_sb, 5, (PaperSpaceBlockRecordHandle + intCounter).ToString)
                    intCounter += 1
                    If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 330, BlockRecordHandle.ToString)
                    GetSequenceOfCodes(dxf_sb, 100, "AcDbSymbolTableRecord")
                    GetSequenceOfCodes(dxf_sb, 100, "AcDbBlockTableRecord")
                    GetSequenceOfCodes(dxf_sb, 2, sMark.Key)
                Next
            End If

            GetSequenceOfCodes(dxf_sb, 0, "ENDTAB")
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetTables_BLOCK_RECORD", ex)
        End Try
    End Sub

    Private Sub GetBlockSection(ByRef dxf_sb As System.Text.StringBuilder)
        GetSequenceOfCodes(dxf_sb, 0, "SECTION")
        GetSequenceOfCodes(dxf_sb, 2, "BLOCKS")
        '
        GetBlockSection_Space(dxf_sb)
        ' add blocks for style sheet
        GetBlockSection_sellaTiaStyle(dxf_sb)
        '
        GetSequenceOfCodes(dxf_sb, 0, "ENDSEC")
    End Sub

    Private Sub GetBlockSection_Space(ByRef dxf_sb As System.Text.StringBuilder)
        Try
            Dim EntityHandle As Long = 0
            '
            EntityHandle = GetEntityHandle()
            GetSequenceOfCodes(dxf_sb, 0, "BLOCK")
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 330, ModelSpaceBlockRecordHandle.ToString) 'Can be BlockRecord or refering block name
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbEntity")
            GetSequenceOfCodes(dxf_sb, 8, "0")
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbBlockBegin")
            GetSequenceOfCodes(dxf_sb, 2, "$MODEL_SPACE") 'Name of referred block
            GetSequenceOfCodes(dxf_sb, 70, "0")
            Get3DPoint(dxf_sb, New unEdPoint(0, 0, 0))
            GetSequenceOfCodes(dxf_sb, 3, "$MODEL_SPACE") 'Name of referred block
            GetSequenceOfCodes(dxf_sb, 1, "")
            GetSequenceOfCodes(dxf_sb, 0, "ENDBLK")
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 5, EntityHandle.ToString) 'handle
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 330, ModelSpaceBlockRecordHandle.ToString) 'BlockRecord
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbEntity")
            GetSequenceOfCodes(dxf_sb, 8, "0")
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbBlockEnd")
            '
            EntityHandle = GetEntityHandle()
            GetSequenceOfCodes(dxf_sb, 0, "BLOCK")
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 330, PaperSpaceBlockRecordHandle.ToString)
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbEntity")
            ' Group 67 = 1 marks the block as belonging to paper space.
            GetSequenceOfCodes(dxf_sb, 67, "1")
            GetSequenceOfCodes(dxf_sb, 8, "0")
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbBlockBegin")
            GetSequenceOfCodes(dxf_sb, 2, "$PAPER_SPACE") 'Name of referred block
            GetSequenceOfCodes(dxf_sb, 70, "0")
            Get3DPoint(dxf_sb, New unEdPoint(0, 0, 0))
            GetSequenceOfCodes(dxf_sb, 3, "$PAPER_SPACE") 'Name of referred block
            GetSequenceOfCodes(dxf_sb, 1, "")
            GetSequenceOfCodes(dxf_sb, 0, "ENDBLK")
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 5, EntityHandle.ToString) 'handle
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 330, PaperSpaceBlockRecordHandle.ToString) 'BlockRecord
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbEntity")
            GetSequenceOfCodes(dxf_sb, 67, "1")
            GetSequenceOfCodes(dxf_sb, 8, "0")
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbBlockEnd")
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetBlockSection_Space", ex)
        End Try
    End Sub

    Private Sub GetBlockSection_sellaTiaStyle(ByRef dxf_sb As System.Text.StringBuilder)
        Dim EntityHandle As Long = 0
        Dim dicOfStyleMarks As Dictionary(Of String, clsUnEdStyleMark)

        Try
            dicOfStyleMarks = unEdExportMain.unEdService.GetUnEdStyle_StyleMarks()
            If Not (dicOfStyleMarks Is Nothing) AndAlso dicOfStyleMarks.Count > 0 Then
                ' scan drawing marks
                Dim intMark As Integer = 0
                EntityHandle = 0
                For Each sMark As KeyValuePair(Of String, clsUnEdStyleMark) In dicOfStyleMarks
                    intMark += 1
                    EntityHandle = GetEntityHandle()

                    GetSequenceOfCodes(dxf_sb, 0, "BLOCK")
                    ' The owner of the nth mark block is PaperSpaceBlockRecordHandle + n, the same
                    ' numbering GetTables_BLOCK_RECORD uses for the nth record.
                    If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 330, (PaperSpaceBlockRecordHandle + intMark).ToString)
                    If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbEntity")
                    GetSequenceOfCodes(dxf_sb, 8, "0")
                    If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbBlockBegin")
                    GetSequenceOfCodes(dxf_sb, 2, sMark.Key) 'Name of referred block
                    GetSequenceOfCodes(dxf_sb, 70, "2")

                    ' The block base point is the mark's own origin, so an INSERT puts that origin
                    ' at the insertion point.
                    Get3DPoint(dxf_sb, New unEdPoint(sMark.Value.Definition.Origin.X, sMark.Value.Definition.Origin.Y, 0))

                    GetSequenceOfCodes(dxf_sb, 3, sMark.Key) 'Name of referred block
                    GetSequenceOfCodes(dxf_sb, 1, "")

                    Dim sLineType As String = String.Empty
                    Dim fThickness As Single = 0
                    Dim iColorIndex As Integer = 0
                    Dim lstGeom As New List(Of unEdPoint)
                    ' circle list
                    If Not sMark.Value.Definition.CircleList Is Nothing AndAlso sMark.Value.Definition.CircleList.Count > 0 Then
                        For i As Integer = 0 To sMark.Value.Definition.CircleList.Count - 1 Step 1
                            With sMark.Value.Definition.CircleList(i)
                                GetFeatureStyleCharacteristics(.Pen, sLineType, fThickness, iColorIndex)
                                ' Block geometry is written on layer "0" with colour index 0,
                                ' which DXF treats as BYBLOCK. Each INSERT that places the mark
                                ' therefore decides its colour.
                                GetEntity_CIRCLE(dxf_sb, New unEdPoint(.Origin.X, .Origin.Y, 0), "0", .Radius, False, sLineType, fThickness, 0)
                            End With
                        Next
                    End If
                    ' shape list
                    If Not sMark.Value.Definition.ShapeList Is Nothing AndAlso sMark.Value.Definition.ShapeList.Count > 0 Then
                        For i As Integer = 0 To sMark.Value.Definition.ShapeList.Count - 1 Step 1
                            With sMark.Value.Definition.ShapeList(i)
                                GetFeatureStyleCharacteristics(.Pen, sLineType, fThickness, iColorIndex)
                                ' One list is reused for every shape. This works because each
                                ' entity is fully appended to the builder before the next Clear.
                                lstGeom.Clear()
                                For ii As Integer = 0 To .PointArray.Count - 1 Step 1
                                    lstGeom.Add(New unEdPoint(.PointArray(ii).X, .PointArray(ii).Y, 0))
                                Next
                                If dxf_version >= 1014 Then
                                    ' Shapes are written closed; the polyline list below uses the
                                    ' same call with the closed flag off.
                                    GetEntity_LWPOLYLINE(dxf_sb, lstGeom, "0", True, False, sLineType, fThickness, 0)
                                Else
                                    GetEntity_POLYLINE(dxf_sb, lstGeom, "0", True, False, sLineType, fThickness, 0)
                                End If
                            End With
                        Next
                    End If
                    ' polyline list
                    If Not sMark.Value.Definition.PolylineList Is Nothing AndAlso sMark.Value.Definition.PolylineList.Count > 0 Then
                        For i As Integer = 0 To sMark.Value.Definition.PolylineList.Count - 1 Step 1
                            With sMark.Value.Definition.PolylineList(i)
                                GetFeatureStyleCharacteristics(.Pen, sLineType, fThickness, iColorIndex)
                                lstGeom.Clear()
                                For ii As Integer = 0 To .PointArray.Count - 1 Step 1
                                    lstGeom.Add(New unEdPoint(.PointArray(ii).X, .PointArray(ii).Y, 0))
                                Next
                                If dxf_version >= 1014 Then
                                    GetEntity_LWPOLYLINE(dxf_sb, lstGeom, "0", False, False, sLineType, fThickness, 0)
                                Else
                                    GetEntity_POLYLINE(dxf_sb, lstGeom, "0", False, False, sLineType, fThickness, 0)
                                End If
                            End With
                        Next
                    End If

                    GetSequenceOfCodes(dxf_sb, 0, "ENDBLK")
                    If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 5, EntityHandle.ToString) 'handle
                    If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 330, (PaperSpaceBlockRecordHandle + intMark).ToString) 'BlockRecord
                    GetSequenceOfCodes(dxf_sb, 8, "0")
                    If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbBlockEnd")
                Next
            End If

        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetBlockSection_sellaTiaStyle", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Picks a style source for each table. If MapPlanName is not a known plan, it is used as a
    ''' thematic map name for every table. If it is a plan, the table's thematic map in that plan is
    ''' used when there is one; otherwise the plan's draw-as-default flag decides. An empty
    ''' MapPlanName means default drawing.
    ''' </summary>
    Private Sub GetEntitiesSection(ByRef dxf_sb As System.Text.StringBuilder, lstOfTables As List(Of String), Optional MapPlanName As String = "", Optional boolSelectedOnly As Boolean = False)
        Try
            GetSequenceOfCodes(dxf_sb, 0, "SECTION")
            GetSequenceOfCodes(dxf_sb, 2, "ENTITIES")

            ' add styling info to entities
            Dim idxOfThemaMap As Integer = -1
            Dim strThemaMap As String = String.Empty
            Dim bTableNotExistsInPlan As Boolean = False
            Dim lstPlan As List(Of String) = unEdExportMain.unEdService.GetListOfPlanNames()
            If lstPlan Is Nothing OrElse Not lstPlan.Contains(MapPlanName) Then bTableNotExistsInPlan = True
            '
            'add layers
            Dim sTable As IFeatureTable = Nothing
            Dim bDrawAsDefault As Boolean = True
            ' bDrawAsDefault and idxOfThemaMap are set in every branch on each pass, so no setting
            ' carries over from one table to the next.
            For i As Integer = 0 To lstOfTables.Count - 1 Step 1
                sTable = unEdExportMain.unEdService.Table(lstOfTables(i))
                If MapPlanName.Length > 0 Then
                    If bTableNotExistsInPlan Then
                        bDrawAsDefault = False
                        idxOfThemaMap = unEdExportMain.unEdService.GetThemaMapIndex(MapPlanName, lstOfTables(i))
                    Else
                        strThemaMap = unEdExportMain.unEdService.GetTableInPlan_ThematicMapName(MapPlanName, lstOfTables(i))
                        If strThemaMap.Length > 0 Then
                            bDrawAsDefault = False
                            idxOfThemaMap = unEdExportMain.unEdService.GetThemaMapIndex(strThemaMap, lstOfTables(i))
                        Else
                            bDrawAsDefault = unEdExportMain.unEdService.GetTableInPlan_DrawAsDefault(MapPlanName, lstOfTables(i))
                            idxOfThemaMap = -1
                        End If
                    End If
                Else
                    bDrawAsDefault = True
                    idxOfThemaMap = -1
                End If

                ' Feature types not listed here are skipped. Annotation layers never receive a
                ' thematic index.
                Select Case sTable.FeatureType
                    Case enumFeatureType.Point
                        Call GetEntitiesInLayer_POINT(dxf_sb, sTable, bDrawAsDefault, idxOfThemaMap, boolSelectedOnly)
                    Case enumFeatureType.Edge
                        Call GetEntitiesInLayer_EDGE(dxf_sb, sTable, bDrawAsDefault, idxOfThemaMap, boolSelectedOnly)
                    Case enumFeatureType.Region
                        Call GetEntitiesInLayer_REGION(dxf_sb, sTable, bDrawAsDefault, idxOfThemaMap, boolSelectedOnly)
                    Case enumFeatureType.enumText
                        Call GetEntitiesInLayer_ANNOTATION(dxf_sb, sTable, bDrawAsDefault, boolSelectedOnly)
                End Select
            Next i

            GetSequenceOfCodes(dxf_sb, 0, "ENDSEC")
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetEntitiesSection", ex)
        End Try
    End Sub

#Region " Feature types to entitites "
    ''' <summary>
    ''' Writes each enabled point feature as a block INSERT when its style names a point symbol,
    ''' otherwise as a CIRCLE. Both are placed at the first vertex, so every feature needs at least
    ''' one vertex.
    ''' </summary>
    Private Sub GetEntitiesInLayer_POINT(ByRef dxf_sb As System.Text.StringBuilder, ByVal sTable As IFeatureTable, bDrawAsDefault As Boolean, ThemaMapIndex As Integer, Optional boolSelectedOnly As Boolean = False)
        Try
            ' With boolSelectedOnly, the filter becomes "ENABLED=True and SELECTED=True".
            Dim strCondition As String = "ENABLED=True"
            If boolSelectedOnly Then strCondition = strCondition & " and SELECTED=True"
            Dim lstOfFeature As List(Of IFeature) = sTable.SelectFeatures(strCondition)
            '
            If Not lstOfFeature Is Nothing AndAlso lstOfFeature.Count > 0 Then
                Dim sLineType As String = String.Empty
                Dim fThickness As Single = 0
                Dim iColorIndex As Integer = 0
                Dim iBrushColorIndex As Integer = 0
                Dim obj_point_style As IGraphicObjectPointStyle = Nothing
                Dim obj_style As IGraphicObjectStyle = Nothing
                Dim blockRadius As Single = 0.5
                ' bDrawAsDefault is fixed for the whole call. In the default branch, blockRadius
                ' is never changed and every circle gets radius 0.5.
                For iFeature As Integer = 0 To lstOfFeature.Count - 1 Step 1
                    '---------------------------------------------------------------
                    'get feature style
                    '--------------------------------------------------
                    If Not bDrawAsDefault Then
                        If ThemaMapIndex > -1 Then 'thema map
                            obj_style = unEdExportMain.unEdService.GetFeatureThemaStyle(lstOfFeature(iFeature), ThemaMapIndex)
                        Else
                            obj_style = lstOfFeature(iFeature).Style
                            If obj_style Is Nothing Then
                                obj_style = unEdExportMain.unEdService.GetFeatureSubTypeStyle(lstOfFeature(iFeature))
                            End If
                        End If
                        'get feature style point params:
                        'type of marker name, size, orientation, color
                        GetFeatureStyleCharacteristics(obj_style, sLineType, fThickness, iColorIndex, iBrushColorIndex)
                        '
                        obj_point_style = DirectCast(obj_style, IGraphicObjectPointStyle)
                        If Not obj_point_style Is Nothing Then
                            ' The radius is half the style diameter: diameter 3 gives 1.5, which
                            ' becomes the INSERT scale. A diameter of 0 or less falls back to 0.5.
                            If CType(obj_point_style, IGraphicObjectRegionStyle).Diameter > 0.0 Then
                                blockRadius = (CType(obj_point_style, IGraphicObjectRegionStyle).Diameter / 2.0)
                            Else
                                blockRadius = 0.5
                            End If
                            If obj_point_style.unEdPointStyle.Length > 0 Then
                                If ThemaMapIndex > -1 Then
                                    ' Under a thematic map, a pen that resolved to ACI 7 at width
                                    ' 1.0 gives way to a non-zero fill colour.
                                    If iColorIndex = 7 AndAlso fThickness = 1.0 AndAlso iBrushColorIndex > 0 Then iColorIndex = iBrushColorIndex
                                End If
                                Call GetEntity_INSERT(dxf_sb, lstOfFeature(iFeature).GraphicObject.Vertexes(0), sTable.Name, obj_point_style.unEdPointStyle, blockRadius, 0.0, bDrawAsDefault, sLineType, fThickness, iColorIndex)
                            Else
                                ' Without a symbol name the point becomes a circle, and the
                                ' fill-colour substitution above does not apply.
                                Call GetEntity_CIRCLE(dxf_sb, lstOfFeature(iFeature).GraphicObject.Vertexes(0), sTable.Name, blockRadius, bDrawAsDefault, sLineType, fThickness, iColorIndex)
                            End If
                        Else
                            blockRadius = 0.5
                            Call GetEntity_CIRCLE(dxf_sb, lstOfFeature(iFeature).GraphicObject.Vertexes(0), sTable.Name, blockRadius, bDrawAsDefault, sLineType, fThickness, iColorIndex)
                        End If
                    Else 'draw as default
                        Call GetEntity_CIRCLE(dxf_sb, lstOfFeature(iFeature).GraphicObject.Vertexes(0), sTable.Name, blockRadius, bDrawAsDefault, "", 0.0, 0)
                    End If
                Next iFeature 'next graphic object of layer
            End If
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetEntitiesInLayer_POINT", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes each enabled line feature as LINE, LWPOLYLINE or POLYLINE, then adds any symbols its
    ''' edge style places along the line.
    ''' </summary>
    Private Sub GetEntitiesInLayer_EDGE(ByRef dxf_sb As System.Text.StringBuilder, ByVal sTable As IFeatureTable, bDrawAsDefault As Boolean, ThemaMapIndex As Integer, Optional boolSelectedOnly As Boolean = False)
        Try
            Dim strCondition As String = "ENABLED=True"
            If boolSelectedOnly Then strCondition = strCondition & " and SELECTED=True"
            Dim lstOfFeature As List(Of IFeature) = sTable.SelectFeatures(strCondition)
            '
            If Not lstOfFeature Is Nothing AndAlso lstOfFeature.Count > 0 Then
                ' In default drawing, obj_style is never assigned and stays Nothing, so no line
                ' symbols are written.
                Dim obj_style As IGraphicObjectStyle = Nothing
                Dim sLineType As String = String.Empty
                Dim fThickness As Single = 0
                Dim iColorIndex As Integer = 0
                Dim iBrushColorIndex As Integer = 0
                'get layer lines
                For iFeature As Integer = 0 To lstOfFeature.Count - 1 Step 1
                    '---------------------------------------------------------------
                    'get feature style
                    '--------------------------------------------------
                    If Not bDrawAsDefault Then
                        If ThemaMapIndex > -1 Then 'thema map
                            obj_style = unEdExportMain.unEdService.GetFeatureThemaStyle(lstOfFeature(iFeature), ThemaMapIndex)
                        Else
                            obj_style = lstOfFeature(iFeature).Style
                            If obj_style Is Nothing Then
                                obj_style = unEdExportMain.unEdService.GetFeatureSubTypeStyle(lstOfFeature(iFeature))
                            End If
                        End If
                        'get feature style line params:
                        'line thickness, color
                        GetFeatureStyleCharacteristics(obj_style, sLineType, fThickness, iColorIndex, iBrushColorIndex)
                    End If

                    '-----------------------------------------------------
                    'create object from graphics object for entitity
                    '------------------------------------------------------
                    'graphic object
                    Select Case lstOfFeature(iFeature).GraphicObject.Type
                        Case enumGraphicObjectType.UsekObjekt
                            ' A polyline with exactly two vertices becomes a single LINE entity.
                            If lstOfFeature(iFeature).GraphicObject.Vertexes.Count = 2 Then
                                Call GetEntity_LINE(dxf_sb, lstOfFeature(iFeature).GraphicObject.Vertexes(0), lstOfFeature(iFeature).GraphicObject.Vertexes(1), sTable.Name, bDrawAsDefault, sLineType, fThickness, iColorIndex)
                            Else
                                If dxf_version >= 1014 Then
                                    Call GetEntity_LWPOLYLINE(dxf_sb, lstOfFeature(iFeature).GraphicObject.Vertexes, sTable.Name, False, bDrawAsDefault, sLineType, fThickness, iColorIndex)
                                Else
                                    Call GetEntity_POLYLINE(dxf_sb, lstOfFeature(iFeature).GraphicObject.Vertexes, sTable.Name, False, bDrawAsDefault, sLineType, fThickness, iColorIndex)
                                End If
                            End If
                        ' A spline is written as its vertices joined by straight segments.
                        Case enumGraphicObjectType.GRIP
                            If dxf_version >= 1014 Then
                                Call GetEntity_LWPOLYLINE(dxf_sb, lstOfFeature(iFeature).GraphicObject.Vertexes, sTable.Name, False, bDrawAsDefault, sLineType, fThickness, iColorIndex)
                            Else
                                Call GetEntity_POLYLINE(dxf_sb, lstOfFeature(iFeature).GraphicObject.Vertexes, sTable.Name, False, bDrawAsDefault, sLineType, fThickness, iColorIndex)
                            End If
                        ' This type is always written as POLYLINE, whatever the version.
                        Case enumGraphicObjectType.UsekObjekt
                            Call GetEntity_POLYLINE(dxf_sb, lstOfFeature(iFeature).GraphicObject.Vertexes, sTable.Name, False, bDrawAsDefault, sLineType, fThickness, iColorIndex)
                    End Select
                    'extend of Edge style is line symbols
                    If Not obj_style Is Nothing AndAlso CType(obj_style, clsGraphicObjectEdgeStyle).unEdEdgeStyle.Length > 0 Then
                        Call GetEntitiesInLayer_LINE_SYMBOL(dxf_sb, lstOfFeature(iFeature).GraphicObject.Vertexes, CType(obj_style, clsGraphicObjectEdgeStyle).unEdEdgeStyle, bDrawAsDefault, sLineType, fThickness, iColorIndex)
                    End If
                Next iFeature 'next graphic object of layer
            End If
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetEntitiesInLayer_EDGE", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes each enabled area feature as a closed polyline, a rectangle or an ellipse.
    ''' </summary>
    Private Sub GetEntitiesInLayer_REGION(ByRef dxf_sb As System.Text.StringBuilder, ByVal sTable As IFeatureTable, bDrawAsDefault As Boolean, ThemaMapIndex As Integer, Optional boolSelectedOnly As Boolean = False)
        Try
            Dim strCondition As String = "ENABLED=True"
            If boolSelectedOnly Then strCondition = strCondition & " and SELECTED=True"
            Dim lstOfFeature As List(Of IFeature) = sTable.SelectFeatures(strCondition)
            '
            If Not lstOfFeature Is Nothing AndAlso lstOfFeature.Count > 0 Then
                Dim obj_style As IGraphicObjectStyle = Nothing
                Dim sLineType As String = String.Empty
                Dim fThickness As Single = 0
                Dim iColorIndex As Integer = 0
                Dim iBrushColorIndex As Integer = 0
                For iFeature As Integer = 0 To lstOfFeature.Count - 1 Step 1
                    '---------------------------------------------------------------
                    'get feature style
                    '--------------------------------------------------
                    If Not bDrawAsDefault Then
                        If ThemaMapIndex > -1 Then 'thema map
                            obj_style = unEdExportMain.unEdService.GetFeatureThemaStyle(lstOfFeature(iFeature), ThemaMapIndex)
                        Else
                            obj_style = lstOfFeature(iFeature).Style
                            If obj_style Is Nothing Then
                                obj_style = unEdExportMain.unEdService.GetFeatureSubTypeStyle(lstOfFeature(iFeature))
                            End If
                        End If
                        'get feature style line params:
                        'line thickness, color
                        GetFeatureStyleCharacteristics(obj_style, sLineType, fThickness, iColorIndex, iBrushColorIndex)
                        '
                        If ThemaMapIndex > -1 Then
                            ' Same rule as for points: under a thematic map, a pen that resolved
                            ' to ACI 7 at width 1.0 takes the fill colour when one is set.
                            If iColorIndex = 7 AndAlso fThickness = 1.0 AndAlso iBrushColorIndex > 0 Then iColorIndex = iBrushColorIndex
                        End If
                    End If

                    '-----------------------------------------------------
                    'create object from graphics object for entitity
                    '------------------------------------------------------
                    'graphic object
                    Select Case lstOfFeature(iFeature).GraphicObject.Type
                        Case enumGraphicObjectType.enumPolygon
                            If dxf_version >= 1014 Then
                                Call GetEntity_LWPOLYLINE(dxf_sb, lstOfFeature(iFeature).GraphicObject.Vertexes, sTable.Name, True, bDrawAsDefault, sLineType, fThickness, iColorIndex)
                            Else
                                Call GetEntity_POLYLINE(dxf_sb, lstOfFeature(iFeature).GraphicObject.Vertexes, sTable.Name, True, bDrawAsDefault, sLineType, fThickness, iColorIndex)
                            End If
                        Case enumGraphicObjectType.BOX
                            ' The first two vertices are taken as opposite corners.
                            Call GetEntity_RECT(dxf_sb, lstOfFeature(iFeature).GraphicObject.Vertexes(0), lstOfFeature(iFeature).GraphicObject.Vertexes(1), sTable.Name, bDrawAsDefault, sLineType, fThickness, iColorIndex)
                        Case enumGraphicObjectType.ELLIPSE
                            ' The first two vertices are the corners of the ellipse's bounding
                            ' box.
                            Call GetEntity_ELLIPSE(dxf_sb, lstOfFeature(iFeature).GraphicObject.Vertexes(0), lstOfFeature(iFeature).GraphicObject.Vertexes(1), sTable.Name, bDrawAsDefault, sLineType, fThickness, iColorIndex)
                    End Select
                Next iFeature 'next graphic object of layer
            End If
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetEntitiesInLayer_REGION", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Every feature style must be an IGraphicObjectTextStyle. Features whose text is Nothing or
    ''' blank are skipped. In default drawing, the table's DefaultStyle supplies size and alignment,
    ''' while the feature supplies its own text and orientation.
    ''' </summary>
    Private Sub GetEntitiesInLayer_ANNOTATION(ByRef dxf_sb As System.Text.StringBuilder, ByVal sTable As IFeatureTable, bDrawAsDefault As Boolean, Optional boolSelectedOnly As Boolean = False)
        Try
            Dim strCondition As String = "ENABLED=True"
            If boolSelectedOnly Then strCondition = strCondition & " and SELECTED=True"
            Dim lstOfFeature As List(Of IFeature) = sTable.SelectFeatures(strCondition)
            '
            If Not lstOfFeature Is Nothing AndAlso lstOfFeature.Count > 0 Then
                Dim sLineType As String = String.Empty
                Dim fThickness As Single = 0
                Dim iColorIndex As Integer = 0
                Dim iBrushColorIndex As Integer = 0
                For iFeature As Integer = 0 To lstOfFeature.Count - 1 Step 1
                    If Not CType(lstOfFeature(iFeature).Style, IGraphicObjectTextStyle).Text Is Nothing AndAlso CType(lstOfFeature(iFeature).Style, IGraphicObjectTextStyle).Text.Trim.Length > 0 Then
                        If bDrawAsDefault Then
                            GetEntity_CheckSpecialTextFormat(dxf_sb, New unEdPoint(lstOfFeature(iFeature).GraphicObject.Vertexes(0)), sTable.Name, CType(lstOfFeature(iFeature).Style, IGraphicObjectTextStyle).Text, CType(lstOfFeature(iFeature).Style, IGraphicObjectTextStyle).Font.Orientation, sTable.DefaultStyle, bDrawAsDefault)
                        Else
                            GetFeatureStyleCharacteristics(lstOfFeature(iFeature).Style, sLineType, fThickness, iColorIndex, iBrushColorIndex)
                            GetEntity_CheckSpecialTextFormat(dxf_sb, New unEdPoint(lstOfFeature(iFeature).GraphicObject.Vertexes(0)), sTable.Name, CType(lstOfFeature(iFeature).Style, IGraphicObjectTextStyle).Text, CType(lstOfFeature(iFeature).Style, IGraphicObjectTextStyle).Font.Orientation, lstOfFeature(iFeature).Style, bDrawAsDefault, sLineType, fThickness, iColorIndex)
                        End If
                    End If
                Next iFeature
            End If
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetEntitiesInLayer_ANNOTATION", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Places symbol blocks along a line on layer ENTITY_LINE_SYMBOLS. If the style name is not in
    ''' the dictionary, or it has no marks, nothing is written. There is no Try here, so an
    ''' exception ends the calling layer through its handler.
    ''' </summary>
    Private Sub GetEntitiesInLayer_LINE_SYMBOL(ByRef dxf_sb As System.Text.StringBuilder, ByVal vertexes As List(Of unEdPoint), ByVal sellaTiaEdgeStyle As String, bDrawAsDefault As Boolean, Optional line_type As String = "", Optional thickness As Single = 0, Optional color_index As Integer = 0)
        Dim iLine As Integer = 0
        Dim pPoint As unEdPoint = Nothing
        Dim fAngle As Double = 0
        ' add line symbols to map
        Dim fSymbolScale As Single = 0.1
        Dim dicOfLineStyles As Dictionary(Of String, clsUnEdStyleLine) = unEdExportMain.unEdService.GetUnEdStyle_StyleLines()
        If dicOfLineStyles.ContainsKey(sellaTiaEdgeStyle) AndAlso Not dicOfLineStyles.Item(sellaTiaEdgeStyle).WithMark Is Nothing AndAlso dicOfLineStyles.Item(sellaTiaEdgeStyle).WithMark.Count > 0 Then
            Dim fLineLength As Double = unEdExportMain.LengthOfPolyline(vertexes)
            Dim iter As Double = fLineLength / 2
            For i As Integer = 0 To dicOfLineStyles.Item(sellaTiaEdgeStyle).WithMark.Count - 1 Step 1
                ' not define interval - symbol in center of line
                If dicOfLineStyles.Item(sellaTiaEdgeStyle).WithMark(i).Interval = Integer.MaxValue Then
                    ' For length 50 and Center 20, the symbol goes at 25 + 2 = 27. The position is
                    ' clamped to 0..length.
                    iter = fLineLength / 2 + dicOfLineStyles.Item(sellaTiaEdgeStyle).WithMark(i).Center * fSymbolScale
                    If iter < 0 Then iter = 0
                    If iter > fLineLength Then iter = fLineLength
                    pPoint = unEdExportMain.PointOnPolylineFromDistance(vertexes, iter, iLine, False)
                    fAngle = unEdExportMain.AngleOfLine_Smernice(vertexes(iLine).X, vertexes(iLine).Y, vertexes(iLine + 1).X, vertexes(iLine + 1).Y)
                    GetEntity_INSERT(dxf_sb, pPoint, "ENTITY_LINE_SYMBOLS", dicOfLineStyles.Item(sellaTiaEdgeStyle).WithMark(i).Name, fSymbolScale, fAngle, bDrawAsDefault, line_type, thickness, color_index)
                    ' each defined interval on line
                Else
                    ' Interval 100 on a line of length 35 gives symbols at 10, 20 and 30. The loop
                    ' ends only when Interval is positive.
                    iter = dicOfLineStyles.Item(sellaTiaEdgeStyle).WithMark(i).Interval * fSymbolScale
                    Do While iter < fLineLength
                        pPoint = unEdExportMain.PointOnPolylineFromDistance(vertexes, iter, iLine, False)
                        fAngle = unEdExportMain.AngleOfLine_Smernice(vertexes(iLine).X, vertexes(iLine).Y, vertexes(iLine + 1).X, vertexes(iLine + 1).Y)
                        GetEntity_INSERT(dxf_sb, pPoint, "ENTITY_LINE_SYMBOLS", dicOfLineStyles.Item(sellaTiaEdgeStyle).WithMark(i).Name, fSymbolScale, fAngle, bDrawAsDefault, line_type, thickness, color_index)
                        iter += dicOfLineStyles.Item(sellaTiaEdgeStyle).WithMark(i).Interval * fSymbolScale
                    Loop
                End If
            Next
        End If
    End Sub
#End Region

#Region " Entities "
    ''' <summary>
    ''' Writes the entity type and layer, then the style groups. When drawing as default, the entity
    ''' takes linetype BYLAYER and colour 256 (BYLAYER), so the layer record decides. Otherwise the
    ''' linetype and colour are written explicitly, and colour 0 means BYBLOCK.
    ''' </summary>
    Private Sub GetEntity_CommonGroupCodes(ByRef dxf_sb As System.Text.StringBuilder, KindName As String, LayerName As String, bDrawAsDefault As Boolean, line_type As String, thickness As Single, color_index As Integer, Optional bShowThickness As Boolean = False)
        GetSequenceOfCodes(dxf_sb, 0, KindName)
        If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 5, GetEntityHandle.ToString) 'handle
        If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbEntity")
        GetSequenceOfCodes(dxf_sb, 8, unEdExportMain.RemoveDiacritismFromText(LayerName))
        If Not bDrawAsDefault Then
            GetSequenceOfCodes(dxf_sb, 6, line_type)
            GetSequenceOfCodes(dxf_sb, 62, color_index.ToString)
            ' Passing bShowThickness as True suppresses group 39; POLYLINE and VERTEX pass True.
            If Not bShowThickness Then GetSequenceOfCodes(dxf_sb, 39, "0") 'thickness, default=0
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 48, "1")  'Linetype scale
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 370, "0")  'Lineweight
        Else
            GetSequenceOfCodes(dxf_sb, 6, "BYLAYER")
            GetSequenceOfCodes(dxf_sb, 62, "256")
        End If
    End Sub

    Private Sub GetEntity_TEXT(ByRef dxf_sb As System.Text.StringBuilder, origin As unEdPoint, LayerName As String, TextValue As String, TextHeight As Single, TextAngle As Single, _
                               TextAlignment As System.Drawing.StringAlignment, TextLineAlignment As System.Drawing.StringAlignment, bDrawAsDefault As Boolean, Optional line_type As String = "", Optional thickness As Single = 0, Optional color_index As Integer = 0)
        GetEntity_CommonGroupCodes(dxf_sb, "TEXT", LayerName, bDrawAsDefault, line_type, thickness, color_index)
        If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbText")
        Get3DPoint(dxf_sb, origin)
        ' The height written is TextHeight scaled by DXF_TextWidthHeightRatio, the same ratio the
        ' special text layouts use to estimate widths.
        GetSequenceOfCodes(dxf_sb, 40, (unEdExportMain.DXF_TextWidthHeightRatio * TextHeight).ToString) 'vyska textu
        '
        TextValue = EncodeNonAsciiCharacters(TextValue)
        '
        GetSequenceOfCodes(dxf_sb, 1, TextValue)
        ' The rotation is in degrees.
        GetSequenceOfCodes(dxf_sb, 50, TextAngle.ToString)
        If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 7, StyleStandardTextName)
        ' Horizontal alignment: Near is left (0), Center is 1 and Far is right (2).
        Select Case TextAlignment
            Case System.Drawing.StringAlignment.Far
                GetSequenceOfCodes(dxf_sb, 72, "2")
            Case System.Drawing.StringAlignment.Center
                GetSequenceOfCodes(dxf_sb, 72, "1")
            Case System.Drawing.StringAlignment.Near
                GetSequenceOfCodes(dxf_sb, 72, "0")
        End Select
        ' The second alignment point equals the insertion point. DXF readers place text by this
        ' point when 72 or 73 is non-zero.
        Get3DPoint(dxf_sb, origin, 1)
        ' Vertical alignment: Far is bottom (1), Center is middle (2) and Near is top (3).
        Select Case TextLineAlignment
            Case System.Drawing.StringAlignment.Far
                GetSequenceOfCodes(dxf_sb, 73, "1")
            Case System.Drawing.StringAlignment.Center
                GetSequenceOfCodes(dxf_sb, 73, "2")
            Case System.Drawing.StringAlignment.Near
                GetSequenceOfCodes(dxf_sb, 73, "3")
        End Select
    End Sub

    Private Sub GetEntity_POINT(ByRef dxf_sb As System.Text.StringBuilder, origin As unEdPoint, LayerName As String, bDrawAsDefault As Boolean, Optional line_type As String = "", Optional thickness As Single = 0, Optional color_index As Integer = 0)
        GetEntity_CommonGroupCodes(dxf_sb, "POINT", LayerName, bDrawAsDefault, line_type, thickness, color_index)
        If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbPoint")
        Get3DPoint(dxf_sb, origin)
    End Sub

    Private Sub GetEntity_CIRCLE(ByRef dxf_sb As System.Text.StringBuilder, origin As unEdPoint, LayerName As String, radius As Double, bDrawAsDefault As Boolean, Optional line_type As String = "", Optional thickness As Single = 0, Optional color_index As Integer = 0)
        GetEntity_CommonGroupCodes(dxf_sb, "CIRCLE", LayerName, bDrawAsDefault, line_type, thickness, color_index)
        If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbCircle")
        Get3DPoint(dxf_sb, origin)
        GetSequenceOfCodes(dxf_sb, 40, radius.ToString)
    End Sub

    ''' <summary>
    ''' Turns a bounding box into an ellipse. Corners (0,0) and (10,4) give centre (5,2), major axis
    ''' (5,0) and ratio 0.4. Equal sides give a circle of radius dx/2, and so does every version
    ''' below 1014.
    ''' </summary>
    Private Sub GetEntity_ELLIPSE(ByRef dxf_sb As System.Text.StringBuilder, left_upstr_point As unEdPoint, right_dwnstr_point As unEdPoint, LayerName As String, bDrawAsDefault As Boolean, Optional line_type As String = "", Optional thickness As Single = 0, Optional color_index As Integer = 0)
        Dim eOrigin As New unEdPoint((left_upstr_point.X + right_dwnstr_point.X) / 2, (left_upstr_point.Y + right_dwnstr_point.Y) / 2, (left_upstr_point.Z + right_dwnstr_point.Z) / 2)
        Dim pMajorAxisPoint As unEdPoint = Nothing
        Dim fMinorMajorRatio As Double = 0
        Dim dx As Double = Math.Abs(right_dwnstr_point.X - left_upstr_point.X)
        Dim dy As Double = Math.Abs(right_dwnstr_point.Y - left_upstr_point.Y)
        '
        If dxf_version >= 1014 Then
            If dx > dy Then
                ' DXF stores the major-axis endpoint relative to the centre, so only the
                ' half-width is written.
                pMajorAxisPoint = New unEdPoint(Math.Abs(right_dwnstr_point.X - eOrigin.X), 0, eOrigin.Z)
                fMinorMajorRatio = dy / dx
                GetEntity_ELLIPSE(dxf_sb, eOrigin, LayerName, pMajorAxisPoint, fMinorMajorRatio, bDrawAsDefault, line_type, thickness, color_index)
            ElseIf dx < dy Then
                pMajorAxisPoint = New unEdPoint(0, Math.Abs(right_dwnstr_point.Y - eOrigin.Y), eOrigin.Z)
                fMinorMajorRatio = dx / dy
                GetEntity_ELLIPSE(dxf_sb, eOrigin, LayerName, pMajorAxisPoint, fMinorMajorRatio, bDrawAsDefault, line_type, thickness, color_index)
            Else
                'Ak je kruh, kreslim ho ako kruh namiesto elipsy
                GetEntity_CIRCLE(dxf_sb, eOrigin, LayerName, dx / 2, bDrawAsDefault, line_type, thickness, color_index)
            End If
        Else
            'elipsa nie je podporovana, kreslim kruh s polomerom podla dlzky X
            GetEntity_CIRCLE(dxf_sb, eOrigin, LayerName, dx / 2, bDrawAsDefault, line_type, thickness, color_index)
        End If

    End Sub

    ''' <summary>
    ''' The ratio is always the smaller side over the larger, so it is at most 1. The sweep runs
    ''' from 0 to 2π, a full ellipse.
    ''' </summary>
    Private Sub GetEntity_ELLIPSE(ByRef dxf_sb As System.Text.StringBuilder, origin As unEdPoint, LayerName As String, major_axis_point As unEdPoint, minor_major_ratio As Double, bDrawAsDefault As Boolean, Optional line_type As String = "", Optional thickness As Single = 0, Optional color_index As Integer = 0)
        GetEntity_CommonGroupCodes(dxf_sb, "ELLIPSE", LayerName, bDrawAsDefault, line_type, thickness, color_index)
        GetSequenceOfCodes(dxf_sb, 100, "AcDbEllipse")
        '
        Get3DPoint(dxf_sb, origin) '10,20,30
        Get3DPoint(dxf_sb, major_axis_point, 1) 'major axis point 11,21,31
        GetSequenceOfCodes(dxf_sb, 40, minor_major_ratio.ToString)
        GetSequenceOfCodes(dxf_sb, 41, "0")
        GetSequenceOfCodes(dxf_sb, 42, (Math.PI * 2).ToString) 'Full sweep
    End Sub

    Private Sub GetEntity_LINE(ByRef dxf_sb As System.Text.StringBuilder, start_point As unEdPoint, end_point As unEdPoint, LayerName As String, bDrawAsDefault As Boolean, Optional line_type As String = "", Optional thickness As Single = 0, Optional color_index As Integer = 0)
        GetEntity_CommonGroupCodes(dxf_sb, "LINE", LayerName, bDrawAsDefault, line_type, thickness, color_index)
        If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbLine")
        Get3DPoint(dxf_sb, start_point)
        Get3DPoint(dxf_sb, end_point, 1)
    End Sub

    ''' <summary>
    ''' Group 90 must equal the number of 10/20 pairs that follow. Closed flag 1 joins the last
    ''' vertex to the first without repeating it.
    ''' </summary>
    Private Sub GetEntity_LWPOLYLINE(ByRef dxf_sb As System.Text.StringBuilder, vertexes As List(Of unEdPoint), LayerName As String, is_closed As Boolean, bDrawAsDefault As Boolean, Optional line_type As String = "", Optional thickness As Single = 0, Optional color_index As Integer = 0)
        GetEntity_CommonGroupCodes(dxf_sb, "LWPOLYLINE", LayerName, bDrawAsDefault, line_type, thickness, color_index)
        GetSequenceOfCodes(dxf_sb, 100, "AcDbPolyline")
        GetSequenceOfCodes(dxf_sb, 90, vertexes.Count.ToString)
        If is_closed Then
            GetSequenceOfCodes(dxf_sb, 70, "1")
        Else
            GetSequenceOfCodes(dxf_sb, 70, "0")
        End If
        '
        For i As Integer = 0 To vertexes.Count - 1 Step 1
            Get2DPoint(dxf_sb, vertexes(i))
        Next i
    End Sub

    ''' <summary>
    ''' Each vertex becomes its own VERTEX entity, and SEQEND closes the list. A closed polyline
    ''' gets flag 9, closed and 3D.
    ''' </summary>
    Private Sub GetEntity_POLYLINE(ByRef dxf_sb As System.Text.StringBuilder, vertexes As List(Of unEdPoint), LayerName As String, is_closed As Boolean, bDrawAsDefault As Boolean, Optional line_type As String = "", Optional thickness As Single = 0, Optional color_index As Integer = 0)
        GetEntity_CommonGroupCodes(dxf_sb, "POLYLINE", LayerName, bDrawAsDefault, line_type, thickness, color_index, True)
        If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDb3dPolyline")
        GetSequenceOfCodes(dxf_sb, 66, "1") 'Entities follow flag (always 1)
        '70 = 8... linetype is generated continuously around the vertices of this
        'polyline Linetype geometry. If not set, then generateLinetype starts with a
        'dash at the first vertex and continues in a regular pattern to the last vertex,
        'where it will also terminate with a dash.
        If is_closed Then
            GetSequenceOfCodes(dxf_sb, 70, "9")
        Else
            GetSequenceOfCodes(dxf_sb, 70, "8")
        End If
        'kazdy bod v polylinei
        For i As Integer = 0 To vertexes.Count - 1 Step 1
            GetEntity_VERTEX(dxf_sb, vertexes(i), LayerName, bDrawAsDefault, line_type, thickness, color_index)
        Next i
        'ukoncenie polylinei
        GetSequenceOfCodes(dxf_sb, 0, "SEQEND")
    End Sub

    Private Sub GetEntity_VERTEX(ByRef dxf_sb As System.Text.StringBuilder, origin As unEdPoint, LayerName As String, bDrawAsDefault As Boolean, Optional line_type As String = "", Optional thickness As Single = 0, Optional color_index As Integer = 0)
        '70 = 32..vertex is a 3D polyline vertex
        GetEntity_CommonGroupCodes(dxf_sb, "VERTEX", LayerName, bDrawAsDefault, line_type, thickness, color_index, True)
        If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbVertex")
        If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDb3dPolylineVertex")
        Get3DPoint(dxf_sb, origin)
        GetSequenceOfCodes(dxf_sb, 70, "32")
    End Sub

    ''' <summary>
    ''' Corners go in order around the box: first corner, (x2, y1), opposite corner, (x1, y2).
    ''' </summary>
    Private Sub GetEntity_RECT(ByRef dxf_sb As System.Text.StringBuilder, left_upper_point As unEdPoint, right_dwnstr_point As unEdPoint, LayerName As String, bDrawAsDefault As Boolean, Optional line_type As String = "", Optional thickness As Single = 0, Optional color_index As Integer = 0)
        Dim vertexes As New List(Of unEdPoint)
        vertexes.Add(left_upper_point)
        vertexes.Add(New unEdPoint(right_dwnstr_point.X, left_upper_point.Y, left_upper_point.Z))
        vertexes.Add(right_dwnstr_point)
        vertexes.Add(New unEdPoint(left_upper_point.X, right_dwnstr_point.Y, right_dwnstr_point.Z))
        If dxf_version >= 1014 Then
            GetEntity_LWPOLYLINE(dxf_sb, vertexes, LayerName, True, bDrawAsDefault, line_type, thickness, color_index)
        Else
            GetEntity_POLYLINE(dxf_sb, vertexes, LayerName, True, bDrawAsDefault, line_type, thickness, color_index)
        End If
    End Sub

    ''' <summary>
    ''' Builds a rectangle from its top-left corner, extending width along the angle and height down
    ''' from it. rotation_angle is in radians. At angle 0, width 4, height 2 and corner (0,0), the
    ''' vertices are (0,0), (4,0), (4,-2) and (0,-2).
    ''' </summary>
    Private Sub GetEntity_RECT(ByRef dxf_sb As System.Text.StringBuilder, left_upper_point As unEdPoint, width As Single, height As Single, rotation_angle As Single, LayerName As String, bDrawAsDefault As Boolean, Optional line_type As String = "", Optional thickness As Single = 0, Optional color_index As Integer = 0)
        Dim vertexes As New List(Of unEdPoint)
        Dim A, B, C As unEdPoint
        Dim lenAB, lenBC As Single
        '
        vertexes.Add(left_upper_point)
        A = New unEdPoint(left_upper_point)
        lenAB = width
        lenBC = 0
        A.X = A.X + (lenAB * Math.Cos(rotation_angle) - lenBC * Math.Sin(rotation_angle))
        A.Y = A.Y + (lenAB * Math.Sin(rotation_angle) + lenBC * Math.Cos(rotation_angle))
        vertexes.Add(A)
        B = New unEdPoint(left_upper_point)
        lenAB = width
        lenBC = -height
        B.X = B.X + (lenAB * Math.Cos(rotation_angle) - lenBC * Math.Sin(rotation_angle))
        B.Y = B.Y + (lenAB * Math.Sin(rotation_angle) + lenBC * Math.Cos(rotation_angle))
        vertexes.Add(B)
        C = New unEdPoint(left_upper_point)
        lenAB = 0
        lenBC = -height
        C.X = C.X + (lenAB * Math.Cos(rotation_angle) - lenBC * Math.Sin(rotation_angle))
        C.Y = C.Y + (lenAB * Math.Sin(rotation_angle) + lenBC * Math.Cos(rotation_angle))
        vertexes.Add(C)
        '
        If dxf_version >= 1014 Then
            GetEntity_LWPOLYLINE(dxf_sb, vertexes, LayerName, True, bDrawAsDefault, line_type, thickness, color_index)
        Else
            GetEntity_POLYLINE(dxf_sb, vertexes, LayerName, True, bDrawAsDefault, line_type, thickness, color_index)
        End If
    End Sub

    ''' <summary>
    ''' BlockName must name a block written in the BLOCKS section. The same scale is used for X and
    ''' Y. Rotation group 50 is omitted at 0, which DXF readers take as the default.
    ''' </summary>
    Private Sub GetEntity_INSERT(ByRef dxf_sb As System.Text.StringBuilder, origin As unEdPoint, LayerName As String, BlockName As String, scale As Single, rotation As Single, bDrawAsDefault As Boolean, Optional line_type As String = "", Optional thickness As Single = 0, Optional color_index As Integer = 0)
        GetEntity_CommonGroupCodes(dxf_sb, "INSERT", LayerName, bDrawAsDefault, line_type, thickness, color_index)
        If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbBlockReference")
        GetSequenceOfCodes(dxf_sb, 2, BlockName)
        Get3DPoint(dxf_sb, origin)
        'Scale X,Y
        GetSequenceOfCodes(dxf_sb, 41, unEdExportMain.GetSQLFormOfNumber(scale))
        GetSequenceOfCodes(dxf_sb, 42, unEdExportMain.GetSQLFormOfNumber(scale))
        'Rotation angle in degree
        If rotation <> 0.0F Then GetSequenceOfCodes(dxf_sb, 50, unEdExportMain.GetSQLFormOfNumber(rotation))
    End Sub
#End Region

#Region " Symbol Tables "
    Private Sub GetVPORT_AddGroup_40_50(ByRef dxf_sb As System.Text.StringBuilder)
        Try
            GetSequenceOfCodes(dxf_sb, 42, "50")
            GetSequenceOfCodes(dxf_sb, 43, "0")
            GetSequenceOfCodes(dxf_sb, 44, "0")
            GetSequenceOfCodes(dxf_sb, 50, "0")
            GetSequenceOfCodes(dxf_sb, 51, "0")
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetVPORT_AddGroup_40_50", ex)
        End Try
    End Sub

    Private Sub GetVPORT_AddGroup_70(ByRef dxf_sb As System.Text.StringBuilder)
        Try
            GetSequenceOfCodes(dxf_sb, 71, "16")
            GetSequenceOfCodes(dxf_sb, 72, "1000")
            GetSequenceOfCodes(dxf_sb, 73, "1")
            GetSequenceOfCodes(dxf_sb, 74, "1")
            GetSequenceOfCodes(dxf_sb, 75, "0")
            GetSequenceOfCodes(dxf_sb, 76, "0")
            GetSequenceOfCodes(dxf_sb, 77, "0")
            GetSequenceOfCodes(dxf_sb, 78, "0")
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetVPORT_AddGroup_70", ex)
        End Try
    End Sub

    Private Sub GetVPORT_AddGroup_TheRest(ByRef dxf_sb As System.Text.StringBuilder)
        Try
            GetSequenceOfCodes(dxf_sb, 281, "0")
            GetSequenceOfCodes(dxf_sb, 65, "0")
            GetSequenceOfCodes(dxf_sb, 110, "0") 'x-ová súradnica bodu počiatku UCS
            GetSequenceOfCodes(dxf_sb, 120, "0") 'y-ová súradnica bodu počiatku UCS
            GetSequenceOfCodes(dxf_sb, 130, "0") 'z-ová súradnica bodu počiatku UCS
            GetSequenceOfCodes(dxf_sb, 111, "1") 'x-ová súradnica vektora X osi UCS
            GetSequenceOfCodes(dxf_sb, 121, "0") 'y-ová súradnica vektora X osi UCS
            GetSequenceOfCodes(dxf_sb, 131, "0") 'z-ová súradnica vektora X osi UCS
            GetSequenceOfCodes(dxf_sb, 112, "0") 'x-ová súradnica vektora Y osi UCS
            GetSequenceOfCodes(dxf_sb, 122, "1") 'y-ová súradnica vektora Y osi UCS
            GetSequenceOfCodes(dxf_sb, 132, "0") 'z-ová súradnica vektora Y osi UCS
            '
            GetSequenceOfCodes(dxf_sb, 79, "0")
            GetSequenceOfCodes(dxf_sb, 146, "0")
            '
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetVPORT_AddGroup_TheRest", ex)
        End Try
    End Sub
#End Region

#Region " Layer type "
    ''' <summary>
    ''' In pattern, a positive entry is a dash length and a negative entry is a gap. Group 40 is the
    ''' sum of absolute values, so {12, -3, 0.5, -3} gives 18.5. A Nothing or empty pattern gives a
    ''' solid linetype with zero elements. Group 72 is the alignment code, which DXF fixes at 65.
    ''' </summary>
    Private Sub GetLTYPE_Simple(ByRef dxf_sb As System.Text.StringBuilder, line_name As String, description As String, ByVal pattern() As Double)
        Try
            GetSequenceOfCodes(dxf_sb, 0, "LTYPE")
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 5, GetEntityHandle.ToString) 'handle
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbSymbolTableRecord")
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbLinetypeTableRecord")
            GetSequenceOfCodes(dxf_sb, 2, line_name)
            GetSequenceOfCodes(dxf_sb, 70, "0")
            GetSequenceOfCodes(dxf_sb, 3, description)
            GetSequenceOfCodes(dxf_sb, 72, "65")
            If Not pattern Is Nothing AndAlso pattern.Length > 0 Then
                'pocet prvkov v linke
                GetSequenceOfCodes(dxf_sb, 73, pattern.Length.ToString)
                'celkova dlzka vzoru
                Dim ipoc As Integer = pattern.Length - 1
                Dim fCelkDlzka As Double = 0.0
                For i As Integer = 0 To ipoc Step 1
                    fCelkDlzka += Math.Abs(pattern(i))
                Next
                GetSequenceOfCodes(dxf_sb, 40, fCelkDlzka.ToString)
                '
                For i As Integer = 0 To ipoc Step 1
                    GetSequenceOfCodes(dxf_sb, 49, pattern(i).ToString)
                Next
            Else 'linia na celu dlzku bez vzoru
                GetSequenceOfCodes(dxf_sb, 73, "0")
                GetSequenceOfCodes(dxf_sb, 40, "0")
            End If
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetLTYPE_Simple", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a three-element pattern: a dash of line_length, then two gaps of half text_size each,
    ''' with text_value drawn in the first gap. The total is line_length + text_size, so line_length
    ''' 10 and text_size 4 give 14, with elements 10, -2 and -2. Group 340 names the text style by
    ''' StyleLinesTextHandle, which must equal the handle GetSTYLE_LineText writes.
    ''' </summary>
    Private Sub GetLTYPE_ComplexSolidLineWithText(ByRef dxf_sb As System.Text.StringBuilder, line_name As String, description As String, line_length As Double, text_value As String, text_size As Double)
        Try
            GetSequenceOfCodes(dxf_sb, 0, "LTYPE")
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 5, GetEntityHandle.ToString) 'handle
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbSymbolTableRecord")
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbLinetypeTableRecord")
            GetSequenceOfCodes(dxf_sb, 2, line_name)
            GetSequenceOfCodes(dxf_sb, 70, "0")
            GetSequenceOfCodes(dxf_sb, 3, description)
            GetSequenceOfCodes(dxf_sb, 72, "65")
            GetSequenceOfCodes(dxf_sb, 73, "3") 'pocet prvkov v line type
            GetSequenceOfCodes(dxf_sb, 40, (line_length + 2.0 * (text_size / 2.0)).ToString) 'celkova dľžka položky
            GetSequenceOfCodes(dxf_sb, 49, line_length.ToString)
            GetSequenceOfCodes(dxf_sb, 74, "0")
            GetSequenceOfCodes(dxf_sb, 49, (-1.0 * text_size / 2.0).ToString)
            GetSequenceOfCodes(dxf_sb, 74, "2")
            GetSequenceOfCodes(dxf_sb, 75, "0")
            GetSequenceOfCodes(dxf_sb, 340, StyleLinesTextHandle.ToString)
            GetSequenceOfCodes(dxf_sb, 46, "1")
            GetSequenceOfCodes(dxf_sb, 50, "0")
            GetSequenceOfCodes(dxf_sb, 44, "0")
            GetSequenceOfCodes(dxf_sb, 45, (-1.0 * text_size / 2.0).ToString)
            GetSequenceOfCodes(dxf_sb, 9, text_value)
            GetSequenceOfCodes(dxf_sb, 49, (-1.0 * text_size / 2.0).ToString)
            GetSequenceOfCodes(dxf_sb, 74, "0")
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetLTYPE_Simple", ex)
        End Try
    End Sub
#End Region

#Region " Layer "
    Private Sub GetLAYER_default(ByRef dxf_sb As System.Text.StringBuilder)
        Try
            GetSequenceOfCodes(dxf_sb, 0, "LAYER")
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 5, GetEntityHandle.ToString) 'handle
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbSymbolTableRecord")
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbLayerTableRecord")
            GetSequenceOfCodes(dxf_sb, 2, "0")
            GetSequenceOfCodes(dxf_sb, 70, "0")
            GetSequenceOfCodes(dxf_sb, 62, "7")
            GetSequenceOfCodes(dxf_sb, 6, "CONTINUOUS")
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetLAYER_default", ex)
        End Try
    End Sub

    Private Sub GetLAYER(ByRef dxf_sb As System.Text.StringBuilder, LayerName As String)
        Try
            Dim iColor As Integer = 7
            '
            GetSequenceOfCodes(dxf_sb, 0, "LAYER")
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 5, GetEntityHandle.ToString) 'handle
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbSymbolTableRecord")
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbLayerTableRecord")
            ' Layer names pass through RemoveDiacritismFromText here and again in
            ' GetEntity_CommonGroupCodes. Both must give the same name, or entities point at a
            ' layer the table does not define. The Tables lookup below still uses the raw name.
            GetSequenceOfCodes(dxf_sb, 2, unEdExportMain.RemoveDiacritismFromText(LayerName))
            GetSequenceOfCodes(dxf_sb, 70, "0")
            'farba
            'pri text - farba fontu
            'pre ine - farba pera
            If unEdExportMain.unEdService.Tables.ContainsKey(LayerName) Then
                Select Case unEdExportMain.unEdService.Table(LayerName).FeatureType
                    Case enumFeatureType.enumText
                        iColor = GetACIFromColor(CType(unEdExportMain.unEdService.Table(LayerName).DefaultStyle, IGraphicObjectTextStyle).Font.Color)
                    Case Else
                        iColor = GetACIFromColor(CType(unEdExportMain.unEdService.Table(LayerName).DefaultStyle, IGraphicObjectEdgeStyle).Pen.Color)
                End Select
            End If
            '
            GetSequenceOfCodes(dxf_sb, 62, iColor.ToString)
            'linetype podla layeru
            Dim strLineType As String = "CONTINUOUS"
            If unEdExportMain.unEdService.Tables.ContainsKey(LayerName) AndAlso unEdExportMain.unEdService.Table(LayerName).FeatureType <> enumFeatureType.enumText Then
                ' Same mapping as in GetFeatureStyleCharacteristics. A name missing from the LTYPE
                ' table would leave the layer pointing at an undefined linetype. Styles with no
                ' case here stay CONTINUOUS.
                Select Case CType(unEdExportMain.unEdService.Table(LayerName).DefaultStyle, IGraphicObjectEdgeStyle).Pen.DashStyle
                    Case Drawing2D.DashStyle.Solid
                        strLineType = "CONTINUOUS"
                    Case Drawing2D.DashStyle.Dash
                        strLineType = "DASH"
                    Case Drawing2D.DashStyle.DashDot
                        strLineType = "DASH_DOT"
                    Case Drawing2D.DashStyle.DashDotDot
                        strLineType = "DASH_DOT"
                    Case Drawing2D.DashStyle.Dot
                        strLineType = "DASH"
                End Select
            Else
                strLineType = "CONTINUOUS"
            End If
            GetSequenceOfCodes(dxf_sb, 6, strLineType)
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetLAYER", ex)
        End Try
    End Sub
#End Region

#Region " Style type "
    Private Sub GetSTYLE_StandardText(ByRef dxf_sb As System.Text.StringBuilder)
        Try
            GetSequenceOfCodes(dxf_sb, 0, "STYLE")
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 5, StyleStandardTextHandle.ToString) 'handle
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbSymbolTableRecord")
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbTextStyleTableRecord")
            GetSequenceOfCodes(dxf_sb, 2, StyleStandardTextName)
            GetSequenceOfCodes(dxf_sb, 70, "0")
            ' A height of 0 lets each TEXT entity set its own height.
            GetSequenceOfCodes(dxf_sb, 40, "0") 'height of text 0 = variable, >0 fixed
            GetSequenceOfCodes(dxf_sb, 41, "1")
            GetSequenceOfCodes(dxf_sb, 50, "0")
            GetSequenceOfCodes(dxf_sb, 71, "0")
            GetSequenceOfCodes(dxf_sb, 42, "1") 'last height used
            GetSequenceOfCodes(dxf_sb, 3, unEdExportMain.DXF_StandardTrueTypeFontName)
            GetSequenceOfCodes(dxf_sb, 4, "")
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetSTYLE_StandardText", ex)
        End Try
    End Sub

    Private Sub GetSTYLE_LineText(ByRef dxf_sb As System.Text.StringBuilder)
        Try
            GetSequenceOfCodes(dxf_sb, 0, "STYLE")
            GetSequenceOfCodes(dxf_sb, 5, StyleLinesTextHandle.ToString) 'handle
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbSymbolTableRecord")
            If dxf_version >= 1014 Then GetSequenceOfCodes(dxf_sb, 100, "AcDbTextStyleTableRecord")
            GetSequenceOfCodes(dxf_sb, 2, StyleLinesTextName)
            GetSequenceOfCodes(dxf_sb, 70, "0")
            ' This style has a fixed height of 5, so text drawn with it ignores entity heights.
            GetSequenceOfCodes(dxf_sb, 40, "5") 'height of text 0 = variable, >0 fixed
            GetSequenceOfCodes(dxf_sb, 41, "1")
            GetSequenceOfCodes(dxf_sb, 50, "0")
            GetSequenceOfCodes(dxf_sb, 71, "0")
            GetSequenceOfCodes(dxf_sb, 42, "5") 'last height used
            GetSequenceOfCodes(dxf_sb, 3, "txt")
            GetSequenceOfCodes(dxf_sb, 4, "")
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetSTYLE_LineText", ex)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Writes one group as two lines: first the code, right-aligned in three characters ("  0", "
    ''' 10", "999"; wider codes are not cut), then the value, formatted by the code's range. Real
    ''' values use "#0.0##", so they keep at most three decimals: 2.128571428571428 becomes "2.129",
    ''' 0.5 stays "0.5" and 7 becomes "7.0". Short and long integers are padded to 6 and 9
    ''' characters. The code line is appended before the value is converted, so if a conversion
    ''' throws, the error is logged and the code line stays in the output without its value.
    ''' </summary>
    Private Sub GetSequenceOfCodes(ByRef dxf_sb As System.Text.StringBuilder, ByVal Code As Integer, ByVal strValue As String)
        Try
            dxf_sb.AppendLine(String.Format("{0,3}", Code.ToString))
            Select Case Code
                Case 0 To 9 'string
                    dxf_sb.AppendLine(strValue)
                Case 10 To 59 'real
                    ' String.Format uses the current culture, so a culture with a decimal comma
                    ' gives "2,129". The pattern has no group separator, so the only comma that
                    ' can appear is the decimal one, and the next call turns it into a dot.
                    dxf_sb.AppendLine(CheckNumericDecimalSeparatorIsDot(String.Format("{0:#0.0##}", CDbl(unEdExportMain.StringToNumber(strValue)))))
                Case 60 To 79 'small int (short)
                    ' CShort accepts only whole numbers in -32768..32767; "40000" or "1.5x" throws
                    ' here.
                    dxf_sb.AppendLine(String.Format("{0,6}", CShort(strValue)))
                Case 90 To 99 'int
                    dxf_sb.AppendLine(String.Format("{0,9}", CInt(strValue)))
                Case 100, 102 'string / control string
                    dxf_sb.AppendLine(strValue)
                Case 105 'handle value
                    dxf_sb.AppendLine(strValue)
                Case 110 To 149 'real
                    dxf_sb.AppendLine(CheckNumericDecimalSeparatorIsDot(String.Format("{0:#0.0##}", CDbl(unEdExportMain.StringToNumber(strValue)))))
                Case 170 To 179 'small int (short)
                    dxf_sb.AppendLine(String.Format("{0,6}", CShort(strValue)))
                Case 210 To 239 'real
                    dxf_sb.AppendLine(CheckNumericDecimalSeparatorIsDot(String.Format("{0:#0.0##}", CDbl(unEdExportMain.StringToNumber(strValue)))))
                Case 270 To 289 'small int (short)
                    dxf_sb.AppendLine(String.Format("{0,6}", CShort(strValue)))
                Case 290 To 299 'boolean
                    dxf_sb.AppendLine(strValue)
                Case 300 To 309 'string
                    dxf_sb.AppendLine(strValue)
                Case 310 To 369 'entity handle value (hex format)
                    dxf_sb.AppendLine(strValue)
                Case 370 To 389 'small int (short)
                    dxf_sb.AppendLine(String.Format("{0,6}", CShort(strValue)))
                Case 390 To 399 'entity handle value (hex format)
                    dxf_sb.AppendLine(strValue)
                Case 400 To 409 'small int (short)
                    dxf_sb.AppendLine(String.Format("{0,6}", CShort(strValue)))
                Case 410 To 419 'string
                    dxf_sb.AppendLine(strValue)
                Case 999 'comment
                    dxf_sb.AppendLine(strValue)
                Case 1000 To 1009 'string
                    dxf_sb.AppendLine(strValue)
                Case 1010 To 1059 'real
                    dxf_sb.AppendLine(CheckNumericDecimalSeparatorIsDot(String.Format("{0:#0.0##}", CDbl(unEdExportMain.StringToNumber(strValue)))))
                Case 1060 To 1070 'small int (short)
                    dxf_sb.AppendLine(String.Format("{0,6}", CShort(strValue)))
                Case 1071 'int
                    dxf_sb.AppendLine(String.Format("{0,9}", CInt(strValue)))
                Case Else
                    dxf_sb.AppendLine(strValue)
            End Select
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetSequenceOfCodes", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only commas are replaced. This relies on callers formatting with "#0.0##", which never
    ''' inserts thousands separators.
    ''' </summary>
    Private Function CheckNumericDecimalSeparatorIsDot(numVal As String) As String
        If numVal.Contains(",") Then
            numVal = numVal.Replace(",", ".")
        End If
        Return numVal
    End Function

    ''' <summary>
    ''' intShift picks the coordinate pair: 0 writes 10/20, 1 writes 11/21, 2 writes 12/22. No Z
    ''' group is written.
    ''' </summary>
    Private Sub Get2DPoint(ByRef dxf_sb As System.Text.StringBuilder, p As unEdPoint, Optional intShift As Integer = 0)
        Try
            If intShift <> 0 Then
                GetSequenceOfCodes(dxf_sb, 10 + intShift, p.X.ToString)
                GetSequenceOfCodes(dxf_sb, 20 + intShift, p.Y.ToString)
            Else
                GetSequenceOfCodes(dxf_sb, 10, p.X.ToString)
                GetSequenceOfCodes(dxf_sb, 20, p.Y.ToString)
            End If
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:Get2DPoint", ex)
        End Try
    End Sub

    ''' <summary>
    ''' As Get2DPoint, plus 30 + intShift for Z; shift 1 writes 11/21/31.
    ''' </summary>
    Private Sub Get3DPoint(ByRef dxf_sb As System.Text.StringBuilder, p As unEdPoint, Optional intShift As Integer = 0)
        Try
            If intShift <> 0 Then
                GetSequenceOfCodes(dxf_sb, 10 + intShift, p.X.ToString)
                GetSequenceOfCodes(dxf_sb, 20 + intShift, p.Y.ToString)
                GetSequenceOfCodes(dxf_sb, 30 + intShift, p.Z.ToString)
            Else
                GetSequenceOfCodes(dxf_sb, 10, p.X.ToString)
                GetSequenceOfCodes(dxf_sb, 20, p.Y.ToString)
                GetSequenceOfCodes(dxf_sb, 30, p.Z.ToString)
            End If
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:Get3DPoint", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the current counter and then advances it. The Return value is taken before Finally
    ''' runs, so the first call returns 100 and leaves 101. Generated handles start at 100, which
    ''' keeps them apart from the fixed table handles 8 to 21 and the text style handles 90 and 91.
    ''' </summary>
    Private Function GetEntityHandle() As Long
        Try
            Return entity_handle
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetEntityHandle", ex)
        Finally
            entity_handle += 1
        End Try
    End Function

    Private Function EncodeNonAsciiCharacters(unicode_text As String) As String
        Dim sb As New System.Text.StringBuilder()
        Try
            Dim i As Integer = 0
            For Each c As Char In unicode_text
                i = Convert.ToInt32(c)
                If i > 127 Then
                    sb.Append(String.Format("\U+{0:x4}", i))
                Else
                    sb.Append(c)
                End If
            Next
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:EncodeNonAsciiCharacters", ex)
        End Try
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Resets all four outputs before reading. A Nothing style therefore yields CONTINUOUS, 0, 0,
    ''' 0, and nothing carries over from the previous feature. Every style that is not an annotation
    ''' style is read through IGraphicObjectEdgeStyle.Pen, so point and region styles must implement
    ''' that interface too. The fill colour is read only for point and region styles.
    ''' </summary>
    Private Sub GetFeatureStyleCharacteristics(ByRef feature_style As IGraphicObjectStyle, ByRef line_type As String, ByRef thickness As Single, ByRef color_index As Integer, ByRef brush_color_index As Integer)
        ' brush_color_index (fill color for point and region)
        Try
            line_type = "CONTINUOUS"
            thickness = 0
            color_index = 0
            brush_color_index = 0

            If feature_style Is Nothing Then Exit Sub
            If feature_style.FeatureType <> enumFeatureType.enumText Then
                ' linetype
                GetFeatureStyleCharacteristics(CType(feature_style, IGraphicObjectEdgeStyle).Pen, line_type, thickness, color_index)
                If feature_style.FeatureType = enumFeatureType.Point Then
                    brush_color_index = GetACIFromColor(CType(CType(feature_style, IGraphicObjectPointStyle), IGraphicObjectRegionStyle).Brush.ForeColor)
                ElseIf feature_style.FeatureType = enumFeatureType.Region Then
                    brush_color_index = GetACIFromColor(CType(feature_style, IGraphicObjectRegionStyle).Brush.ForeColor)
                End If
            Else
                'text: thickness = velkost fontu, color_index = farba fontu
                thickness = CType(feature_style, IGraphicObjectTextStyle).Font.Size
                color_index = GetACIFromColor(CType(feature_style, IGraphicObjectTextStyle).Font.Color)
            End If
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetFeatureStyleCharacteristics", ex)
        End Try
    End Sub
    ''' <summary>
    ''' A Nothing pen leaves all outputs as they were. DashStyle values with no case here, such as
    ''' Custom, also leave line_type unchanged. The five-argument overload sets it to CONTINUOUS
    ''' first, but the block writer passes in whatever the previous pen left. Dot maps to DASH and
    ''' DashDotDot to DASH_DOT because the LTYPE table defines only three linetypes. Keep this
    ''' mapping naming only those three, and in step with GetLAYER.
    ''' </summary>
    Private Sub GetFeatureStyleCharacteristics(ByRef feature_style_pen As IPen, ByRef line_type As String, ByRef thickness As Single, ByRef color_index As Integer)
        Try
            If Not feature_style_pen Is Nothing Then
                Select Case feature_style_pen.DashStyle
                    Case Drawing2D.DashStyle.Solid
                        line_type = "CONTINUOUS"
                    Case Drawing2D.DashStyle.Dash
                        line_type = "DASH"
                    Case Drawing2D.DashStyle.DashDot
                        line_type = "DASH_DOT"
                    Case Drawing2D.DashStyle.DashDotDot
                        line_type = "DASH_DOT"
                    Case Drawing2D.DashStyle.Dot
                        line_type = "DASH"
                End Select
                thickness = feature_style_pen.Width
                color_index = GetACIFromColor(feature_style_pen.Color)
            End If
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetFeatureStyleCharacteristics", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The markers are tested in this order because "#CIRC" is contained in "#CIRCFRACT" and
    ''' "#RECT" in "#RECTFRACT". Testing the short markers first would send fraction text to the
    ''' bounded writer. Text with no marker becomes one TEXT entity that uses the size and alignment
    ''' of the given style.
    ''' </summary>
    Private Sub GetEntity_CheckSpecialTextFormat(ByRef dxf_sb As System.Text.StringBuilder, origin As unEdPoint, LayerName As String, TextValue As String, TextAngle As Single, ByRef TextStyle As IGraphicObjectStyle, bDrawAsDefault As Boolean, Optional line_type As String = "", Optional thickness As Single = 0, Optional color_index As Integer = 0)
        ' formating behaviour of text
        If TextValue.Contains("#FRACT") Then
            GetEntity_SpecialText_Fracted(dxf_sb, "#FRACT", origin, LayerName, TextValue, TextAngle, TextStyle, bDrawAsDefault, line_type, thickness, color_index)
        ElseIf TextValue.Contains("#CIRCFRACT") Then
            GetEntity_SpecialText_Fracted(dxf_sb, "#CIRCFRACT", origin, LayerName, TextValue, TextAngle, TextStyle, bDrawAsDefault, line_type, thickness, color_index)
        ElseIf TextValue.Contains("#RECTFRACT") Then
            GetEntity_SpecialText_Fracted(dxf_sb, "#RECTFRACT", origin, LayerName, TextValue, TextAngle, TextStyle, bDrawAsDefault, line_type, thickness, color_index)
        ElseIf TextValue.Contains("#CIRC") Then
            GetEntity_SpecialText_Bounded(dxf_sb, "#CIRC", origin, LayerName, TextValue, TextAngle, TextStyle, bDrawAsDefault, line_type, thickness, color_index)
        ElseIf TextValue.Contains("#RECT") Then
            GetEntity_SpecialText_Bounded(dxf_sb, "#RECT", origin, LayerName, TextValue, TextAngle, TextStyle, bDrawAsDefault, line_type, thickness, color_index)
        Else
            With CType(TextStyle, IGraphicObjectTextStyle)
                GetEntity_TEXT(dxf_sb, origin, LayerName, TextValue, .Font.Size, TextAngle, .Font.Alignment, .Font.LineAlignment, bDrawAsDefault, line_type, thickness, color_index)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Draws "prefix#FUNC(top;bottom)suffix" as a stacked fraction. The prefix sits at the origin,
    ''' and a bar starts one gap after it. The top part is centred above the bar and the bottom part
    ''' below it, and the suffix follows the bar. Every offset is measured along the text direction
    ''' and rotated by TextAngle, which is in degrees. Widths are estimates:
    ''' DXF_TextWidthHeightRatio × character count × height.
    ''' </summary>
    Private Sub GetEntity_SpecialText_Fracted(ByRef dxf_sb As System.Text.StringBuilder, strFunc As String, origin As unEdPoint, LayerName As String, TextValue As String, TextAngle As Single, ByRef TextStyle As IGraphicObjectStyle, bDrawAsDefault As Boolean, Optional line_type As String = "", Optional thickness As Single = 0, Optional color_index As Integer = 0)
        Try
            Dim TextHeight As Single = CType(TextStyle, IGraphicObjectTextStyle).Font.Size
            Dim TextAlignment As System.Drawing.StringAlignment = CType(TextStyle, IGraphicObjectTextStyle).Font.Alignment
            Dim TextLineAlignment As System.Drawing.StringAlignment = CType(TextStyle, IGraphicObjectTextStyle).Font.LineAlignment
            '
            Dim vstTextValue() As String = TextValue.Split(New String() {strFunc & "(", ";", ")"}, StringSplitOptions.None)
            If vstTextValue.Length = 4 Then
                Dim realTextWidth As Single = unEdExportMain.DXF_TextWidthHeightRatio * TextValue.Length * TextHeight
                Dim realTextOffset As Single = (unEdExportMain.DXF_TextOffsetInHeightPercent * TextHeight / 100.0)
                ' This value is used only as the gap between parts: half of one estimated
                ' character width.
                Dim circleRadius As Single = unEdExportMain.DXF_TextWidthHeightRatio * 1 * TextHeight / 2.0
                Dim currentWidth As Single = 0
                Dim iter As Single = 0
                Dim vertical As Single = 0
                Dim pp As unEdPoint = Nothing
                Dim pLastPoint As unEdPoint = Nothing
                Dim angle As Single = TextAngle * Math.PI / 180.0
                If vstTextValue(0).Length > 0 Then
                    GetEntity_TEXT(dxf_sb, origin, LayerName, vstTextValue(0), TextHeight, TextAngle, StringAlignment.Near, StringAlignment.Near, bDrawAsDefault, line_type, thickness, color_index)
                    realTextWidth = unEdExportMain.DXF_TextWidthHeightRatio * vstTextValue(0).Length * TextHeight
                Else
                    realTextWidth = 0
                End If
                pp = New unEdPoint(origin)
                iter = realTextWidth + circleRadius
                ' The bar sits half a text height below the origin. The suffix later adds that
                ' half height back, so it shares the prefix's line.
                vertical = -TextHeight / 2.0
                pp.X = pp.X + (iter * Math.Cos(angle) - vertical * Math.Sin(angle))
                pp.Y = pp.Y + (iter * Math.Sin(angle) + vertical * Math.Cos(angle))
                '
                If vstTextValue(1).Length > 0 AndAlso vstTextValue(2).Length > 0 Then
                    Dim hlTextWidth As Single = unEdExportMain.DXF_TextWidthHeightRatio * vstTextValue(1).Length * TextHeight
                    Dim hrTextWidth As Single = unEdExportMain.DXF_TextWidthHeightRatio * vstTextValue(2).Length * TextHeight
                    ' The bar is as wide as the wider part. With top "12" and bottom "345", it
                    ' spans three estimated characters.
                    If hlTextWidth >= hrTextWidth Then
                        currentWidth = hlTextWidth
                    ElseIf hlTextWidth < hrTextWidth Then
                        currentWidth = hrTextWidth
                    End If
                    '
                    'top
                    Dim ppL As New unEdPoint(pp)
                    iter = (currentWidth) / 2.0
                    ' The top part is raised by the offset and aligned on its bottom (Far), so it
                    ' sits clear above the bar. The bottom part is lowered by the same offset and
                    ' aligned on its top (Near).
                    vertical = realTextOffset
                    ppL.X = ppL.X + (iter * Math.Cos(angle) - vertical * Math.Sin(angle))
                    ppL.Y = ppL.Y + (iter * Math.Sin(angle) + vertical * Math.Cos(angle))
                    GetEntity_TEXT(dxf_sb, ppL, LayerName, vstTextValue(1), TextHeight, TextAngle, StringAlignment.Center, StringAlignment.Far, bDrawAsDefault, line_type, thickness, color_index)
                    'bottom
                    Dim ppR As New unEdPoint(pp)
                    iter = (currentWidth) / 2.0
                    vertical = -realTextOffset
                    ppR.X = ppR.X + (iter * Math.Cos(angle) - vertical * Math.Sin(angle))
                    ppR.Y = ppR.Y + (iter * Math.Sin(angle) + vertical * Math.Cos(angle))
                    GetEntity_TEXT(dxf_sb, ppR, LayerName, vstTextValue(2), TextHeight, TextAngle, StringAlignment.Center, StringAlignment.Near, bDrawAsDefault, line_type, thickness, color_index)
                ElseIf vstTextValue(1).Length > 0 Then
                    realTextWidth = unEdExportMain.DXF_TextWidthHeightRatio * vstTextValue(1).Length * TextHeight
                    currentWidth = realTextWidth
                    'top
                    Dim ppL As New unEdPoint(pp)
                    iter = (currentWidth) / 2.0
                    vertical = realTextOffset
                    ppL.X = ppL.X + (iter * Math.Cos(angle) - vertical * Math.Sin(angle))
                    ppL.Y = ppL.Y + (iter * Math.Sin(angle) + vertical * Math.Cos(angle))
                    GetEntity_TEXT(dxf_sb, ppL, LayerName, vstTextValue(1), TextHeight, TextAngle, StringAlignment.Center, StringAlignment.Far, bDrawAsDefault, line_type, thickness, color_index)
                ElseIf vstTextValue(2).Length > 0 Then
                    realTextWidth = unEdExportMain.DXF_TextWidthHeightRatio * vstTextValue(2).Length * TextHeight
                    If currentWidth < realTextWidth Then currentWidth = realTextWidth
                    'bottom
                    Dim pR As New unEdPoint(pp)
                    iter = (currentWidth) / 2.0
                    vertical = -realTextOffset
                    pR.X = pR.X + (iter * Math.Cos(angle) - vertical * Math.Sin(angle))
                    pR.Y = pR.Y + (iter * Math.Sin(angle) + vertical * Math.Cos(angle))
                    GetEntity_TEXT(dxf_sb, pR, LayerName, vstTextValue(2), TextHeight, TextAngle, StringAlignment.Center, StringAlignment.Near, bDrawAsDefault, line_type, thickness, color_index)
                End If
                'last lines
                pLastPoint = New unEdPoint(pp)
                iter = currentWidth
                vertical = 0
                pLastPoint.X = pLastPoint.X + (iter * Math.Cos(angle) - vertical * Math.Sin(angle))
                pLastPoint.Y = pLastPoint.Y + (iter * Math.Sin(angle) + vertical * Math.Cos(angle))
                ' When both parts are empty, currentWidth stays 0, so no bar, circle or frame is
                ' drawn and the suffix goes one gap after the bar start.
                If currentWidth > 0 Then
                    Dim circleDiameter As Single = unEdExportMain.DXF_CircleRadiusFromTextWidth * currentWidth
                    Dim rectangleHeight As Single = TextHeight + 2 * realTextOffset
                    Select Case strFunc
                        Case "#FRACT"
                            GetEntity_LINE(dxf_sb, pp, pLastPoint, LayerName, bDrawAsDefault, line_type, thickness, color_index)
                        Case "#CIRCFRACT"
                            GetEntity_LINE(dxf_sb, pp, pLastPoint, LayerName, bDrawAsDefault, line_type, thickness, color_index)
                            'circle part
                            Dim pCirc As New unEdPoint((pp.X + pLastPoint.X) / 2.0, (pp.Y + pLastPoint.Y) / 2.0, origin.Z)
                            GetEntity_CIRCLE(dxf_sb, pCirc, LayerName, circleDiameter, bDrawAsDefault, line_type, thickness, color_index)
                        Case "#RECTFRACT"
                            GetEntity_LINE(dxf_sb, pp, pLastPoint, LayerName, bDrawAsDefault, line_type, thickness, color_index)
                            'rect part
                            Dim pmove As New unEdPoint(pp)
                            iter = 0
                            ' The frame's top-left corner is rectangleHeight above the bar start,
                            ' and the frame is twice that tall, so it reaches equally above and
                            ' below the bar. Example: height 10 with DXF_TextOffsetInHeightPercent
                            ' 20 gives an offset of 2 and rectangleHeight 14, so the frame runs
                            ' from 14 above the bar to 14 below it.
                            vertical = rectangleHeight
                            pmove.X = pmove.X + (iter * Math.Cos(angle) - vertical * Math.Sin(angle))
                            pmove.Y = pmove.Y + (iter * Math.Sin(angle) + vertical * Math.Cos(angle))
                            ' angle is already in radians here, which is what GetEntity_RECT
                            ' expects; TextAngle itself is in degrees.
                            GetEntity_RECT(dxf_sb, pmove, currentWidth, 2 * rectangleHeight, angle, LayerName, bDrawAsDefault, line_type, thickness, color_index)
                    End Select
                End If
                If vstTextValue(3).Length > 0 Then
                    Dim pFraction As New unEdPoint(pp)
                    iter = currentWidth + circleRadius
                    ' This adds back the half height that the bar position took off, so the suffix
                    ' sits on the prefix's line.
                    vertical = TextHeight / 2.0
                    pFraction.X = pFraction.X + (iter * Math.Cos(angle) - vertical * Math.Sin(angle))
                    pFraction.Y = pFraction.Y + (iter * Math.Sin(angle) + vertical * Math.Cos(angle))
                    GetEntity_TEXT(dxf_sb, pFraction, LayerName, vstTextValue(3), TextHeight, TextAngle, StringAlignment.Near, StringAlignment.Near, bDrawAsDefault, line_type, thickness, color_index)
                End If
            Else
                GetEntity_TEXT(dxf_sb, origin, LayerName, TextValue, TextHeight, TextAngle, TextAlignment, TextLineAlignment, bDrawAsDefault, line_type, thickness, color_index)
            End If
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetEntity_SpecialText_Fracted", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Draws "prefix#CIRC(inner)suffix" or the "#RECT" form. The prefix sits at the origin, the
    ''' inner text is centred in a circle or rectangle one gap later, and the suffix follows one gap
    ''' after the frame. drT accumulates the distance travelled along the text direction.
    ''' </summary>
    Private Sub GetEntity_SpecialText_Bounded(ByRef dxf_sb As System.Text.StringBuilder, strFunc As String, origin As unEdPoint, LayerName As String, TextValue As String, TextAngle As Single, ByRef TextStyle As IGraphicObjectStyle, bDrawAsDefault As Boolean, Optional line_type As String = "", Optional thickness As Single = 0, Optional color_index As Integer = 0)
        Try
            Dim TextHeight As Single = CType(TextStyle, IGraphicObjectTextStyle).Font.Size
            Dim TextAlignment As System.Drawing.StringAlignment = CType(TextStyle, IGraphicObjectTextStyle).Font.Alignment
            Dim TextLineAlignment As System.Drawing.StringAlignment = CType(TextStyle, IGraphicObjectTextStyle).Font.LineAlignment
            '
            Dim vstTextValue() As String = TextValue.Split(New String() {strFunc & "(", ")"}, StringSplitOptions.None)
            If vstTextValue.Length = 3 Then
                Dim realTextWidth As Single = unEdExportMain.DXF_TextWidthHeightRatio * TextValue.Length * TextHeight
                Dim realTextOffset As Single = (unEdExportMain.DXF_TextOffsetInHeightPercent * TextHeight / 100.0)
                Dim circleRadius As Single = unEdExportMain.DXF_TextWidthHeightRatio * 1 * TextHeight / 2.0
                Dim drX As Single = 0
                Dim drY As Single = 0
                Dim drT As Single = 0
                Dim pp As unEdPoint = Nothing
                Dim angle As Single = TextAngle * Math.PI / 180.0
                ' set position
                If vstTextValue(0).Length > 0 Then
                    GetEntity_TEXT(dxf_sb, origin, LayerName, vstTextValue(0), TextHeight, TextAngle, StringAlignment.Near, StringAlignment.Near, bDrawAsDefault, line_type, thickness, color_index)
                    realTextWidth = unEdExportMain.DXF_TextWidthHeightRatio * vstTextValue(0).Length * TextHeight
                Else
                    realTextWidth = 0
                End If
                drT += realTextWidth + circleRadius
                ' txt shape
                If vstTextValue(1).Length > 0 Then
                    realTextWidth = unEdExportMain.DXF_TextWidthHeightRatio * vstTextValue(1).Length * TextHeight
                    pp = New unEdPoint(origin)
                    drX = drT + realTextWidth / 2.0
                    ' The inner text's centre is half a height below the origin, and the text is
                    ' centred both ways on it, so the frame drawn around the same point encloses
                    ' it.
                    drY = -TextHeight / 2.0
                    pp.X = pp.X + (drX * Math.Cos(angle) - drY * Math.Sin(angle))
                    pp.Y = pp.Y + (drX * Math.Sin(angle) + drY * Math.Cos(angle))
                    GetEntity_TEXT(dxf_sb, pp, LayerName, vstTextValue(1), TextHeight, TextAngle, StringAlignment.Center, StringAlignment.Center, bDrawAsDefault, line_type, thickness, color_index)
                    Dim circleDiameter As Single = unEdExportMain.DXF_CircleRadiusFromTextWidth * realTextWidth
                    Dim rectangleHeight As Single = TextHeight + 2 * realTextOffset
                    Select Case strFunc
                        Case "#CIRC"
                            GetEntity_CIRCLE(dxf_sb, pp, LayerName, circleDiameter, bDrawAsDefault, line_type, thickness, color_index)
                        Case "#RECT"
                            Dim pmove As New unEdPoint(pp)
                            ' Moving half the width back and half the rectangle height up from the
                            ' centre gives the top-left corner. The realTextWidth ×
                            ' rectangleHeight frame is then centred on the inner text.
                            drX = -realTextWidth / 2.0
                            drY = rectangleHeight / 2.0
                            pmove.X = pmove.X + (drX * Math.Cos(angle) - drY * Math.Sin(angle))
                            pmove.Y = pmove.Y + (drX * Math.Sin(angle) + drY * Math.Cos(angle))
                            GetEntity_RECT(dxf_sb, pmove, realTextWidth, rectangleHeight, angle, LayerName, bDrawAsDefault, line_type, thickness, color_index)
                    End Select
                Else
                    realTextWidth = 0
                End If
                ' With empty inner text, realTextWidth is 0 here, so the suffix lands two gaps
                ' after the prefix.
                drT += realTextWidth + circleRadius
                ' txt last element
                If vstTextValue(2).Length > 0 Then
                    pp = New unEdPoint(origin)
                    drX = drT
                    drY = 0
                    pp.X = pp.X + (drX * Math.Cos(angle) - drY * Math.Sin(angle))
                    pp.Y = pp.Y + (drX * Math.Sin(angle) + drY * Math.Cos(angle))
                    GetEntity_TEXT(dxf_sb, pp, LayerName, vstTextValue(2), TextHeight, TextAngle, StringAlignment.Near, StringAlignment.Near, bDrawAsDefault, line_type, thickness, color_index)
                End If
            Else
                GetEntity_TEXT(dxf_sb, origin, LayerName, TextValue, TextHeight, TextAngle, TextAlignment, TextLineAlignment, bDrawAsDefault, line_type, thickness, color_index)
            End If
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetEntity_SpecialText_Bounded", ex)
        End Try
    End Sub

    ' convert color to ACI dxf color index
    ' range between 0 and 255
    Private Function GetACIFromColor(ByVal sellatia_color As IColor) As Integer
        ' Lookup order: the exact RGB table, then the named groups below in this order, then a
        ' bucket by dominant channel. The first hit wins, so a colour listed twice takes the
        ' earlier answer. 8087790 gives 190 (Blue), not 173 (Purple). 16752762 gives 21 (Orange),
        ' not 20 (Red). 8421504 gives 9 from the RGB table, not 8 from Gray. Anything unmatched,
        ' or an exception, gives 7.
        Try
            ' list of known RGB colors
            Dim intColorIndex As Integer = GetACIFromColor_ByListOfRGB(sellatia_color)
            ' The RGB table never returns 0, and -1 means no match.
            If intColorIndex > 0 Then Return intColorIndex

            ' find color by name
            intColorIndex = GetACIFromColor_KnownColors_Blue(sellatia_color)
            If intColorIndex > -1 Then Return intColorIndex

            intColorIndex = GetACIFromColor_KnownColors_Brown(sellatia_color)
            If intColorIndex > -1 Then Return intColorIndex

            intColorIndex = GetACIFromColor_KnownColors_Gray(sellatia_color)
            If intColorIndex > -1 Then Return intColorIndex

            intColorIndex = GetACIFromColor_KnownColors_Green(sellatia_color)
            If intColorIndex > -1 Then Return intColorIndex

            intColorIndex = GetACIFromColor_KnownColors_Orange(sellatia_color)
            If intColorIndex > -1 Then Return intColorIndex

            intColorIndex = GetACIFromColor_KnownColors_Pink(sellatia_color)
            If intColorIndex > -1 Then Return intColorIndex

            intColorIndex = GetACIFromColor_KnownColors_Purple(sellatia_color)
            If intColorIndex > -1 Then Return intColorIndex

            intColorIndex = GetACIFromColor_KnownColors_Red(sellatia_color)
            If intColorIndex > -1 Then Return intColorIndex

            intColorIndex = GetACIFromColor_KnownColors_Yellow(sellatia_color)
            If intColorIndex > -1 Then Return intColorIndex

            ' Packs the colour as B + G·256 + R·65536: (255,128,0) gives 16744448.
            Dim iRGB As Integer = sellatia_color.Blue + sellatia_color.Green * 256 + sellatia_color.Red * 65536

            ' color without name
            If sellatia_color.Red > sellatia_color.Green AndAlso sellatia_color.Red > sellatia_color.Blue Then 'red
                Select Case sellatia_color.Red
                    Case 0 To 50
                        Return 18
                    Case 50 To 100
                        Return 16
                    Case 100 To 150
                        Return 14
                    Case 150 To 200
                        Return 12
                    Case 200 To 255
                        Return 1
                End Select
            ElseIf sellatia_color.Green > sellatia_color.Red AndAlso sellatia_color.Green > sellatia_color.Blue Then 'green
                Select Case sellatia_color.Green
                    Case 0 To 50
                        Return 98
                    Case 50 To 100
                        Return 96
                    Case 100 To 150
                        Return 74
                    Case 150 To 200
                        Return 72
                    Case 200 To 255
                        Return 3
                End Select
            ElseIf sellatia_color.Blue > sellatia_color.Red AndAlso sellatia_color.Blue > sellatia_color.Green Then 'blue
                Select Case sellatia_color.Blue
                    Case 0 To 50
                        Return 178
                    Case 50 To 100
                        Return 176
                    Case 100 To 150
                        Return 174
                    Case 150 To 200
                        Return 172
                    Case 200 To 255
                        Return 5
                End Select
            ElseIf sellatia_color.Red = sellatia_color.Green AndAlso sellatia_color.Red = sellatia_color.Blue Then 'gray
                ' (100,100,100) packs to 6579300 and gives 252.
                Select Case iRGB
                    Case 0
                        Return 7
                    Case 1 To 4194303
                        Return 8
                    Case 4194304 To 8388607
                        Return 252
                    Case 8388608 To 12582911
                        Return 9
                    Case 12582912 To 16777214
                        Return 254
                    Case Is > 16777214
                        Return 7
                End Select
            ElseIf sellatia_color.Red = sellatia_color.Green Then 'yellow
                ' Reached only with R = G > B, since a larger blue would have taken the blue
                ' branch.
                Select Case iRGB
                    Case Is < 5197594
                        Return 58
                    Case 5197594 To 6842402
                        Return 56
                    Case 6842403 To 8487211
                        Return 54
                    Case 8487212 To 12434751
                        Return 52
                    Case 12434752 To 16776960
                        Return 2
                    Case Is > 16776960
                        Return 51
                End Select
            ElseIf sellatia_color.Red = sellatia_color.Blue Then 'magenta
                ' Reached only with R = B > G.
                Select Case iRGB
                    Case Is < 5184207
                        Return 218
                    Case 5184207 To 6824680
                        Return 216
                    Case 6824681 To 8465281
                        Return 214
                    Case 8465282 To 12402621
                        Return 212
                    Case 12402622 To 16711935
                        Return 6
                    Case Is > 16711935
                        Return 211
                End Select
            ElseIf sellatia_color.Green = sellatia_color.Blue Then 'cyan
                ' Reached only with G = B > R. The ranges share 40863 and 900000, and the earlier
                ' Case takes them.
                Select Case iRGB
                    Case Is < 23515
                        Return 138
                    Case 23515 To 40863
                        Return 134
                    Case 40863 To 65535
                        Return 4
                    Case 65536 To 900000
                        Return 130
                    Case 900000 To 4021211
                        Return 139
                    Case 4021212 To 6987679
                        Return 135
                    Case Is > 6987679
                        Return 131
                End Select
            End If
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetACIFromColor", ex)
        End Try
        Return 7
    End Function

    ' known colors define by list of RGB
    Private Function GetACIFromColor_ByListOfRGB(ByVal sellatia_color As IColor) As Integer
        ' Exact-match table on the packed RGB value; -1 means the colour is not listed.
        Try
            Dim iRGB As Integer = sellatia_color.Blue + sellatia_color.Green * 256 + sellatia_color.Red * 65536
            Select Case iRGB
                Case 0
                    Return 7
                Case 79
                    Return 178
                Case 104
                    Return 176
                Case 129
                    Return 174
                Case 189
                    Return 172
                Case 255
                    Return 5
                Case 4943
                    Return 168
                Case 6504
                    Return 166
                Case 8065
                    Return 164
                Case 10063
                    Return 158
                Case 11965
                    Return 162
                Case 13416
                    Return 156
                Case 15183
                    Return 148
                Case 16383
                    Return 160
                Case 16513
                    Return 154
                Case 20072
                    Return 146
                Case 20224
                    Return 98
                Case 20243
                    Return 108
                Case 20263
                    Return 118
                Case 20283
                    Return 128
                Case 20303
                    Return 138
                Case 24253
                    Return 152
                Case 24705
                    Return 144
                Case 26624
                    Return 96
                Case 26649
                    Return 106
                Case 26676
                    Return 116
                Case 26702
                    Return 126
                Case 26728
                    Return 136
                Case 32767
                    Return 150
                Case 33024
                    Return 94
                Case 33055
                    Return 104
                Case 33088
                    Return 114
                Case 33120
                    Return 124
                Case 33153
                    Return 134
                Case 36285
                    Return 142
                Case 48384
                    Return 92
                Case 48430
                    Return 102
                Case 48478
                    Return 112
                Case 48525
                    Return 122
                Case 48573
                    Return 132
                Case 49151
                    Return 140
                Case 65280
                    Return 3
                Case 65343
                    Return 100
                Case 65407
                    Return 110
                Case 65471
                    Return 120
                Case 65535
                    Return 4
                Case 1245263
                    Return 188
                Case 1265408
                    Return 88
                Case 1638504
                    Return 186
                Case 1665024
                    Return 86
                Case 2031745
                    Return 184
                Case 2064640
                    Return 84
                Case 2555983
                    Return 198
                Case 2576128
                    Return 78
                Case 3014845
                    Return 182
                Case 3063040
                    Return 82
                Case 3355443
                    Return 250
                Case 3407976
                    Return 196
                Case 3434496
                    Return 76
                Case 3487055
                    Return 179
                Case 3488591
                    Return 169
                Case 3490383
                    Return 159
                Case 3492175
                    Return 149
                Case 3493685
                    Return 99
                Case 3493691
                    Return 109
                Case 3493698
                    Return 119
                Case 3493705
                    Return 129
                Case 3493711
                    Return 139
                Case 3866703
                    Return 208
                Case 3880271
                    Return 189
                Case 3886848
                    Return 68
                Case 3886901
                    Return 89
                Case 4129023
                    Return 180
                Case 4194048
                    Return 80
                Case 4194433
                    Return 194
                Case 4227328
                    Return 74
                Case 4276545
                    Return 8
                Case 4339023
                    Return 199
                Case 4345653
                    Return 79
                Case 4539752
                    Return 177
                Case 4542056
                    Return 167
                Case 4544104
                    Return 157
                Case 4546408
                    Return 147
                Case 4548677
                    Return 97
                Case 4548686
                    Return 107
                Case 4548694
                    Return 117
                Case 4548703
                    Return 127
                Case 4548712
                    Return 137
                Case 4797775
                    Return 209
                Case 4804405
                    Return 69
                Case 5111912
                    Return 206
                Case 5129576
                    Return 187
                Case 5138432
                    Return 66
                Case 5138501
                    Return 87
                Case 5177344
                    Return 18
                Case 5177363
                    Return 248
                Case 5177383
                    Return 238
                Case 5177403
                    Return 228
                Case 5177423
                    Return 218
                Case 5182208
                    Return 28
                Case 5187328
                    Return 38
                Case 5190965
                    Return 19
                Case 5190971
                    Return 249
                Case 5190978
                    Return 239
                Case 5190985
                    Return 229
                Case 5190991
                    Return 219
                Case 5192448
                    Return 48
                Case 5192501
                    Return 29
                Case 5194293
                    Return 39
                Case 5196085
                    Return 49
                Case 5197568
                    Return 58
                Case 5197621
                    Return 59
                Case 5263440
                    Return 251
                Case 5653864
                    Return 197
                Case 5658241
                    Return 175
                Case 5660801
                    Return 165
                Case 5662789
                    Return 77
                Case 5663617
                    Return 155
                Case 5666433
                    Return 145
                Case 5669206
                    Return 95
                Case 5669216
                    Return 105
                Case 5669227
                    Return 115
                Case 5669238
                    Return 125
                Case 5669249
                    Return 135
                Case 6160573
                    Return 192
                Case 6208768
                    Return 72
                Case 6243688
                    Return 207
                Case 6252613
                    Return 67
                Case 6291585
                    Return 204
                Case 6313601
                    Return 185
                Case 6324480
                    Return 64
                Case 6324566
                    Return 85
                Case 6815744
                    Return 16
                Case 6815769
                    Return 246
                Case 6815796
                    Return 236
                Case 6815822
                    Return 226
                Case 6815848
                    Return 216
                Case 6822144
                    Return 26
                Case 6829056
                    Return 36
                Case 6833477
                    Return 17
                Case 6833486
                    Return 247
                Case 6833494
                    Return 237
                Case 6833503
                    Return 227
                Case 6833512
                    Return 217
                Case 6835712
                    Return 46
                Case 6835781
                    Return 27
                Case 6837829
                    Return 37
                Case 6840133
                    Return 47
                Case 6842368
                    Return 56
                Case 6842437
                    Return 57
                Case 6908265
                    Return 252
                Case 7034497
                    Return 195
                Case 7045462
                    Return 75
                Case 7755393
                    Return 205
                Case 7766358
                    Return 65
                Case 8289981
                    Return 173
                Case 8293821
                    Return 163
                Case 8297917
                    Return 153
                Case 8302013
                    Return 143
                Case 8306046
                    Return 93
                Case 8306061
                    Return 103
                Case 8306077
                    Return 113
                Case 8306093
                    Return 123
                Case 8306109
                    Return 133
                Case 8323327
                    Return 190
                Case 8388352
                    Return 70
                Case 8421504
                    Return 9
                Case 8454144
                    Return 14
                Case 8454175
                    Return 244
                Case 8454208
                    Return 234
                Case 8454240
                    Return 224
                Case 8454273
                    Return 214
                Case 8462080
                    Return 24
                Case 8470528
                    Return 34
                Case 8476246
                    Return 15
                Case 8476256
                    Return 245
                Case 8476267
                    Return 235
                Case 8476278
                    Return 225
                Case 8476289
                    Return 215
                Case 8478720
                    Return 44
                Case 8478806
                    Return 25
                Case 8481622
                    Return 35
                Case 8484438
                    Return 45
                Case 8487168
                    Return 54
                Case 8487254
                    Return 55
                Case 8553090
                    Return 253
                Case 9240765
                    Return 202
                Case 9273021
                    Return 183
                Case 9288960
                    Return 62
                Case 9289086
                    Return 83
                Case 10321597
                    Return 193
                Case 10337662
                    Return 73
                Case 11184895
                    Return 171
                Case 11190271
                    Return 161
                Case 11195647
                    Return 151
                Case 11201279
                    Return 141
                Case 11206570
                    Return 91
                Case 11206591
                    Return 101
                Case 11206612
                    Return 111
                Case 11206634
                    Return 121
                Case 11206655
                    Return 131
                Case 11370173
                    Return 203
                Case 11386238
                    Return 63
                Case 12386304
                    Return 12
                Case 12386350
                    Return 242
                Case 12386398
                    Return 232
                Case 12386445
                    Return 222
                Case 12386493
                    Return 212
                Case 12398080
                    Return 22
                Case 12410368
                    Return 32
                Case 12418686
                    Return 13
                Case 12418701
                    Return 243
                Case 12418717
                    Return 233
                Case 12418733
                    Return 223
                Case 12418749
                    Return 213
                Case 12422400
                    Return 42
                Case 12422526
                    Return 23
                Case 12426622
                    Return 33
                Case 12430718
                    Return 43
                Case 12434688
                    Return 52
                Case 12434814
                    Return 53
                Case 12500670
                    Return 254
                Case 12517631
                    Return 200
                Case 12561151
                    Return 181
                Case 12582656
                    Return 60
                Case 12582826
                    Return 81
                Case 13937407
                    Return 191
                Case 13959082
                    Return 71
                Case 15379199
                    Return 201
                Case 15400874
                    Return 61
                Case 16711680
                    Return 1
                Case 16711743
                    Return 240
                Case 16711807
                    Return 230
                Case 16711871
                    Return 220
                Case 16711935
                    Return 6
                Case 16727808
                    Return 20
                Case 16744192
                    Return 30
                Case 16755370
                    Return 11
                Case 16755391
                    Return 241
                Case 16755412
                    Return 231
                Case 16755434
                    Return 221
                Case 16755455
                    Return 211
                Case 16760576
                    Return 40
                Case 16760746
                    Return 21
                Case 16766122
                    Return 31
                Case 16771754
                    Return 41
                Case 16776960
                    Return 2
                Case 16777130
                    Return 51
                Case 16777215
                    Return 7
            End Select
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetACIFromColor_ByListOfRGB", ex)
        End Try
        Return -1
    End Function

    ' known colors define by name
    Private Function GetACIFromColor_KnownColors_Brown(ByVal sellatia_color As IColor) As Integer
        ' Returns -1 when the packed colour is not in this group, so the caller moves on.
        Try
            Dim iRGB As Integer = sellatia_color.Blue + sellatia_color.Green * 256 + sellatia_color.Red * 65536
            Select Case iRGB
                Case 16775388
                    Return 31
                Case 16772045
                    Return 31
                Case 16770244
                    Return 31
                Case 16768685
                    Return 31
                Case 16113331
                    Return 31
                Case 14596231
                    Return 43
                Case 13808780
                    Return 43
                Case 12357519
                    Return 33
                Case 16032864
                    Return 30
                Case 14329120
                    Return 40
                Case 12092939
                    Return 42
                Case 13468991
                    Return 23
                Case 13789470
                    Return 32
                Case 9127187
                    Return 36
                Case 10506797
                    Return 44
                Case 10824234
                    Return 14
                Case 8388608
                    Return 16 'maroon
            End Select
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetACIFromColor_KnownColors_Brown", ex)
        End Try
        Return -1
    End Function
    Private Function GetACIFromColor_KnownColors_Blue(ByVal sellatia_color As IColor) As Integer
        ' Returns -1 when the packed colour is not in this group. A colour also listed in a later
        ' group keeps this group's answer.
        Try
            Dim iRGB As Integer = sellatia_color.Blue + sellatia_color.Green * 256 + sellatia_color.Red * 65536
            Select Case iRGB
                Case 14745599
                    Return 131
                Case 11529966
                    Return 131
                Case 8388564
                    Return 110
                Case 65535 'cyan (0,255,255)
                    Return 4
                Case 4251856 'turquoise (64,224,208)
                    Return 120
                Case 4772300 'medium turquoise (72,209,204)
                    Return 130
                Case 52945
                    Return 132
                Case 6266528 'cadet blue (95,158,160)
                    Return 133
                Case 4620980 'steel blue (70,130,180)
                    Return 152
                Case 11584734 'light steel blue (176,196,222)
                    Return 141
                Case 11591910
                    Return 141
                Case 11393254 'light blue (173,216,230)
                    Return 151
                Case 8900331 'sky blue (135,206,235)
                    Return 151
                Case 8900346 'light sky blue (135,206,250)
                    Return 150
                Case 49151 'deep sky blue (0,191,255)
                    Return 140
                Case 2003199 'dodger blue (30,144,255)
                    Return 150
                Case 6591981 'cornflower blue (100,149,237)
                    Return 142
                Case 8087790 'medium slate blue (123,104,238)
                    Return 190
                Case 4286945 'royal blue (65,105,225)
                    Return 160
                Case 255 'blue (0,0,255)
                    Return 5
                Case 205 'medium blue (0,0,205)
                    Return 162
                Case 139 'dark blue (0,0,139)
                    Return 172
                Case 128 'navy (0,0,128)
                    Return 174
                Case 1644912 'midnight blue (25,25,112)
                    Return 164
            End Select
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetACIFromColor_KnownColors_Blue", ex)
        End Try
        Return -1
    End Function
    Private Function GetACIFromColor_KnownColors_Green(ByVal sellatia_color As IColor) As Integer
        Try
            Dim iRGB As Integer = sellatia_color.Blue + sellatia_color.Green * 256 + sellatia_color.Red * 65536
            Select Case iRGB
                Case 11403055 'green yellow (173,255,47)
                    Return 90
                Case 8388352
                    Return 80
                Case 8190976 'lawn green (124,252,0)
                    Return 70
                Case 65280 'green (0,255,0)
                    Return 3
                Case 3329330 'lime green (50,205,50)
                    Return 72
                Case 10025880 'pale green (152,251,152)
                    Return 91
                Case 9498256 'light green (144,238,144)
                    Return 101
                Case 64154 'medium spring green (0,250,154)
                    Return 102
                Case 65407 'spring green (0,255,127)
                    Return 102
                Case 3978097 'medium sea green (60,179,113)
                    Return 112
                Case 3050327 'sea green (46,139,87)
                    Return 86
                Case 2263842 'forest green (34,139,34)
                    Return 104
                Case 32768 'green (0,128,0)
                    Return 94
                Case 25600 'dark green (0,100,0)
                    Return 96
                Case 10145074
                    Return 62
                Case 7048739
                    Return 55
                Case 8421376 'olive (128,128,0)
                    Return 54
                Case 5597999 'dark olive green (85,107,47)
                    Return 56
                Case 6737322
                    Return 122
                Case 9419919 'dark sea green (143,188,143)
                    Return 103
                Case 2142890 'light sea green (32,178,170)
                    Return 123
                Case 35723 'dark cyan (0,139,139)
                    Return 125
                Case 32896 'teal (0,128,128)
                    Return 135
            End Select
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetACIFromColor_KnownColors_Green", ex)
        End Try
        Return -1
    End Function
    Private Function GetACIFromColor_KnownColors_Gray(ByVal sellatia_color As IColor) As Integer
        Try
            Dim iRGB As Integer = sellatia_color.Blue + sellatia_color.Green * 256 + sellatia_color.Red * 65536
            Select Case iRGB
                Case 14474460 'gainsboro (220,220,220)
                    Return 253
                Case 13882323 'light gray (211,211,211)
                    Return 253
                Case 12632256 'silver (192,192,192)
                    Return 9
                Case 11119017 'dark gray (169,169,169)
                    Return 252
                Case 8421504 'gray (128,128,128)
                    Return 8
                Case 6908265 'dim gray (105,105,105)
                    Return 251
                Case 7833753 'light slate gray (119,136,153)
                    Return 143
                Case 7372944 'slate gray (112,128,144)
                    Return 153
                Case 3100495 'dark slate gray (47,79,79)
                    Return 250
                Case 0
                    Return 7
            End Select
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetACIFromColor_KnownColors_Gray", ex)
        End Try
        Return -1
    End Function
    Private Function GetACIFromColor_KnownColors_Red(ByVal sellatia_color As IColor) As Integer
        Try
            Dim iRGB As Integer = sellatia_color.Blue + sellatia_color.Green * 256 + sellatia_color.Red * 65536
            Select Case iRGB
                Case 13458524 'indian red (205,92,92)
                    Return 22
                Case 15761536 'light coral (240,128,128)
                    Return 13
                Case 16416882 'light salmon (250,128,114)
                    Return 20
                Case 15308410 'dark salmon (233,150,122)
                    Return 20
                Case 16752762 'light salmon (255,160,122)
                    Return 20
                Case 14423100 'crimson (220,20,60)
                    Return 10
                Case 16711680 'red (255,0,0)
                    Return 1
                Case 11674146 'fire brick (178,34,34)
                    Return 12
                Case 9109504 'dark red (139,0,0)
                    Return 24
            End Select
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetACIFromColor_KnownColors_Red", ex)
        End Try
        Return -1
    End Function
    Private Function GetACIFromColor_KnownColors_Pink(ByVal sellatia_color As IColor) As Integer
        Try
            Dim iRGB As Integer = sellatia_color.Blue + sellatia_color.Green * 256 + sellatia_color.Red * 65536
            Select Case iRGB
                Case 16761035 'pink (255,192,203)
                    Return 241
                Case 16758465 'light pink (255,182,193)
                    Return 231
                Case 16738740 'hot pink (255,105,180)
                    Return 221
                Case 16716947 'deep pink (255,20,147)
                    Return 6
                Case 13047173 'medium violet red (199,21,133)
                    Return 220
                Case 14381203 'pale violet red (219,112,147)
                    Return 11
            End Select
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetACIFromColor_KnownColors_Pink", ex)
        End Try
        Return -1
    End Function
    Private Function GetACIFromColor_KnownColors_Orange(ByVal sellatia_color As IColor) As Integer
        Try
            Dim iRGB As Integer = sellatia_color.Blue + sellatia_color.Green * 256 + sellatia_color.Red * 65536
            Select Case iRGB
                Case 16752762
                    Return 21
                Case 16744272 'coral (255,127,80)
                    Return 30
                Case 16737095 'tomato (255,99,71)
                    Return 240
                Case 16729344 'orange red (255,69,0)
                    Return 20
                Case 16747520 'dark orange (255,140,0)
                    Return 30
                Case 16753920 'orange (255,165,0)
                    Return 40
            End Select
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetACIFromColor_KnownColors_Orange", ex)
        End Try
        Return -1
    End Function
    Private Function GetACIFromColor_KnownColors_Yellow(ByVal sellatia_color As IColor) As Integer
        Try
            Dim iRGB As Integer = sellatia_color.Blue + sellatia_color.Green * 256 + sellatia_color.Red * 65536
            Select Case iRGB
                Case 16766720 'gold (255,215,0)
                    Return 50
                Case 16776960 'yellow (255,255,0)
                    Return 2
                Case 16777184 'light yellow (255,255,224)
                    Return 41
                Case 16775885 'lemon chiffon (255,250,205)
                    Return 41
                Case 16448210 'light goldenrod yellow (250,250,210)
                    Return 41
                Case 16773077 'papaya whip (255,239,213)
                    Return 41
                Case 16770229 'moccasin (255,228,181)
                    Return 51
                Case 16767673 'peach puff (255,218,185)
                    Return 51
                Case 15657130 'pale goldenrod (238,232,170)
                    Return 51
                Case 15787660 'khaki (240,230,140)
                    Return 53
                Case 12433259 'dark khaki (189,183,107)
                    Return 53
            End Select
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetACIFromColor_KnownColors_Yellow", ex)
        End Try
        Return -1
    End Function
    Private Function GetACIFromColor_KnownColors_Purple(ByVal sellatia_color As IColor) As Integer
        Try
            Dim iRGB As Integer = sellatia_color.Blue + sellatia_color.Green * 256 + sellatia_color.Red * 65536
            Select Case iRGB
                Case 15132410 'lavender (230,230,250)
                    Return 254
                Case 14204888 'thistle (216,191,216)
                    Return 241
                Case 14524637 'plum (221,160,221)
                    Return 231
                Case 15631086 'violet (238,130,238)
                    Return 221
                Case 14315734 'orchid (218,112,214)
                    Return 201
                Case 16711935 'fuchsia / magenta (255,0,255)
                    Return 6
                Case 12211667 'medium orchid (186,85,211)
                    Return 200
                Case 9662683 'medium purple (147,112,219)
                    Return 181
                Case 10053324
                    Return 213
                Case 9055202 'blue violet (138,43,226)
                    Return 190
                Case 9699539 'dark violet (148,0,211)
                    Return 214
                Case 10040012 'dark orchid (153,50,204)
                    Return 212
                Case 9109643 'dark magenta (139,0,139)
                    Return 202
                Case 8388736 'purple (128,0,128)
                    Return 216
                Case 4915330 'indigo (75,0,130)
                    Return 192
                Case 6970061 'slate blue (106,90,205)
                    Return 183
                Case 4734347 'dark slate blue (72,61,139)
                    Return 180
                Case 8087790 'medium slate blue (123,104,238)
                    Return 173
            End Select
        Catch ex As Exception
            unEdExportMain.GlobalWriteError("sellaTiaExportDXF:GetACIFromColor_KnownColors_Purple", ex)
        End Try
        Return -1
    End Function

#End Region
End Module
