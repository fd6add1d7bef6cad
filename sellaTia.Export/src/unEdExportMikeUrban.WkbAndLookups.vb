' Decodes and encodes geometry blobs and gathers lookup values for the export. The
' Get…FromByteArray readers walk one byte array with a shared ByRef position that each read
' advances, so points, rings and whole WKB objects are decoded by calling them in stream order.
' The Set… writers do the reverse into an array the caller has already sized. Node widths come
' from a node's own sirka value or from the widest connected k_usek, regulation function IDs come
' from the msm_PasReg table, and optional attribute columns per feature table are built as
' DataColumns from an XML structure file. Failures are logged through GlobalWriteError, and the
' methods return default results rather than throwing.
Imports System.IO
Imports System.Xml
Imports sellaTia.TypeLib
Imports sellaTia.Common
Imports sellaTia.Style

Partial Module unEdExportMikeUrban

    ''' <summary>
    ''' Reads a 4-byte integer at position in the machine's native byte order by copying the bytes
    ''' into a temporary unmanaged buffer and marshalling it back. Position moves forward by 4 only
    ''' when the copy succeeds. If fewer than 4 bytes remain, the error is logged, position stays
    ''' put and 0 is returned, so a caller cannot tell a failed read from a stored zero.
    ''' </summary>
    Private Function GetIntegerFromByteArray(ByRef position As Integer, ByVal byte_array() As Byte) As Integer
        Dim i_ptr As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(4)
        Dim return_value As Integer = 0
        Try
            Runtime.InteropServices.Marshal.Copy(byte_array, position, i_ptr, 4)
            position += 4
            return_value = CType(Runtime.InteropServices.Marshal.PtrToStructure(i_ptr, GetType(Integer)), Integer)
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:GetIntegerFromByteArray", ex, "")
        Finally
            Runtime.InteropServices.Marshal.FreeHGlobal(i_ptr)
        End Try
        Return return_value
    End Function

    ''' <summary>
    ''' Same scheme as the integer reader, but for an 8-byte double; on failure it logs, leaves
    ''' position unchanged and returns 0.0.
    ''' </summary>
    Private Function GetDoubleFromByteArray(ByRef position As Integer, ByVal byte_array() As Byte) As Double
        Dim dbl_ptr As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(8)
        Dim return_value As Double = 0.0
        Try
            Runtime.InteropServices.Marshal.Copy(byte_array, position, dbl_ptr, 8)
            position += 8
            return_value = CType(Runtime.InteropServices.Marshal.PtrToStructure(dbl_ptr, GetType(Double)), Double)
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:GetDoubleFromByteArray", ex, "")
        Finally
            Runtime.InteropServices.Marshal.FreeHGlobal(dbl_ptr)
        End Try
        Return return_value
    End Function


    ''' <summary>
    ''' Reads x then y as two consecutive doubles, so one point consumes 16 bytes and position ends
    ''' just past y.
    ''' </summary>
    Private Sub GetPointFromByteArray(ByRef x As Double, ByRef y As Double, ByRef position As Integer, ByVal byte_array() As Byte)
        Try
            x = GetDoubleFromByteArray(position, byte_array)
            y = GetDoubleFromByteArray(position, byte_array)
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:GetPointFromByteArray", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Reads a point count followed by that many x,y pairs, resizing both arrays to exactly that
    ''' count; a count of 0 gives empty arrays. The count is returned even if a later point read
    ''' fails, and the unread elements then stay 0.0. For example, a count of 3 followed by six
    ''' doubles gives arrays of length 3 and advances position by 4 + 48 = 52.
    ''' </summary>
    Private Function GetLinearRingFromByteArray(ByRef x() As Double, ByRef y() As Double, ByRef position As Integer, _
                                                ByVal byte_array() As Byte) As Integer
        Dim return_value As Integer = 0
        Dim cnt As Integer
        Try
            'Return hodnota funkce vyjadruje počet bodů v polygonu
            return_value = GetIntegerFromByteArray(position, byte_array)
            ReDim x(return_value - 1)
            ReDim y(return_value - 1)

            For cnt = 0 To return_value - 1
                GetPointFromByteArray(x(cnt), y(cnt), position, byte_array)
            Next
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:GetLinearRingFromByteArray", ex, "")
        End Try
        Return return_value
    End Function

    ''' <summary>
    ''' Decodes one WKB geometry from the start of byte_array into parallel x and y arrays and
    ''' returns the geometry type code, not the point count, so callers take the count from the
    ''' array length. For type codes other than point, line string and polygon, the arrays are left
    ''' as passed in.
    ''' </summary>
    Public Function GetWKBObjectFromByteArray(ByRef x() As Double, ByRef y() As Double, ByVal byte_array() As Byte) As Integer
        Dim wkbType As Integer = -1
        Try
            Dim return_value As Integer = 0
            Dim position As Integer = 0

            ' The first WKB byte is the byte-order flag; its value is discarded here, and every
            ' following number is read in the machine's native order. The type integer is read
            ' from the position this call leaves.
            GetByteFromByteArray(position, byte_array)
            wkbType = GetIntegerFromByteArray(position, byte_array)

            Select Case wkbType
                'Vstupní parametry x(0) a y(0) jsou definovány jako polem. Ne jako individualní proměnné z následujícího důvodu:
                'Všechny geometrie jsou definovány jako pole. Bod je brán jako pole o jedno prvku pole, což za zjednodušuje import
                'a návazně i export geometrie a to je pro společné účely (klient-server) důležité.

                'wkbPoint = 1
            Case enumWKBGeometry.WKBPoint
                return_value = 1
                ReDim x(return_value - 1)
                ReDim y(return_value - 1)
                GetPointFromByteArray(x(0), y(0), position, byte_array)
                'wkbLineString = 2
            Case enumWKBGeometry.WKBLineString
                ' A line string has the same layout as a ring, a count followed by points, so the
                ' ring reader decodes it whole.
                return_value = GetLinearRingFromByteArray(x, y, position, byte_array)
                'wkbPolygon = 3
            Case enumWKBGeometry.WKBPolygon
                ' In WKB a polygon's type is followed by its ring count, and the ring decoded
                ' right after it is the first one, so the arrays hold that ring.
                Dim int_value As Integer = GetIntegerFromByteArray(position, byte_array)
                return_value = GetLinearRingFromByteArray(x, y, position, byte_array)
                'Umožnění zpracování polygonních hranic, které nejsou uzavřeny, tzn. koncový bod se nerovná bodu počátečnímu
                If x(0) <> x(return_value - 1) OrElse y(0) <> y(return_value - 1) Then
                    ' For a ring of 4 points whose last point differs from the first, the count
                    ' becomes 5 and x(4), y(4) copy x(0), y(0); an already closed ring is left as
                    ' is. The comparison is exact, so a last point that differs only slightly
                    ' still gets a duplicate appended. An empty ring makes x(0) throw, which is
                    ' logged, and the type code is still returned.
                    return_value += 1
                    ReDim Preserve x(return_value - 1)
                    ReDim Preserve y(return_value - 1)
                    x(return_value - 1) = x(0)
                    y(return_value - 1) = y(0)
                End If
        End Select
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:GetWKBObjectFromByteArray", ex, "")
        End Try
        ' The type code is returned even after a logged failure, so a partly filled geometry can
        ' come back with a valid type.
        Return wkbType
    End Function

    ''' <summary>
    ''' The writers assume byte_array is already large enough. Nothing is resized, and a write past
    ''' the end is logged and leaves position unchanged.
    ''' </summary>
    Friend Sub SetByteToByteArray(ByVal value As Byte, ByRef position As Integer, ByRef byte_array() As Byte)
        Try
            byte_array(position) = value
            position += 1
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:SetByteToByteArray", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes value in native byte order through a temporary unmanaged buffer, mirroring
    ''' GetIntegerFromByteArray, so bytes written here read back identically on the same machine.
    ''' </summary>
    Friend Sub SetIntegerToByteArray(ByVal value As Integer, ByRef position As Integer, ByRef byte_array() As Byte)
        Dim i_ptr As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(4)
        Try
            Runtime.InteropServices.Marshal.StructureToPtr(value, i_ptr, False)
            Runtime.InteropServices.Marshal.Copy(i_ptr, byte_array, position, 4)
            position += 4
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:SetIntegerToByteArray", ex, "")
        Finally
            Runtime.InteropServices.Marshal.FreeHGlobal(i_ptr)
        End Try
    End Sub

    ''' <summary>
    ''' Double counterpart of SetIntegerToByteArray: it writes 8 bytes and advances position by 8 on
    ''' success.
    ''' </summary>
    Friend Sub SetDoubleToByteArray(ByVal value As Double, ByRef position As Integer, ByRef byte_array() As Byte)
        Dim dbl_ptr As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(8)
        Try
            Runtime.InteropServices.Marshal.StructureToPtr(value, dbl_ptr, False)
            Runtime.InteropServices.Marshal.Copy(dbl_ptr, byte_array, position, 8)
            position += 8
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:SetDoubleToByteArray", ex, "")
        Finally
            Runtime.InteropServices.Marshal.FreeHGlobal(dbl_ptr)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the floor of coor_value divided by the grid size, which is the index of the grid
    ''' cell holding the coordinate. Truncation rounds toward zero, so a negative quotient with a
    ''' fraction is stepped down by one. With size 1, -2.5 truncates to -2, which is greater than
    ''' -2.5, so -3 is returned; 2.5 gives 2, and -3.0 stays -3. A quotient outside the Integer
    ''' range, including a zero grid size, makes CInt throw, which is logged and 0 is returned.
    ''' </summary>
    Private Function GetGridIndexForMikeUrban(ByVal coor_value As Double, ByVal idxGridSize As Double) As Integer
        Dim return_value As Integer = 0
        Try
            Dim tmp_coor_value As Double = coor_value / idxGridSize
            return_value = CInt(Math.Truncate(tmp_coor_value))
            If tmp_coor_value < return_value Then return_value -= 1
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:GetGridIndexForMikeUrban", ex, "")
        End Try
        Return return_value
    End Function

    ''' <summary>
    ''' A non-null sirka value on the node's own row wins when its table has that column; otherwise
    ''' the width is derived from the connected links. Any exception is logged and 1.0 is returned.
    ''' </summary>
    Friend Function GetNodeDiameterWidth(ByVal uzel As IFeature) As Double
        'Pomocí této funkce se stanoví vhodný průměr (šířka) uzlu. Je to umožňeno pouze pro přímo spojené linie bez ohledu na jejich
        'geometrii a orientaci -- vždy se použije vlastnost 'sirka' 
        Dim return_value As Double = 1.0
        Try
            'This property is added just for demonstration/testing
            If uzel.Parent.DataTable.Columns.Contains("sirka") AndAlso _
               uzel.DataRow("sirka").GetType IsNot GetType(DBNull) Then
                return_value = CDbl(uzel.DataRow("sirka"))
            Else
                return_value = GetNodeDiameterWidth_ByConnectedLink(uzel)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:GetNodeDiameterWidth", ex, "")
        End Try
        Return return_value
    End Function

    ''' <summary>
    ''' Takes the largest non-null sirka among enabled k_usek features connected to the node, then
    ''' maps it to a node width with the steps below. An exception also yields 1.0.
    ''' </summary>
    Private Function GetNodeDiameterWidth_ByConnectedLink(ByVal uzel As IFeature) As Double
        'Pomocí této funkce se stanoví vhodný průměr(šířka) uzlu na základě maximální šířky usek
        Dim return_value As Double = 0.0
        Try
            Dim uzel_width As Double = 0.0
            Dim related_usek As List(Of IFeature) = Nothing
            ' Links in either direction count, matched on FROM_FEATURE_ID or TO_FEATURE_ID against
            ' the node's sellaTiaID, so link orientation does not matter.
            Dim filter As String = String.Format("ENABLED=True AND (FROM_FEATURE_ID='{0}' OR TO_FEATURE_ID='{0}')", uzel.sellaTiaID)
            related_usek = unEdExportMain.unEdService.Table("k_usek").SelectFeatures(filter)
            If related_usek.Count > 0 Then
                For idx As Integer = 0 To related_usek.Count - 1
                    ' Null sirka values are skipped, and values at or below the running maximum
                    ' never replace it.
                    If related_usek(idx).DataRow("sirka").GetType IsNot GetType(DBNull) Then
                        uzel_width = CDbl(related_usek(idx).DataRow("sirka"))
                        If return_value < uzel_width Then return_value = uzel_width
                    End If
                Next
            End If
            ' The running maximum starts at 0.0, so a node with no connected link wider than 0.6
            ' gets 1.0, and up to 1.0 gets 1.2. Wider values are rounded up by about 0.1 to one decimal:
            ' 1.23 gives CInt(13.3) = 13, so 1.3. CInt rounds exact halves to the even integer.
            If return_value <= 0.6 Then
                return_value = 1.0
            ElseIf return_value <= 1.0 Then
                return_value = 1.2
            Else
                return_value = CInt(10.0 * (return_value + 0.1)) / 10.0
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:GetNodeDiameterWidth_ByConnectedLink", ex, "")
            Return 1.0
        End Try
        Return return_value
    End Function


    ''' <summary>
    ''' Collects the distinct FunctionID values of msm_PasReg rows where both LinkID and FunctionID
    ''' are non-null, in first-seen order; for FunctionIDs A, B, A the result is A, B. It returns
    ''' Nothing, not an empty list, when the table is absent, has no rows or has no qualifying row,
    ''' so callers must check for Nothing.
    ''' </summary>
    Friend Function GetListOfLinkRegulationFunctionIDs() As List(Of String)
        'Tato vyjímečná funkce, jelikož se zapisuje jako atribut usku je nutné vygenerovat seznam
        'jedinečných objektů (admin. objektů v tomto případě). Uspořádání do abecedy není nutné
        Dim return_value As List(Of String) = Nothing
        If unEdExportMain.unEdService.Tables.ContainsKey("msm_PasReg") AndAlso _
            unEdExportMain.unEdService.Tables("msm_PasReg").RowCount > 0 Then
            Dim dtLinReg As DataTable = unEdExportMain.unEdService.Tables("msm_PasReg").DataTable
            Dim unique_value As String = String.Empty
            For row_idx As Integer = 0 To dtLinReg.Rows.Count - 1
                If dtLinReg.Rows(row_idx)("LinkID").GetType IsNot GetType(DBNull) AndAlso _
                   dtLinReg.Rows(row_idx)("FunctionID").GetType IsNot GetType(DBNull) Then
                    unique_value = dtLinReg.Rows(row_idx)("FunctionID").ToString
                    If return_value Is Nothing Then return_value = New List(Of String)
                    ' Contains scans the list, so duplicates are dropped at the cost of a linear
                    ' search per row.
                    If Not return_value.Contains(unique_value) Then return_value.Add(unique_value)
                End If
            Next
        End If
        Return return_value
    End Function

    ''' <summary>
    ''' Looks up the FunctionID of the first msm_PasReg row whose LinkID matches. It returns an
    ''' empty string when the table is absent or empty or no row matches; a null FunctionID in the
    ''' matched row also comes back as an empty string through DBNull.ToString.
    ''' </summary>
    Friend Function GetLinRegulationFunctionID(ByVal LinkID As String) As String
        Dim return_value As String = String.Empty
        If unEdExportMain.unEdService.Tables.ContainsKey("msm_PasReg") AndAlso _
            unEdExportMain.unEdService.Tables("msm_PasReg").RowCount > 0 Then
            ' Apostrophes are doubled because DataTable.Select parses the filter as an expression
            ' in which a single quote ends the literal, so a'b becomes LinkID='a''b'. A Nothing
            ' LinkID is matched as an empty string.
            Dim selRows() As DataRow = unEdExportMain.unEdService.Tables("msm_PasReg").DataTable.Select(String.Format("LinkID='{0}'", If(LinkID, String.Empty).Replace("'", "''")))
            If selRows IsNot Nothing AndAlso selRows.Count > 0 Then
                return_value = selRows(0)("FunctionID").ToString
            End If
        End If
        Return return_value
    End Function

    ''' <summary>
    ''' Fills one dictionary per feature table from an XML structure file in the UpdateStructure
    ''' subfolder of a folder named after the application under the user's Documents folder. When
    ''' the file is missing nothing happens, and the dictionaries keep whatever they held. The
    ''' dictionaries are passed ByRef so that ones that are Nothing can be created by the loader.
    ''' </summary>
    Friend Sub LoadOptionalAttributesStructureFile(ByRef sOptionalAttributes_Uzel As Dictionary(Of String, DataColumn), _
                                        ByRef sOptionalAttributes_Usek As Dictionary(Of String, DataColumn), _
                                        ByRef sOptionalAttributes_CS As Dictionary(Of String, DataColumn), _
                                        ByRef sOptionalAttributes_OK As Dictionary(Of String, DataColumn), _
                                        ByRef sOptionalAttributes_Otvor As Dictionary(Of String, DataColumn), _
                                        ByRef sOptionalAttributes_Povodi As Dictionary(Of String, DataColumn), _
                                        ByRef sOptionalAttributes_UzlovyVtok As Dictionary(Of String, DataColumn))
        Try

            Dim work_folder As String = My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), _
                                                                           unEdExportMain.unEdService.GetApplicationName())
            Dim update_folder As String = My.Computer.FileSystem.CombinePath(work_folder, "UpdateStructure")
            Dim structure_file_name As String = My.Computer.FileSystem.CombinePath(update_folder, "update_brararex.kanal_structure_for_mikeurban.xml")
            If My.Computer.FileSystem.FileExists(structure_file_name) Then
                Dim xmlDoc As New XmlDocument
                xmlDoc.Load(structure_file_name)
                Dim nodeRoot As XmlNode = xmlDoc.DocumentElement
                ' String.Equals is case-sensitive, so the root element must be named exactly
                ' unEdFeatureStructure; otherwise a message box is shown and nothing is loaded.
                If Not String.Equals(nodeRoot.Name, "unEdFeatureStructure") Then
                    MsgBox("File: " & structure_file_name & vbCrLf & "does not contain definition of unEd features structure!", MsgBoxStyle.Critical)
                    Return
                End If
                Dim nodeTables As XmlNode = nodeRoot.SelectSingleNode("tables")
                Dim table_name As String = String.Empty
                If nodeTables IsNot Nothing AndAlso nodeTables.HasChildNodes Then
                    ' Each child of tables is routed by its element name to the matching
                    ' dictionary. Unknown names are ignored, and a table that appears twice adds
                    ' only columns not already loaded.
                    For idx As Integer = 0 To nodeTables.ChildNodes.Count - 1
                        table_name = nodeTables.ChildNodes.Item(idx).Name
                        Select Case table_name
                            Case "k_uzel"
                                LoadFeatureTableOptionalAttributes(nodeTables.ChildNodes.Item(idx), sOptionalAttributes_Uzel)
                            Case "k_usek"
                                LoadFeatureTableOptionalAttributes(nodeTables.ChildNodes.Item(idx), sOptionalAttributes_Usek)
                            Case "k_cerpadlo"
                                LoadFeatureTableOptionalAttributes(nodeTables.ChildNodes.Item(idx), sOptionalAttributes_CS)
                            Case "k_preliv"
                                LoadFeatureTableOptionalAttributes(nodeTables.ChildNodes.Item(idx), sOptionalAttributes_OK)
                            Case "k_otvor"
                                LoadFeatureTableOptionalAttributes(nodeTables.ChildNodes.Item(idx), sOptionalAttributes_Otvor)
                            Case "povodi"
                                LoadFeatureTableOptionalAttributes(nodeTables.ChildNodes.Item(idx), sOptionalAttributes_Povodi)
                            Case "uzlovy_vtok"
                                LoadFeatureTableOptionalAttributes(nodeTables.ChildNodes.Item(idx), sOptionalAttributes_UzlovyVtok)
                        End Select
                    Next
                End If
            End If
        Catch ex As Exception
            ' Errors such as a malformed XML file are logged, leaving the dictionaries filled only
            ' from the tables processed before the failure.
            GlobalWriteError("unEdImportMUP:LoadOptionalAttributesStructureFile", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds one DataColumn per item under the table's columns element, keyed by its name
    ''' attribute. The dictionary is created only when there is at least one item, and an existing
    ''' key keeps its first definition. A missing columns element makes SelectSingleNode return
    ''' Nothing, so the call throws and is logged with nothing added.
    ''' </summary>
    Private Sub LoadFeatureTableOptionalAttributes(ByVal root As XmlNode, ByRef sOptionalAttributes As Dictionary(Of String, DataColumn))
        Try
            Dim nodes_columns As XmlNodeList = root.SelectSingleNode("columns").SelectNodes("item")
            Dim max_index As Integer = nodes_columns.Count
            If max_index > 0 Then
                max_index -= 1
                If sOptionalAttributes Is Nothing Then
                    sOptionalAttributes = New Dictionary(Of String, DataColumn)
                End If
                Dim column_key As String
                Dim attribute As DataColumn
                Dim value_str As String
                For idx As Integer = 0 To max_index
                    column_key = GetElementAttributeValue(nodes_columns.Item(idx), "name")
                    If Not sOptionalAttributes.ContainsKey(column_key) Then
                        attribute = New DataColumn()
                        With attribute
                            .ColumnName = column_key
                            value_str = GetElementAttributeValue(nodes_columns.Item(idx), "description")
                            If value_str.Length > 0 Then
                                .Caption = value_str
                            Else
                                .Caption = .ColumnName
                            End If
                            value_str = GetElementAttributeValue(nodes_columns.Item(idx), "data_type")
                            ' Type.GetType needs a full type name such as System.Int32. An empty
                            ' or unresolved name returns Nothing, so setting DataType throws, and
                            ' the loop stops there with only the earlier columns added.
                            .DataType = Type.GetType(value_str)
                            If String.Equals(value_str, "System.String") Then
                                value_str = GetElementAttributeValue(nodes_columns.Item(idx), "max_length")
                                ' String columns get their MaxLength from max_length, falling back
                                ' to 250 when the attribute is missing or not numeric.
                                If value_str.Length < 1 OrElse Not IsNumeric(value_str) Then value_str = "250"
                                .MaxLength = CType(value_str, Integer)
                            End If

                            value_str = GetElementAttributeValue(nodes_columns.Item(idx), "default_value")
                            If value_str.Length > 0 Then
                                ' The default text is converted to the column's type, with Single
                                ' and Double going through StringToNumber instead of CType. Types
                                ' not listed keep the DataColumn default, and text that cannot be
                                ' converted throws and stops loading the remaining items.
                                Select Case .DataType.FullName
                                    Case "System.String"
                                        .DefaultValue = value_str
                                    Case "System.Int16"
                                        .DefaultValue = CType(value_str, Short)
                                    Case "System.Int32"
                                        .DefaultValue = CType(value_str, Integer)
                                    Case "System.Single"
                                        .DefaultValue = CType(StringToNumber(value_str), Single)
                                    Case "System.Double"
                                        .DefaultValue = CType(StringToNumber(value_str), Double)
                                    Case "System.DateTime"
                                        .DefaultValue = CType(value_str, DateTime)
                                    Case "System.Boolean"
                                        .DefaultValue = CType(value_str, Boolean)
                                    Case "System.Byte"
                                        .DefaultValue = CType(value_str, Byte)
                                End Select
                            Else
                                ' An absent default_value gives DBNull, so new rows leave the
                                ' field empty.
                                .DefaultValue = DBNull.Value
                            End If

                            value_str = GetElementAttributeValue(nodes_columns.Item(idx), "unique")
                            If value_str.Length > 0 Then
                                ' Unique and AutoIncrement change only when their attribute is
                                ' present; otherwise the DataColumn defaults stay.
                                .Unique = CType(value_str, Boolean)
                            End If

                            value_str = GetElementAttributeValue(nodes_columns.Item(idx), "auto_increment")
                            If value_str.Length > 0 Then
                                .AutoIncrement = CType(value_str, Boolean)
                                ' Auto-increment columns always count from 1 in steps of 1; only
                                ' the flag itself comes from the file.
                                .AutoIncrementSeed = 1
                                .AutoIncrementStep = 1
                            End If

                        End With
                        sOptionalAttributes.Add(column_key, attribute)
                    End If
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:LoadFeatureTableOptionalAttributes", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns an attribute's text, or an empty string when the node is Nothing, has no attributes
    ''' or lacks the attribute, or when an error occurs, so callers test Length instead of Nothing.
    ''' The attribute indexer is tried only when GetNamedItem finds nothing.
    ''' </summary>
    Private Function GetElementAttributeValue(ByVal root As XmlNode, ByVal strAttributeName As String) As String
        Try
            If root IsNot Nothing AndAlso root.Attributes.Count > 0 Then
                Dim tmp_xmlAttribute As XmlNode = root.Attributes.GetNamedItem(strAttributeName)
                If tmp_xmlAttribute IsNot Nothing Then
                    Return tmp_xmlAttribute.InnerText
                Else
                    'This block is implemeted in order to achieve maximum compatibility with older version (to Ver 1.9)
                    Dim tmpXmlAttribute As XmlAttribute = root.Attributes(strAttributeName)
                    If tmpXmlAttribute IsNot Nothing Then
                        Return tmpXmlAttribute.Value
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportMUP:GetElementAttributeValue", ex, "")
        End Try
        Return String.Empty
    End Function
End Module
