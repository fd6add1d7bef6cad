Option Explicit On
Option Strict On

Imports System.IO
Imports System.Text
Imports sellaTia.TypeLib

Friend Module sellaTiaDMTGeoTiff

#Region "FileParsing Structures and Variables"
    Private ImageWidth As Integer = 0
    Private ImageLength As Integer = 0
    Private ModelTiepoint() As unEdPoint = {New unEdPoint, New unEdPoint} 'model first and last tie point
    Private ModelPixelScale As New unEdPoint
    Private NO_VALUE As Integer = -9999          'no data value from the file
    Private pt_array(,) As unEdPoint = Nothing   'array of 3d points to create DMT
#End Region

#Region "TIFF file Structures and Variables"
    Private Enum eByteOrder
        LittleEndian = 0 'always starts with "II"
        BigEndian = 1    'always starts with "MM"
    End Enum
    Private ByteOrder As eByteOrder = eByteOrder.LittleEndian

#Region "DE classes and variables"
    'Directory Entry - file header substructure
    '     Directory Entry (12 bytes)
    '     Tag ID (2 bytes)
    '     an arbitrary number identifying the field
    '     Field type (2 bytes)
    '     1= BYTE        8-bit unsigned integer
    '     2 = ASCII      8-bit byte that stores a 7-bit ASCII code; the last byte must be NULL
    '     3 = SHORT 16   bit(2 byte) unsigned integer
    '     4 = LONG 32    bit(4 byte) unsigned integer
    '     5 = RATIONAL   LONG/LONG
    '     6 = SBYTE      8-bit signed integer
    '     7 = UNDEFINED  8-bit byte that may contain anything, depending on the definition of the field
    '     8 = SSHORT     16-bit (2-byte) signed integer
    '     9 = SLONG      32-bit (4-byte) signed integer
    '     10 = SRATIONAL SLONG / SLONG
    '     11 = FLOAT     single precision (4-byte) IEEE format
    '     12 = DOUBLE    double precision (8-byte) IEEE format
    '     Number of Values (4 bytes)
    '     Number of values, [ie. 2 SHORTs]
    '     Values or Value Offset (4 bytes)
    '     Value or an offset to the Values. Does not always contain Values; is padded to 4 bytes
    Private Enum eFieldType
        eBYTE = 1       '8 bit unsigned integer
        eASCII = 2      '8-bit byte that stores a 7-bit ASCII code; the last byte must be NULL
        eSHORT = 3      '16-bit (2 byte) unsigned integer
        eLONG = 4       '32 bit(4 byte) unsigned integer
        eRATIONAL = 5   'LONG/LONG
        eSBYTE = 6      '8-bit signed integer
        eUNDEFINED = 7  '8-bit byte that may contain anything
        eSSHORT = 8     '16-bit (2-byte) signed integer
        eSLONG = 9      '32-bit (4-byte) signed integer
        eSRATIONAL = 10 'SLONG / SLONG
        eFLOAT = 11     'single precision (4-byte) IEEE format
        eDOUBLE = 12    'double precision (8-byte) IEEE format
    End Enum
    Private Class cDirectoryEntry
        Friend Tag As UInt16
        Friend Type As eFieldType
        Friend NumberOfValues As Integer
        Friend ValuesOffset As Integer 'Values or Values offset
    End Class
    Private ListOfDE As List(Of cDirectoryEntry) = Nothing
#End Region

#Region "GeoKey directory tag classes and variables"
    Private Class cGeoKeyEntry
        Friend KeyID As Integer              'GeoKey identifier (tag), as defines in the GeoTIFF specs
        Friend TIFFTagLocation As Integer    '0, if the key value contains the data; non-zero, if the value is kept in another TIFF tag
        Friend Count As Integer              'if the TIFFTagLocation non-zero, specify the number of values
        Friend ValuesOrIndexOffset As Integer 'data or offset, depending on TIFFTagLocation is 0 or non-zero
    End Class
    Private GeoKeyDirectoryTag As List(Of cGeoKeyEntry) = Nothing
    Private GeoDoubleParams() As Double = Nothing
    Private GeoAsciiParams() As String = Nothing
#End Region

    Private Enum eImageType
        Bilevel = 0
        Grayscale = 1
        PaletteColor = 2
        RGB = 3
    End Enum
    Private ImageType As eImageType = eImageType.Bilevel 'Bilevel Grayscale PaletteColor RGB from Tag 262 PhotometricInterpretation and Tag 320 colormap
    Private BitsPerSample As Integer = 1                 'number of bits per component
    Private SamplesPerPixel As Integer = 1               'number of components per pixel, must be set to 3 for RGB images
    Private RowsPerStrip As Integer = 0                  'the number of rows per strip
    Private Compression As Integer = 1 '1 = no compression
                                       '2 = CCITTC3FAX Group 3: 1D modified Huffman RLE
                                       '3 = PACKBITS: Macintosh RLE
                                       '4 = CCITT Group 4: 2D
                                       '5 = LZW
                                       '6 = JPEG
    Private Orientation As Integer = 0                   'The orientation of the image with respect to the rows and columns [1-TopLeft 3-BottomRight 8-LeftBottom]
    Private PhotometricInterpretation As Integer = 0     'Color space of the image data
    Private PlanarConfiguration As Integer = 1           '1-chunky 2-planar
    Private SampleFormat As eFieldType = eFieldType.eSHORT              'SHORT LONG FLOAT DOUBLE
    Private StripOffsets() As Integer = Nothing          'Contains start of each strip in the data
    Private StripByteCounts() As Integer = Nothing       'used only when Strips
                                                         'TileWidth and TileLength are used instead of RowsPerStrip when Tiles
    Private TileWidth As Integer = 0                     'must be (TileLength mod 16 = 0)
    Private TileLength As Integer = 0                    'must be (TileLength mod 16 = 0)
    Private TileOffsets() As Integer = Nothing           'Contains offsets of each tile (there is a right, bottom padding)
    Private TileByteCounts() As Integer = Nothing        'Capacity of a pixel in bytes: 1 bit next to 1 second bit, 8Bit next to 1 Byte, 16BitNext to Two Bytes. pixel = BitsPerSample/8 bytes

#End Region

    ''' <summary>Open and read the GeoTIFF file and fill the TIN with the point grid</summary>
    ''' <param name="strFileName">is the name of the file</param>
    Public Sub OpenGeoTiffFile(ByVal strFileName As String)
        If My.Computer.FileSystem.FileExists(strFileName) Then
            Dim fileinfo_t As New FileInfo(strFileName)
            If fileinfo_t.Length < 2147000000 Then
                Dim first_two_bytes As String = GetFirstTwoBytesAsString(strFileName)
                If first_two_bytes.Equals("II") OrElse first_two_bytes.Equals("MM") Then
                    OpenBinaryTiff(strFileName)
                ElseIf first_two_bytes.Equals("nc") OrElse first_two_bytes.Equals("NC") Then
                    OpenAsciiGrid(strFileName, fileinfo_t.Length)
                End If

                If pt_array IsNot Nothing AndAlso pt_array.GetLength(0) = ImageLength AndAlso pt_array.GetLength(1) = ImageWidth Then
                    CreateTIN_FromGrid()
                End If
            End If
        End If

        If pt_array IsNot Nothing Then pt_array = Nothing
        ImageWidth = 0
        ImageLength = 0
        NO_VALUE = -9999
        BitsPerSample = 1
        SamplesPerPixel = 1
        SampleFormat = eFieldType.eSHORT
        Compression = 1
        TileWidth = 0
        TileLength = 0
        TileOffsets = Nothing
        TileByteCounts = Nothing
        If ListOfDE IsNot Nothing Then
            ListOfDE.Clear()
            ListOfDE = Nothing
        End If
        If StripOffsets IsNot Nothing Then StripOffsets = Nothing
        If StripByteCounts IsNot Nothing Then StripByteCounts = Nothing
        If GeoKeyDirectoryTag IsNot Nothing Then
            GeoKeyDirectoryTag.Clear()
            GeoKeyDirectoryTag = Nothing
        End If
        If GeoDoubleParams IsNot Nothing Then GeoDoubleParams = Nothing
        If GeoAsciiParams IsNot Nothing Then GeoAsciiParams = Nothing
    End Sub

    ''' <summary>Gets the first two characters representing the byte order of the file</summary>
    ''' <param name="sFile">is the name of the file</param>
    ''' <returns>A string</returns>
    Private Function GetFirstTwoBytesAsString(ByVal sFile As String) As String
        Dim fs As FileStream = File.OpenRead(sFile)
        Dim bufferReadHeader As Byte() = New Byte(2) {}
        fs.Read(bufferReadHeader, 0, 2)
        fs.Close()
        fs.Dispose()
        Return Encoding.UTF8.GetString(bufferReadHeader, 0, 2)
    End Function

    Private Sub CreateTIN_FromGrid()
        Try
            Dim rows As Integer = ImageLength - 1
            Dim columns As Integer = ImageWidth - 1
            Dim p As Integer = 0
            'STAGE A- put the points into the list of points
            Dim pta_i_array(,) As Integer = New Integer(rows, columns) {}

            p = 0
            unEdService.ProgressValue(p)
            For i = 0 To rows ' for each row of the grid
                If CInt(100 * i / ImageLength) <> p Then
                    p = CInt(100 * i / ImageLength)
                    unEdService.ProgressValue(p)
                End If

                For j = 0 To columns ' for each column (contains id of the point ref to list of points)
                    pta_i_array(i, j) = NO_VALUE 'a value out of the list of points
                Next
            Next

            p = 0
            unEdService.ProgressValue(p)
            For i = 0 To rows ' for each row of the grid
                If CInt(100 * i / ImageLength) <> p Then
                    p = CInt(100 * i / ImageLength)
                    unEdService.ProgressValue(p)
                End If

                For j = 0 To columns ' for each column (contains id of the point ref to list of points)
                    If pt_array(i, j) IsNot Nothing AndAlso pt_array(i, j).Z <> NO_VALUE AndAlso pt_array(i, j).Z <> Int32.MinValue AndAlso pt_array(i, j).Z <> Single.MinValue AndAlso pt_array(i, j).Z <> Double.MinValue Then
                        ListOfPoints.Add(New unEdPoint(pt_array(i, j).X + ModelPixelScale.X / 2, pt_array(i, j).Y - ModelPixelScale.Y / 2, pt_array(i, j).Z))
                        pta_i_array(i, j) = ListOfPoints.Count - 1
                    End If
                Next
            Next


            'Stage B - make triangles
            p = 0
            unEdService.ProgressValue(p)
            For i = 0 To rows
                If CInt(100 * i / ImageLength) <> p Then
                    p = CInt(100 * i / ImageLength)
                    unEdService.ProgressValue(p)
                End If

                For j = 0 To columns
                    If i < rows Then
                        If pta_i_array(i, j) <> NO_VALUE Then
                            If j < columns AndAlso pta_i_array(i, j + 1) <> NO_VALUE AndAlso pta_i_array(i + 1, j) <> NO_VALUE Then 'upper triangle
                                Dim t As New cTriangle
                                t.vv0 = pta_i_array(i, j)
                                t.vv1 = pta_i_array(i, j + 1)
                                t.vv2 = pta_i_array(i + 1, j)
                                ListOfTriangles.Add(t)
                            End If
                            If j > 0 AndAlso pta_i_array(i + 1, j) <> NO_VALUE AndAlso pta_i_array(i + 1, j - 1) <> NO_VALUE Then 'lower triangle
                                Dim t As New cTriangle
                                t.vv0 = pta_i_array(i, j)
                                t.vv1 = pta_i_array(i + 1, j)
                                t.vv2 = pta_i_array(i + 1, j - 1)
                                ListOfTriangles.Add(t)
                            End If
                        End If
                    End If
                Next
            Next
        Catch ex As Exception
            GlobalWriteError("sellaTiaDMTGeoTiff:CreateTIN_FromGrid", ex, String.Format("points count: {0:### ### ###}, triangles count: {1:### ### ###} → ", ListOfPoints.Count, ListOfTriangles.Count))
        End Try
    End Sub

#Region "BINARY TIFF"

    ''' <summary>Open and read the GeoTiff binary file</summary>
    ''' <param name="strFileName">name of the file</param>
    Private Sub OpenBinaryTiff(ByVal strFileName As String)
        Dim bufferFile As Byte() = Nothing

        'reading the whole file
        Dim fs_tiff As FileStream = File.OpenRead(strFileName)
        bufferFile = New Byte(CInt(fs_tiff.Length)) {}
        fs_tiff.Read(bufferFile, 0, CInt(fs_tiff.Length))
        fs_tiff.Close()
        fs_tiff.Dispose()
        Dim index As Integer = 0

        'Reading the File Header
        Read_ImageFileHeader(bufferFile, index)
        'Reading / populating Image File Directory Entries
        Read_ImageFileDirectory(bufferFile, index)


        '----------

        'Obtains the next address of the IFD
        Dim IFDaddress As Integer = index

        'read the content of the directory entries
        If ListOfDE.Count > 0 Then
            'sets the ImageType property
            SetImageType()

            '----------------------------------
            Dim p As Integer = 0
            unEdService.ProgressValue(p)
            For entries As Integer = 0 To ListOfDE.Count - 1
                If CInt(100 * entries / ListOfDE.Count) <> p Then
                    p = CInt(100 * entries / ListOfDE.Count)
                    unEdService.ProgressValue(p)
                End If

                Read_ContentOfDirectoryEntry(bufferFile, ListOfDE(entries))
            Next
        End If

        '-------------------------------------------------------------------------

        Dim samples_size_bytes As Integer = CInt(BitsPerSample * SamplesPerPixel / 8)

        Dim supported_data As Boolean = False
        If samples_size_bytes = 1 AndAlso SampleFormat = eFieldType.eBYTE Then
            supported_data = True
        ElseIf samples_size_bytes = 2 AndAlso SampleFormat = eFieldType.eSHORT Then
            supported_data = True
        ElseIf samples_size_bytes = 4 AndAlso SampleFormat = eFieldType.eLONG Then
            supported_data = True
        ElseIf samples_size_bytes = 4 AndAlso SampleFormat = eFieldType.eFLOAT Then
            supported_data = True
        End If

        If supported_data AndAlso Compression = 1 AndAlso TileWidth = 0 AndAlso ImageLength > 0 AndAlso ImageWidth > 0 AndAlso CLng(ImageLength) * ImageWidth * samples_size_bytes <= bufferFile.Length Then
            Dim row As Integer = 0
            Dim column As Integer = 0
            'STAGE A- put the points into the list of points
            ReDim pt_array(ImageLength - 1, ImageWidth - 1)
            'Centro cella
            Fill3DPointArrayXYCoords(pt_array)

            Dim int_array() As Integer = Nothing
            Dim double_array() As Double = Nothing
            Dim de_strip_tile As New cDirectoryEntry() 'used as a local filter of the de
            de_strip_tile.Tag = 0
            de_strip_tile.Type = SampleFormat

            Dim n_offsets_length As Integer = 0
            Dim p As Integer = 0
            If StripOffsets IsNot Nothing AndAlso StripByteCounts IsNot Nothing Then ' the entry contains Strips

                ' for each line of the grid
                n_offsets_length = Math.Min(StripOffsets.Length, StripByteCounts.Length) - 1
                unEdService.ProgressValue(p)
                For i = 0 To n_offsets_length
                    If CInt(100 * i / (n_offsets_length + 1)) <> p Then
                        p = CInt(100 * i / (n_offsets_length + 1))
                        unEdService.ProgressValue(p)
                    End If

                    de_strip_tile.ValuesOffset = StripOffsets(i)
                    de_strip_tile.NumberOfValues = CInt(StripByteCounts(i) / samples_size_bytes)

                    If de_strip_tile.Type = eFieldType.eBYTE OrElse de_strip_tile.Type = eFieldType.eSHORT OrElse de_strip_tile.Type = eFieldType.eLONG Then
                        ReDim int_array(de_strip_tile.NumberOfValues - 1)
                    ElseIf de_strip_tile.Type = eFieldType.eFLOAT OrElse de_strip_tile.Type = eFieldType.eDOUBLE Then
                        ReDim double_array(de_strip_tile.NumberOfValues - 1)
                    End If

                    If de_strip_tile.Type = eFieldType.eBYTE Then
                        Read_1ByteIntArray(bufferFile, de_strip_tile, int_array)
                    ElseIf de_strip_tile.Type = eFieldType.eSHORT Then
                        Read_2ByteUIntArray(bufferFile, de_strip_tile, int_array)
                    ElseIf de_strip_tile.Type = eFieldType.eLONG Then
                        Read_4ByteIntArray(bufferFile, de_strip_tile, int_array)
                    ElseIf de_strip_tile.Type = eFieldType.eFLOAT Then
                        Read_FloatArray(bufferFile, de_strip_tile, double_array)
                    ElseIf de_strip_tile.Type = eFieldType.eDOUBLE Then
                        Read_DoubleArray(bufferFile, de_strip_tile, double_array)
                    End If

                    If de_strip_tile.Type = eFieldType.eBYTE OrElse de_strip_tile.Type = eFieldType.eSHORT OrElse de_strip_tile.Type = eFieldType.eLONG Then
                        Fill3DPointArrayByIntArray(pt_array, row, column, int_array)
                    ElseIf de_strip_tile.Type = eFieldType.eFLOAT OrElse de_strip_tile.Type = eFieldType.eDOUBLE Then
                        Fill3DPointArrayByDoubleArray(pt_array, row, column, double_array)
                    End If
                Next

            ElseIf TileOffsets IsNot Nothing AndAlso TileByteCounts IsNot Nothing Then ' the entry contains tiles
                n_offsets_length = Math.Min(TileOffsets.Length, TileByteCounts.Length) - 1
                unEdService.ProgressValue(p)
                For i = 0 To n_offsets_length
                    If CInt(100 * i / (n_offsets_length + 1)) <> p Then
                        p = CInt(100 * i / (n_offsets_length + 1))
                        unEdService.ProgressValue(p)
                    End If

                    de_strip_tile.ValuesOffset = TileOffsets(i)
                    de_strip_tile.NumberOfValues = TileByteCounts(i)
                Next

            End If
        End If
    End Sub
    Private Sub Read_ImageFileHeader(ByVal byte_array() As Byte, ByRef position As Integer)
        Dim s_byte_order As String = GetStringFromByteArray(byte_array, position, 2)
        If s_byte_order.ToUpper.Equals("MM") Then
            ByteOrder = eByteOrder.BigEndian
        Else
            ByteOrder = eByteOrder.LittleEndian
        End If
        Dim version As Integer = CInt(Get2ByteUIntFromByteArray(byte_array, position))

        '-------------------------------------------------------------------------
        'GeoTIFF should always be read from the image file directory (IFD) that can be retrieved at a particular address indicated after the header information in the byte order determined above:
        position = Get4ByteIntFromByteArray(byte_array, position)
    End Sub
    Private Sub Read_ImageFileDirectory(ByVal byte_array() As Byte, ByRef position As Integer)
        'Reading the IFD Directory Entries - the 2 byte number of Directory Entries is placed at the start of the IFD

        'Reads the file pointer from the current position for two bytes and advances the file pointer by two.
        Dim number_of_directory_entries As UInt16 = Get2ByteUIntFromByteArray(byte_array, position)

        If number_of_directory_entries > 0 Then
            ListOfDE = New List(Of cDirectoryEntry)
            For de As Integer = 1 To number_of_directory_entries
                Dim take_it As cDirectoryEntry = Read_DirectoryEntry(byte_array, position)
                ListOfDE.Add(take_it)
            Next
        End If

        '-------------------------------------------------------------------------
        'Reading the ImageFileDirectory 4-bytes that indicates the address of the next IFD
        position = Get4ByteIntFromByteArray(byte_array, position)
    End Sub

    Private Function Read_DirectoryEntry(ByVal byte_array() As Byte, ByRef position As Integer) As cDirectoryEntry

        Dim take_de As New cDirectoryEntry
        With take_de
            .Tag = Get2ByteUIntFromByteArray(byte_array, position)
            .Type = CType(Get2ByteIntFromByteArray(byte_array, position), eFieldType)
            .NumberOfValues = Get4ByteIntFromByteArray(byte_array, position)
            If .Type = eFieldType.eSHORT AndAlso .NumberOfValues = 1 Then
                .ValuesOffset = Get2ByteUIntFromByteArray(byte_array, position) 'a single SHORT stands in the first two bytes of the field
                position += 2
            Else
                .ValuesOffset = Get4ByteIntFromByteArray(byte_array, position)
            End If
        End With
        Return take_de
    End Function

    Private Sub SetImageType()
        'sets ImageType
        Dim exists_tag_258 As Boolean = False
        Dim exists_tag_230 As Boolean = False
        Dim exists_tag_277 As Boolean = False

        For de As Integer = 0 To ListOfDE.Count - 1
            If ListOfDE(de).Tag = 258 Then exists_tag_258 = True
            If ListOfDE(de).Tag = 230 Then exists_tag_230 = True
            If ListOfDE(de).Tag = 277 Then exists_tag_277 = True
        Next
        If exists_tag_258 Then
            ImageType = eImageType.Grayscale
            If exists_tag_230 Then
                ImageType = eImageType.PaletteColor
            ElseIf exists_tag_277 Then
                ImageType = eImageType.RGB
            End If
        End If
    End Sub
    Private Sub Read_ContentOfDirectoryEntry(ByVal byte_array() As Byte, ByVal de As cDirectoryEntry)
        Dim pt3d_array() As Double = Nothing

        Select Case de.Tag
            Case 256 'ImageWidth (pixels wide)
                ImageWidth = de.ValuesOffset
            Case 257 'ImageLength (pixels high) hight of the raster grid. ((Y bounds - Model Tie Point) / Model pixel Scale)
                ImageLength = de.ValuesOffset
            Case 258 'BitsPerSample 8,8,8 (bits per component)
                BitsPerSample = de.ValuesOffset
            Case 259 'Compression 1 = No
                Compression = de.ValuesOffset
                If Compression <> 1 Then
                    Dim compression_s As String = "unknown"
                    Select Case Compression
                        Case 2 : compression_s = "CCITT/G4(ModifiedHuffman)"
                        Case 3 : compression_s = "CCITT/T4"
                        Case 4 : compression_s = "CCITT/T6"
                        Case 5 : compression_s = "LZW"
                        Case 6 : compression_s = "JPEG"
                    End Select
                    GlobalWriteError("DEM: Cannot read elevation data", Nothing, String.Format("Compression {0} involved.", compression_s))
                    Exit Sub
                End If
            Case 262 'PhotometricInterpretation 2 (RGB color space)
                PhotometricInterpretation = de.ValuesOffset
            Case 273 'StripOffsets 8 (file offset of the rows containing image data)
                If de.NumberOfValues = 1 Then
                    StripOffsets = {de.ValuesOffset} 'a single value stands in the entry itself
                ElseIf de.Type = eFieldType.eSHORT Then
                    Read_2ByteUIntArray(byte_array, de, StripOffsets)
                ElseIf de.Type = eFieldType.eLONG Then
                    Read_4ByteIntArray(byte_array, de, StripOffsets)
                End If
            Case 274 'Orientation
                Orientation = de.ValuesOffset
            Case 277 'SamplesPerPixel 3 (RGB color)
                SamplesPerPixel = de.ValuesOffset
            Case 278 'RowsPerStrip RowsPerStrip 32 (32 image rows per strip)
                RowsPerStrip = de.ValuesOffset
            Case 279 'StripByteCounts 476, 1250 (1250 bytes in the only strip of image data)
                If de.NumberOfValues = 1 Then
                    StripByteCounts = {de.ValuesOffset} 'a single value stands in the entry itself
                ElseIf de.Type = eFieldType.eSHORT Then
                    Read_2ByteUIntArray(byte_array, de, StripByteCounts)
                ElseIf de.Type = eFieldType.eLONG Then
                    Read_4ByteIntArray(byte_array, de, StripByteCounts)
                End If
            Case 284 'PlanarConfiguration 1 (component values for each pixel are stored in a chunk [R,G,B,R,G,B...] 2=[R,R,R,G,G,G,B,B,B])
                PlanarConfiguration = de.ValuesOffset
            Case 322 'TileWidth TileWidth 256 (256 pixels per tile)
                TileWidth = de.ValuesOffset
                GlobalWriteError("DEM: Cannot read elevation data", Nothing, "Tiled images system data storing used")
                Exit Sub
            Case 323 'TileLength TileLength 256 (256 lines per tile)
                TileLength = de.ValuesOffset
            Case 324 'TileOffsets TileOffsets 8, 2150 (file offset of 2 tiles)
                If de.Type = eFieldType.eSHORT Then
                    Read_2ByteUIntArray(byte_array, de, TileOffsets)
                ElseIf de.Type = eFieldType.eLONG Then
                    Read_4ByteIntArray(byte_array, de, TileOffsets)
                End If
            Case 325 'TileByteCounts TileByteCounts 1250, 1375 (bytes for 2 tiles)
                If de.Type = eFieldType.eSHORT Then
                    Read_2ByteUIntArray(byte_array, de, TileByteCounts)
                ElseIf de.Type = eFieldType.eLONG Then
                    Read_4ByteIntArray(byte_array, de, TileByteCounts)
                End If
            Case 339 'SampleFormat 1 (unsigned integer data)
                If BitsPerSample < 9 Then
                    SampleFormat = eFieldType.eBYTE
                ElseIf BitsPerSample = 16 AndAlso de.ValuesOffset = 1 Then
                    SampleFormat = eFieldType.eSHORT
                ElseIf BitsPerSample = 16 AndAlso de.ValuesOffset = 2 Then
                    SampleFormat = eFieldType.eSSHORT
                ElseIf BitsPerSample = 32 AndAlso de.ValuesOffset = 1 Then
                    SampleFormat = eFieldType.eLONG
                ElseIf BitsPerSample = 32 AndAlso de.ValuesOffset = 2 Then
                    SampleFormat = eFieldType.eSLONG
                ElseIf BitsPerSample = 32 AndAlso de.ValuesOffset = 3 Then
                    SampleFormat = eFieldType.eFLOAT
                ElseIf BitsPerSample = 64 AndAlso de.ValuesOffset = 3 Then
                    SampleFormat = eFieldType.eDOUBLE
                Else
                    SampleFormat = eFieldType.eUNDEFINED
                End If
            Case 33550 'ModelPixelScaleTag (X, Y, Z)
                Read_DoubleArray(byte_array, de, pt3d_array)
                If pt3d_array.Length >= 3 Then
                    ModelPixelScale.X = pt3d_array(0)
                    ModelPixelScale.Y = pt3d_array(1)
                    ModelPixelScale.Z = pt3d_array(2)
                End If
            Case 33922 'ModelTiepointTag (I, J, K, X, Y, Z)
                Read_DoubleArray(byte_array, de, pt3d_array)
                For index As Integer = 0 To pt3d_array.Length \ 6 - 1
                    Dim tie_point_i As New unEdPoint
                    tie_point_i.X = pt3d_array(index)
                    tie_point_i.Y = pt3d_array(index + 1)
                    tie_point_i.Z = pt3d_array(index + 2)
                    ModelTiepoint(0) = tie_point_i

                    Dim tie_point_j As New unEdPoint
                    tie_point_j.X = pt3d_array(index + 3)
                    tie_point_j.Y = pt3d_array(index + 4)
                    tie_point_j.Z = pt3d_array(index + 5)
                    ModelTiepoint(1) = tie_point_j

                    index += 5
                Next
            Case 34735 'GeoKeyDirectoryTag .tag 2048 .keyid 1 .value 2, .tag 3072 .keyid 1 .value 32632, .tag 33550 .keyid 1 .value 31 .tag 0 .keyid 2 .value 301 .tag 0 .keyid 3 .value 2 .tag 1024 .keyid 4 .value 1 .tag 1024 .keyid 5 .value 1 .tag 2056 .keyid 6 .value 9001
                Read_GeoKeyDirectoryTag(byte_array, de)
            Case 34736 'GeoDoubleParams
                If de.Type = eFieldType.eFLOAT Then
                    Read_FloatArray(byte_array, de, GeoDoubleParams)
                ElseIf de.Type = eFieldType.eDOUBLE Then
                    Read_DoubleArray(byte_array, de, GeoDoubleParams)
                End If
            Case 34737 'GeoAsciiParams
                If de.ValuesOffset >= 0 AndAlso de.NumberOfValues >= 0 AndAlso CLng(de.ValuesOffset) + de.NumberOfValues <= byte_array.Length Then
                    Dim s_str As String = Encoding.UTF8.GetString(byte_array, de.ValuesOffset, de.NumberOfValues)
                    If s_str.Contains("|") Then
                        If s_str.Contains(Chr(0)) Then s_str = s_str.Replace(Chr(0), "")
                        GeoAsciiParams = s_str.Split({"|"}, StringSplitOptions.None)
                    End If
                End If
        End Select
    End Sub

    Private Sub Read_GeoKeyDirectoryTag(ByVal byte_array() As Byte, ByVal de As cDirectoryEntry)
        Dim data() As Integer = Nothing

        Read_2ByteUIntArray(byte_array, de, data)

        GeoKeyDirectoryTag = New List(Of cGeoKeyEntry)

        For v As Integer = 0 To data.Length - 4
            Dim tempGeoKeyEntry As New cGeoKeyEntry
            With tempGeoKeyEntry
                .KeyID = data(v)
                .TIFFTagLocation = data(v + 1)
                .Count = data(v + 2)
                .ValuesOrIndexOffset = data(v + 3)
                v += 3
            End With
            GeoKeyDirectoryTag.Add(tempGeoKeyEntry)
        Next
    End Sub
    Private Sub Fill3DPointArrayXYCoords(ByRef pt_array(,) As unEdPoint)
        ' fill x and y of each point
        For i As Integer = 0 To ImageLength - 1
            For j As Integer = 0 To ImageWidth - 1
                Dim pt As New unEdPoint
                pt.X = ModelTiepoint(1).X + j * ModelPixelScale.X
                pt.Y = ModelTiepoint(1).Y - i * ModelPixelScale.Y
                pt_array(i, j) = pt
            Next
        Next
    End Sub
    Private Sub Fill3DPointArrayByIntArray(ByRef pt_array(,) As unEdPoint, ByRef row As Integer, ByRef column As Integer, ByVal int_array() As Integer)
        For i As Integer = 0 To int_array.Length - 1
            If row >= pt_array.GetLength(0) Then Exit For
            If int_array(i) = Int16.MaxValue OrElse int_array(i) = Int32.MaxValue Then int_array(i) = NO_VALUE
            pt_array(row, column).Z = int_array(i)
            If column < ImageWidth - 1 Then
                column += 1
            Else
                column = 0
                row += 1
            End If
        Next
    End Sub
    Private Sub Fill3DPointArrayByDoubleArray(ByRef pt_array(,) As unEdPoint, ByRef row As Integer, ByRef column As Integer, ByVal double_array() As Double)
        For i As Integer = 0 To double_array.Length - 1
            If row >= pt_array.GetLength(0) Then Exit For
            If double_array(i) = Single.MaxValue OrElse double_array(i) = Double.MaxValue Then double_array(i) = NO_VALUE
            pt_array(row, column).Z = double_array(i)
            If column < ImageWidth - 1 Then
                column += 1
            Else
                column = 0
                row += 1
            End If
        Next
    End Sub
    Private Function CountOfValuesInBuffer(ByVal byte_array() As Byte, ByVal de As cDirectoryEntry, ByVal value_size As Integer) As Integer
        If de.NumberOfValues <= 0 OrElse de.ValuesOffset < 0 OrElse de.ValuesOffset >= byte_array.Length Then Return 0
        Return CInt(Math.Min(CLng(de.NumberOfValues), CLng(byte_array.Length - de.ValuesOffset) \ value_size))
    End Function
    Private Sub Read_1ByteIntArray(ByVal byte_array() As Byte, ByVal de As cDirectoryEntry, ByRef int_array() As Integer)
        Dim count As Integer = CountOfValuesInBuffer(byte_array, de, 1)
        ReDim int_array(count - 1)

        Dim position As Integer = de.ValuesOffset
        For i As Integer = 0 To count - 1
            int_array(i) = byte_array(position)
            position += 1
        Next
    End Sub
    Private Sub Read_2ByteUIntArray(ByVal byte_array() As Byte, ByVal de As cDirectoryEntry, ByRef int_array() As Integer)
        ' buffer di 2 unsigned 16-bit
        Dim count As Integer = CountOfValuesInBuffer(byte_array, de, 2)
        ReDim int_array(count - 1)

        Dim data_UInt16(count - 1) As UInt16 'unsigned 16bit
        If count > 0 Then Buffer.BlockCopy(GetValueBytesInMachineOrder(byte_array, de, count, 2), 0, data_UInt16, 0, 2 * count)
        For i As Integer = 0 To count - 1
            int_array(i) = data_UInt16(i)
        Next
    End Sub
    Private Sub Read_4ByteIntArray(ByVal byte_array() As Byte, ByVal de As cDirectoryEntry, ByRef int_array() As Integer)
        Dim count As Integer = CountOfValuesInBuffer(byte_array, de, 4)
        ReDim int_array(count - 1)

        If count > 0 Then Buffer.BlockCopy(GetValueBytesInMachineOrder(byte_array, de, count, 4), 0, int_array, 0, 4 * count)
    End Sub
    Private Sub Read_FloatArray(ByVal byte_array() As Byte, ByVal de As cDirectoryEntry, ByRef double_array() As Double)
        Dim count As Integer = CountOfValuesInBuffer(byte_array, de, 4)
        ReDim double_array(count - 1)

        ' buffer di 2 single 32-bit
        Dim data_Single(count - 1) As Single '32bit floating point number
        If count > 0 Then Buffer.BlockCopy(GetValueBytesInMachineOrder(byte_array, de, count, 4), 0, data_Single, 0, 4 * count)
        For i As Integer = 0 To count - 1
            double_array(i) = data_Single(i)
        Next
    End Sub

    Private Sub Read_DoubleArray(ByVal byte_array() As Byte, ByVal de As cDirectoryEntry, ByRef double_array() As Double)
        Dim count As Integer = CountOfValuesInBuffer(byte_array, de, 8)
        ReDim double_array(count - 1)
        If count > 0 Then Buffer.BlockCopy(GetValueBytesInMachineOrder(byte_array, de, count, 8), 0, double_array, 0, 8 * count)
    End Sub
    ''' <summary>The bytes of count values of value_size bytes at the entry's offset, each value turned to little-endian order in a big-endian file</summary>
    Private Function GetValueBytesInMachineOrder(ByVal byte_array() As Byte, ByVal de As cDirectoryEntry, ByVal count As Integer, ByVal value_size As Integer) As Byte()
        Dim value_bytes(count * value_size - 1) As Byte
        Buffer.BlockCopy(byte_array, de.ValuesOffset, value_bytes, 0, count * value_size)
        If ByteOrder = eByteOrder.BigEndian Then
            For v As Integer = 0 To count - 1
                Array.Reverse(value_bytes, v * value_size, value_size)
            Next
        End If
        Return value_bytes
    End Function
    Private Function Get2ByteIntFromByteArray(ByVal byte_array() As Byte, ByRef position As Integer) As Short
        '85, 83 = 21333
        ' buffer di 2 signed 16byte
        Dim data_Int16(1) As Short '16bit two's complement
        Buffer.BlockCopy(byte_array, position, data_Int16, 0, 2)
        position += 2
        If ByteOrder = eByteOrder.BigEndian Then
            data_Int16(0) = CShort((data_Int16(0) And &HFFL) << 8 Or (data_Int16(0) And &HFF00L) >> 8)
        End If
        Return data_Int16(0)
    End Function
    Private Function Get2ByteUIntFromByteArray(ByVal byte_array() As Byte, ByRef position As Integer) As UInt16
        '85, 83 = 21333
        ' buffer di 2 unsigned 16byte
        Dim data_UInt16(1) As UInt16 'unsigned 16bit
        Buffer.BlockCopy(byte_array, position, data_UInt16, 0, 2)
        position += 2
        If ByteOrder = eByteOrder.BigEndian Then
            data_UInt16(0) = CUShort((data_UInt16(0) And &HFF) << 8 Or (data_UInt16(0) And &HFF00) >> 8)
        End If
        Return data_UInt16(0)
    End Function
    Private Function Get4ByteIntFromByteArray(ByVal byte_array() As Byte, ByRef position As Integer) As Integer
        '-925:   -30750592
        ' buffer di 2 signed 32byte
        Dim data_Int32(1) As Integer '32bit two's complement
        Buffer.BlockCopy(byte_array, position, data_Int32, 0, 4)
        position += 4
        If ByteOrder = eByteOrder.BigEndian Then
            data_Int32(0) = CInt((data_Int32(0) And &HFFL) << 24 Or (data_Int32(0) And &HFF00L) << 8 Or (data_Int32(0) And &HFF0000L) >> 8 Or (data_Int32(0) And &HFF000000L) >> 24)
        End If
        Return data_Int32(0)
    End Function
    Private Function GetStringFromByteArray(ByVal array() As Byte, ByRef position As Integer, ByVal length As Integer) As String
        Dim s As String = Encoding.UTF8.GetString(array, position, length)
        position += length
        Return s
    End Function
#End Region

#Region "ASCII GRID"
    Private Sub OpenAsciiGrid(ByVal strFileName As String, ByVal file_length As Long)
        Dim r As StreamReader = New StreamReader(strFileName)
        If r Is Nothing Then Exit Sub

        'STAGE A1 - read points and size of the problem
        Dim nCurrentRow As Integer = 0
        Dim p As Integer = 0
        Dim strLine As String = Nothing
        Dim singleValue() As String = Nothing

        unEdService.ProgressValue(p)
        strLine = r.ReadLine()

        Do Until strLine Is Nothing
            If strLine.Length > 0 Then
                singleValue = strLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)

                Select Case singleValue(0).ToLower
                    Case "ncols" : ImageWidth = Integer.Parse(singleValue(1))
                    Case "nrows" : ImageLength = Integer.Parse(singleValue(1))
                    Case "xllcorner" : ModelTiepoint(1).X = Double.Parse(StringToNumber(singleValue(1)))
                    Case "yllcorner" : ModelTiepoint(1).Y = Double.Parse(StringToNumber(singleValue(1)))
                    Case "cellsize" : ModelPixelScale.X = Double.Parse(StringToNumber(singleValue(1))) : ModelPixelScale.Y = ModelPixelScale.X
                    Case "dx" : ModelPixelScale.X = Double.Parse(StringToNumber(singleValue(1)))
                    Case "dy" : ModelPixelScale.Y = Double.Parse(StringToNumber(singleValue(1)))
                    Case "nodata_value" : NO_VALUE = Integer.Parse(StringToNumber(singleValue(1)))
                    Case Else
                        If singleValue.Length = ImageWidth AndAlso ImageWidth > 0 AndAlso ImageLength > 0 AndAlso CLng(ImageLength) * ImageWidth <= file_length Then
                            If pt_array Is Nothing Then ReDim pt_array(ImageLength - 1, ImageWidth - 1) : nCurrentRow = 0
                            If nCurrentRow < pt_array.GetLength(0) AndAlso pt_array.GetLength(1) = ImageWidth Then
                                If CInt(100 * nCurrentRow / ImageLength) <> p Then
                                    p = CInt(100 * nCurrentRow / ImageLength)
                                    unEdService.ProgressValue(p)
                                End If

                                For j As Integer = 0 To ImageWidth - 1
                                    Dim pt As New unEdPoint
                                    pt.X = ModelTiepoint(1).X + j * ModelPixelScale.X
                                    pt.Y = ModelTiepoint(1).Y + (ImageLength - nCurrentRow) * ModelPixelScale.Y
                                    pt.Z = Double.Parse(StringToNumber(singleValue(j)))
                                    pt_array(nCurrentRow, j) = pt
                                Next
                                nCurrentRow += 1
                            End If
                        End If
                End Select
            End If
            strLine = r.ReadLine()
        Loop

        r.Close()
        r.Dispose()
    End Sub
#End Region

End Module
