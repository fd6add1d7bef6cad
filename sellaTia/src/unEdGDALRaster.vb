' Loads a raster file through GDAL, georeferences it, turns it into a System.Drawing bitmap and
' paints it onto a canvas. LoadRasterFile resolves the path and opens the dataset.
' SaveBitmapBuffered then picks an RGB, palette or gray route from the band colour interpretation.
' Corners come from the GDAL geotransform, or from a world file or .tab file when the dataset
' gives all-zero corners. Gray data keeps its pixel values in an integer or float array, stored at
' index x + y * width. UpdateBitmapColorByData recolours the bitmap from those values and runs
' again whenever a ramp colour or the palette changes. Redraw maps the world corners to the screen
' and draws either the whole image or one rectangle per data pixel.
Imports System.Text.RegularExpressions
Imports sellaTia.TypeLib

Friend Class unEdGDALRaster

#Region "Variables"
    Private mName As String = ""
    ''' <summary>
    ''' Holds an absolute path or a project-relative path starting with a backslash; LoadRasterFile
    ''' rewrites it to the relative form when the file lies under the project directory.
    ''' </summary>
    Private mDataSourceFileName As String = ""

    ''' <summary>
    ''' Created by one of the SaveBitmap routines; it stays Nothing when no route applies, and
    ''' Redraw then draws nothing.
    ''' </summary>
    Private bmpBitmap As System.Drawing.Bitmap = Nothing
    ''' <summary>
    ''' Raster size in pixels from the GDAL dataset; the read routines only build the bitmap when
    ''' the chosen band has exactly this size.
    ''' </summary>
    Private mWidth As Integer = 0
    Private mHeight As Integer = 0
    ''' <summary>
    ''' World coordinates of the outer corners, not of pixel centres; Redraw builds the drawn extent
    ''' and its screen size from these two points.
    ''' </summary>
    Private mUpperLeft As unEdPoint = New unEdPoint
    Private mLowerRight As unEdPoint = New unEdPoint
    ''' <summary>
    ''' World units per pixel; Y keeps the sign of the source, so it is negative when rows run
    ''' downward in world Y.
    ''' </summary>
    Private mPixelSize As PointF = New PointF(0, 0)

    ''' <summary>
    ''' Band offset and scale as read from GDAL in SaveBitmapGrayBuffered.
    ''' </summary>
    Private mOffset As Single = 0
    Private mScale As Single = 1
    ''' <summary>
    ''' Stays Single.MaxValue until a gray band supplies its nodata value; pixels equal to it are
    ''' painted white and skipped by Redraw.
    ''' </summary>
    Private mNoDataValue As Single = Single.MaxValue
    ''' <summary>
    ''' Band statistics; ConvertValueToCorrectColor maps this range onto the colour ramp.
    ''' </summary>
    Private mMinValue As Single = Single.MinValue
    Private mMaxValue As Single = Single.MaxValue
    ''' <summary>
    ''' Per-pixel values at index x + y * width; only the array matching mDataType is filled.
    ''' </summary>
    Private mFloatDataArray() As Single = Nothing
    Private mIntegerDataArray() As Integer = Nothing

    'Bitmap, or IntegerData / FloatData when the values are kept in the data arrays (set from band.DataType)
    Private mDataType As unEdDeclare.enumRasterType = unEdDeclare.enumRasterType.Bitmap

    ''' <summary>
    ''' Palette that colours data values by index; it comes from the file, a .clr side file, or is
    ''' built automatically for few distinct values.
    ''' </summary>
    Private mColorTable As OSGeo.GDAL.ColorTable = Nothing
    ''' <summary>
    ''' End colours of the linear ramp: light gray for the minimum, black for the maximum.
    ''' </summary>
    Private mMinValueColor As Color = Color.FromArgb(250, 250, 250)
    Private mMaxValueColor As Color = Color.FromArgb(0, 0, 0)

#End Region

#Region "PublicProperties"

    Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Property DataSourceFileName As String
        Get
            Return mDataSourceFileName
        End Get
        Set(value As String)
            mDataSourceFileName = value
            ' The file name becomes the display name only when no name is set yet and the file
            ' exists; an existing name is never overwritten.
            If mName.Length < 1 AndAlso My.Computer.FileSystem.FileExists(mDataSourceFileName) = True Then
                Dim finfo As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(mDataSourceFileName)
                mName = finfo.Name
            End If
        End Set
    End Property

    Property UpperLeftCorner() As unEdPoint
        Get
            Return mUpperLeft
        End Get
        Set(ByVal Value As unEdPoint)
            mUpperLeft = Value
        End Set
    End Property

    Property LowerRightCorner() As unEdPoint
        Get
            Return mLowerRight
        End Get
        Set(ByVal Value As unEdPoint)
            mLowerRight = Value
        End Set
    End Property

    ReadOnly Property BitmapWidth() As Integer
        Get
            Return mWidth
        End Get
    End Property

    ReadOnly Property BitmapHeight() As Integer
        Get
            Return mHeight
        End Get
    End Property

    ReadOnly Property BitmapPixelSize As PointF
        Get
            Return mPixelSize
        End Get
    End Property

    Public Property RasterDataType As unEdDeclare.enumRasterType
        Get
            Return mDataType
        End Get
        Set(ByVal value As unEdDeclare.enumRasterType)
            ' The requested type falls back to one backed by a filled array. Asking for
            ' IntegerData when only float values exist gives FloatData, and with neither array it
            ' gives Bitmap; FloatData is handled the same way, mirrored.
            If value = unEdDeclare.enumRasterType.Bitmap Then
                mDataType = value
            ElseIf value = unEdDeclare.enumRasterType.IntegerData Then
                If Not (mIntegerDataArray Is Nothing) Then
                    mDataType = value
                Else
                    If Not (mFloatDataArray Is Nothing) Then
                        mDataType = unEdDeclare.enumRasterType.FloatData
                    Else
                        mDataType = unEdDeclare.enumRasterType.Bitmap
                    End If
                End If
            Else
                If Not (mFloatDataArray Is Nothing) Then
                    mDataType = value
                Else
                    If Not (mIntegerDataArray Is Nothing) Then
                        mDataType = unEdDeclare.enumRasterType.IntegerData
                    Else
                        mDataType = unEdDeclare.enumRasterType.Bitmap
                    End If
                End If
            End If
        End Set
    End Property

    ReadOnly Property DataNoValue As Single
        Get
            Return mNoDataValue
        End Get
    End Property

    ReadOnly Property DataMinValue As Single
        Get
            Return mMinValue
        End Get
    End Property

    ReadOnly Property DataMaxValue As Single
        Get
            Return mMaxValue
        End Get
    End Property

    Property MinValueColor As Color
        Get
            Return mMinValueColor
        End Get
        Set(value As Color)
            mMinValueColor = value
            ' Changing a ramp end colour recolours every data pixel at once; Bitmap rasters are
            ' left as they are.
            UpdateBitmapColorByData()
        End Set
    End Property

    Property MaxValueColor As Color
        Get
            Return mMaxValueColor
        End Get
        Set(value As Color)
            mMaxValueColor = value
            UpdateBitmapColorByData()
        End Set
    End Property

    Property RasterColorTable As OSGeo.GDAL.ColorTable
        Get
            Return mColorTable
        End Get
        Set(value As OSGeo.GDAL.ColorTable)
            mColorTable = value
            ' Setting a palette switches the colouring from the ramp to palette lookup, and the
            ' recolour runs right here.
            UpdateBitmapColorByData()
        End Set
    End Property

    ReadOnly Property DistinctValues As Integer()
        Get
            ' Only integer rasters with a palette report values. The nodata value, converted with
            ' CInt, is removed and the rest is sorted ascending; for example, data {3,1,3,-9999}
            ' with nodata -9999 gives {1,3}.
            If Not (mColorTable Is Nothing) AndAlso mDataType = unEdDeclare.enumRasterType.IntegerData Then
                Dim list_distinct_values As List(Of Integer) = mIntegerDataArray.Distinct.ToList
                If list_distinct_values.Contains(CInt(mNoDataValue)) Then
                    list_distinct_values.Remove(CInt(mNoDataValue))
                End If
                list_distinct_values.Sort()
                Return list_distinct_values.ToArray
            Else
                Return Nothing
            End If
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Opens the file read-only with GDAL, builds the bitmap and then sets the corners; errors are
    ''' reported through GlobalWriteError and are not thrown.
    ''' </summary>
    Friend Sub LoadRasterFile()
        Try
            Dim project_directory As String = unEdMain.GetProjectDirectory()
            Dim flag_to_read As Boolean = False
            Dim act_filename As String = mDataSourceFileName
            If act_filename.Length() > 0 Then
                ' A leading backslash marks a project-relative path: \maps\a.tif becomes
                ' maps\a.tif, joined onto the project directory.
                If String.Equals(act_filename.Substring(0, 1), "\") Then
                    act_filename = act_filename.Substring(1, act_filename.Length() - 1)
                    act_filename = My.Computer.FileSystem.CombinePath(project_directory, act_filename)
                End If
                flag_to_read = My.Computer.FileSystem.FileExists(act_filename)
            End If

            If flag_to_read Then
                ' Strips the project directory prefix so the stored name stays relative; the file
                ' itself is opened with the full path.
                If act_filename.Contains(project_directory) Then
                    mDataSourceFileName = act_filename.Substring(project_directory.Length(), act_filename.Length - project_directory.Length())
                End If

                ' Nothing is loaded when GDAL is not usable, and no message is written in that
                ' case.
                If unEdDeclare.bGDALUsable Then
                    Dim ds As OSGeo.GDAL.Dataset = OSGeo.GDAL.Gdal.Open(act_filename, OSGeo.GDAL.Access.GA_ReadOnly)
                    If Not ds Is Nothing Then
                        mWidth = ds.RasterXSize
                        mHeight = ds.RasterYSize
                        ' -1 selects the full-resolution band; the SaveBitmap routines only switch
                        ' to an overview for a non-negative index below the band's overview count.
                        Dim iOverview As Integer = -1
                        If Not ds.GetDriver Is Nothing Then
                            SaveBitmapBuffered(ds, act_filename, iOverview)
                            GDALGetHeaderCoordinates(ds)
                            ' Four zero corner values are taken to mean the dataset carries no
                            ' georeference, so side files are tried.
                            If mUpperLeft.X = 0 AndAlso mUpperLeft.Y = 0 AndAlso mLowerRight.X = 0 AndAlso mLowerRight.Y = 0 Then
                                LoadHeaderCoordinates(act_filename)
                            End If
                        End If
                    End If
                End If
            Else
                ' Reached for an empty file name as well as for a missing file.
                unEdMain.GlobalWriteError("unEdGDALRaster:LoadRasterFile", Nothing,
                                          unEdLanguage.UpdateLanguageOfItem("message.pvw32dll_err_file_not_found") & " " & mDataSourceFileName,
                                          "unEd")
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdGDALRaster:LoadRasterFile", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Evaluates the affine geotransform X = GT0 + GT1*col + GT2*row, Y = GT3 + GT4*col + GT5*row
    ''' at pixel (0,0) and at (width,height), which gives the outer corners. For example, GT = (100,
    ''' 2, 0, 200, 0, -2) on a 10x5 raster gives upper-left (100,200) and lower-right (120,190).
    ''' </summary>
    Private Sub GDALGetHeaderCoordinates(ByVal ds As OSGeo.GDAL.Dataset)
        Dim padfTransform(6) As Double
        ds.GetGeoTransform(padfTransform)

        ' Pixel size uses only the diagonal terms; the rotation terms 2 and 4 shift the corners
        ' but do not change mPixelSize.
        mPixelSize.X = Convert.ToSingle(padfTransform(1))
        mPixelSize.Y = Convert.ToSingle(padfTransform(5))
        Dim dpx As Double = 0
        Dim dpy As Double = 0
        mUpperLeft.X = padfTransform(0) + padfTransform(1) * dpx + padfTransform(2) * dpy
        mUpperLeft.Y = padfTransform(3) + padfTransform(4) * dpx + padfTransform(5) * dpy

        dpx = ds.RasterXSize
        dpy = ds.RasterYSize
        mLowerRight.X = padfTransform(0) + padfTransform(1) * dpx + padfTransform(2) * dpy
        mLowerRight.Y = padfTransform(3) + padfTransform(4) * dpx + padfTransform(5) * dpy
    End Sub

    ''' <summary>
    ''' Tries a world file, then a .tab file, then a plain default. The world file name keeps the
    ''' first and last letter of the extension and appends w, so map.tif gives map.tfw and map.jpg
    ''' gives map.jgw. The .tab name replaces the last three characters, so map.tif gives map.tab.
    ''' </summary>
    Private Sub LoadHeaderCoordinates(ByVal strFileName As String)
        Try
            Dim TFWFileName As String = strFileName.Substring(0, strFileName.Length - 2) & strFileName.Substring(strFileName.Length - 1, 1) & "w"
            If Not LoadHeaderFileTFW(TFWFileName) Then
                Dim TABFileName As String = strFileName.Substring(0, strFileName.Length - 3) & "tab"
                If Not LoadHeaderFileTAB(TABFileName) Then
                    '*** If nothing valid found > load default
                    mUpperLeft.X = 0
                    mUpperLeft.Y = 0
                    mLowerRight.X = mUpperLeft.X + mWidth
                    mLowerRight.Y = mUpperLeft.Y - mHeight
                    mPixelSize.X = 1
                    mPixelSize.Y = -1
                End If
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdGDALRaster:LoadHearedCoordinates", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when at least six lines parse. A parse failure is logged and returns
    ''' False, but fields assigned before the failure keep their new values.
    ''' </summary>
    Private Function LoadHeaderFileTFW(ByVal strFileName As String) As Boolean
        LoadHeaderFileTFW = False
        Try
            If My.Computer.FileSystem.FileExists(strFileName) Then
                Dim sr As New IO.StreamReader(strFileName, True)
                Dim strContent As String = sr.ReadToEnd()
                sr.Close()
                sr.Dispose()

                Dim strAr() As String = Nothing
                ' Tries the platform newline first, then CRLF, then a bare LF, so files with
                ' either line-ending style give one entry per line.
                If strContent.Contains(Environment.NewLine) Then
                    strAr = Regex.Split(strContent, Environment.NewLine)
                Else
                    If strContent.Contains(vbCrLf) Then
                        strAr = Regex.Split(strContent, vbCrLf)
                    Else
                        strAr = Regex.Split(strContent, vbLf)
                    End If
                End If
                ' More than five entries means the six required lines are present; any further
                ' lines are ignored.
                If strAr.Length > 5 Then
                    Dim separator As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
                    ' The six lines are, in order: pixel width, two rotation terms, pixel height,
                    ' then x and y of the upper-left pixel centre. The "." is swapped for the current
                    ' culture's decimal separator before parsing.
                    mPixelSize.X = Convert.ToSingle(strAr(0).Trim.Replace(".", separator)) 'Width: unit coordinates
                    Dim rb As Double = CType(strAr(1).Trim.Replace(".", separator), Double) 'rotation about the y axis
                    Dim ra As Double = CType(strAr(2).Trim.Replace(".", separator), Double) 'rotation about the x axis
                    mPixelSize.Y = Convert.ToSingle(strAr(3).Trim.Replace(".", separator)) 'Height: unit coordinates
                    Dim xMiddle As Double = CType(strAr(4).Trim.Replace(".", separator), Double) 'x coordinate of the middle of the upper left pixel
                    Dim yMiddle As Double = CType(strAr(5).Trim.Replace(".", separator), Double) 'y coordinate of the middle of the upper left pixel
                    ' Moves from the centre of the first pixel to its outer corner by half a
                    ' pixel; with a negative pixel height this moves Y up. For example, size
                    ' (2,-2), centre (101,199) and 10x5 pixels give upper-left (100,200) and
                    ' lower-right (120,190).
                    mUpperLeft.X = xMiddle - mPixelSize.X / 2
                    mUpperLeft.Y = yMiddle - mPixelSize.Y / 2
                    mLowerRight.X = mUpperLeft.X + mPixelSize.X * mWidth
                    mLowerRight.Y = mUpperLeft.Y + mPixelSize.Y * mHeight
                    LoadHeaderFileTFW = True
                End If
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdGDALRaster:LoadHeaderFileTFW", ex, "", "unEd")
        End Try
    End Function

    ''' <summary>
    ''' Reads control points written as (x,y) (px,py), a world position followed by a pixel
    ''' position, from lines that start with "(". Pixel size and corners are derived from these
    ''' points. The file needs more than six lines and at least two points, otherwise the function
    ''' returns False.
    ''' </summary>
    Private Function LoadHeaderFileTAB(ByVal strFileName As String) As Boolean
        LoadHeaderFileTAB = False
        Try
            If My.Computer.FileSystem.FileExists(strFileName) Then
                Dim sr As New IO.StreamReader(strFileName, True)
                Dim strContent As String = sr.ReadToEnd()
                sr.Close()
                sr.Dispose()
                ' Splits on the platform newline only, unlike the world file reader.
                Dim strAr() As String = Regex.Split(strContent, Environment.NewLine)
                If strAr.Length > 6 Then
                    Dim separator As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
                    Dim cRasterPoints() As unEdPoint = {}
                    Dim cPixelPosition() As Point = {}
                    For iAr As Integer = 0 To strAr.Length - 1
                        Dim sZeile As String = strAr(iAr).Trim
                        If sZeile.Length > 0 AndAlso _
                           String.Equals(sZeile.Substring(0, 1), "(") Then
                            ' Finds the comma and closing bracket of the world pair, then the
                            ' opening bracket, comma and closing bracket of the pixel pair. A line
                            ' missing any of them throws, and the handler below logs the error and
                            ' returns False.
                            Dim index_1 As Integer = sZeile.IndexOf(",", 1)
                            Dim index_2 As Integer = sZeile.IndexOf(")", index_1 + 1)
                            Dim index_3 As Integer = sZeile.IndexOf("(", index_2 + 1)
                            Dim index_4 As Integer = sZeile.IndexOf(",", index_3 + 1)
                            Dim index_5 As Integer = sZeile.IndexOf(")", index_4 + 1)
                            ' Both arrays grow by one slot per point, so their indices stay
                            ' paired.
                            If cRasterPoints.Length > 0 Then
                                ReDim Preserve cRasterPoints(cRasterPoints.Length)
                                ReDim Preserve cPixelPosition(cPixelPosition.Length)
                            Else
                                ReDim cRasterPoints(0)
                                ReDim cPixelPosition(0)
                            End If
                            Dim index As Integer = cRasterPoints.Length - 1
                            cRasterPoints(index).X = CType(sZeile.Substring(1, index_1 - 1).Trim.Replace(".", separator), Double)
                            cRasterPoints(index).Y = CType(sZeile.Substring(index_1 + 1, index_2 - index_1 - 1).Replace(".", separator), Double)
                            cPixelPosition(index).X = CType(sZeile.Substring(index_3 + 1, index_4 - index_3 - 1).Trim, Integer)
                            cPixelPosition(index).Y = CType(sZeile.Substring(index_4 + 1, index_5 - index_4 - 1).Trim, Integer)
                        End If
                    Next
                    If cRasterPoints.Length > 1 Then
                        Dim delt_x As Double = 0
                        Dim delt_y As Double = 0
                        Dim count_x As Integer = 0
                        Dim count_y As Integer = 0
                        ' Each later point gives a slope against point 0 on each axis. Pairs with
                        ' the same pixel position on that axis are skipped to avoid dividing by
                        ' zero, and the remaining slopes are averaged.
                        For index As Integer = 1 To cRasterPoints.Length - 1
                            If (cPixelPosition(index).X - cPixelPosition(0).X) <> 0 Then
                                count_x = count_x + 1
                                Dim delta_x As Double = (cRasterPoints(index).X - cRasterPoints(0).X) / _
                                                        (cPixelPosition(index).X - cPixelPosition(0).X)
                                delt_x = delt_x + delta_x
                            End If
                            If (cPixelPosition(index).Y - cPixelPosition(0).Y) <> 0 Then
                                count_y = count_y + 1
                                Dim delta_y As Double = (cRasterPoints(index).Y - cRasterPoints(0).Y) / _
                                                        (cPixelPosition(index).Y - cPixelPosition(0).Y)
                                delt_y = delt_y + delta_y
                            End If
                        Next
                        ' An axis with no usable pair keeps a pixel size of 0.
                        If count_x > 0 Then delt_x = delt_x / count_x
                        If count_y > 0 Then delt_y = delt_y / count_y

                        mPixelSize.X = Convert.ToSingle(delt_x)
                        mPixelSize.Y = Convert.ToSingle(delt_y)
                        ' Example: points (1000,5000)@(0,0), (1200,5000)@(100,0) and
                        ' (1000,4900)@(0,50) give slopes 2 in X and -2 in Y. That yields
                        ' upper-left (1000,5000) and, for a 100x50 raster, lower-right
                        ' (1200,4900).
                        mUpperLeft.X = cRasterPoints(0).X - mPixelSize.X * cPixelPosition(0).X
                        mUpperLeft.Y = cRasterPoints(0).Y - mPixelSize.Y * cPixelPosition(0).Y

                        mLowerRight.X = mUpperLeft.X + mPixelSize.X * mWidth
                        mLowerRight.Y = mUpperLeft.Y + mPixelSize.Y * mHeight
                        LoadHeaderFileTAB = True
                    End If
                End If
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdGDALRaster:LoadHeaderFileTAB", ex, "", "unEd")
        End Try
    End Function

    ''' <summary>
    ''' Picks the reading route from band 1. Palette index goes to the palette route; gray or
    ''' undefined, or any dataset with fewer than three bands, goes to the gray route. A red band 1
    ''' needs band 2 to be green and band 3 blue for the RGB route. Any other layout leaves no
    ''' bitmap.
    ''' </summary>
    Private Sub SaveBitmapBuffered(ByVal ds As OSGeo.GDAL.Dataset, ByVal filename As String, ByRef iOverview As Integer)
        Dim band As OSGeo.GDAL.Band = ds.GetRasterBand(1)
        If band.GetRasterColorInterpretation = OSGeo.GDAL.ColorInterp.GCI_PaletteIndex Then
            SaveBitmapPaletteBuffered(ds, filename, iOverview)
        ElseIf (band.GetRasterColorInterpretation = OSGeo.GDAL.ColorInterp.GCI_GrayIndex) OrElse _
                (band.GetRasterColorInterpretation = OSGeo.GDAL.ColorInterp.GCI_Undefined) Then
            SaveBitmapGrayBuffered(ds, filename, iOverview)
        ElseIf ds.RasterCount < 3 Then
            SaveBitmapGrayBuffered(ds, filename, iOverview)
        ElseIf band.GetRasterColorInterpretation = OSGeo.GDAL.ColorInterp.GCI_RedBand Then
            If iOverview >= 0 AndAlso band.GetOverviewCount > iOverview Then
                band = band.GetOverview(iOverview)
            End If
            ' Band 2 must be interpreted as green and band 3 as blue; imgG and imgB are filled
            ' from them in that order.
            Dim bandBlue As OSGeo.GDAL.Band = ds.GetRasterBand(2)
            If bandBlue.GetRasterColorInterpretation = OSGeo.GDAL.ColorInterp.GCI_GreenBand Then
                If iOverview >= 0 AndAlso bandBlue.GetOverviewCount > iOverview Then
                    bandBlue = bandBlue.GetOverview(iOverview)
                End If
                Dim bandGreen As OSGeo.GDAL.Band = ds.GetRasterBand(3)
                If bandGreen.GetRasterColorInterpretation = OSGeo.GDAL.ColorInterp.GCI_BlueBand Then
                    If iOverview >= 0 AndAlso bandGreen.GetOverviewCount > iOverview Then
                        bandGreen = bandGreen.GetOverview(iOverview)
                    End If
                    ' The image is only built when the band, possibly an overview, matches the
                    ' dataset size.
                    If mWidth = band.XSize AndAlso _
                        mHeight = band.YSize Then
                        mDataType = unEdDeclare.enumRasterType.Bitmap
                        ' Format32bppRgb has no alpha channel, so RGB images are drawn opaque.
                        bmpBitmap = New Bitmap(mWidth, mHeight, Drawing.Imaging.PixelFormat.Format32bppRgb)
                        Dim imgR((mWidth * mHeight)) As Byte
                        Dim imgG((mWidth * mHeight)) As Byte
                        Dim imgB((mWidth * mHeight)) As Byte
                        ' Each band is read as bytes into its own plane. Pixel (x,y) sits at index
                        ' x + y * width, so on a 4-wide raster x=1, y=2 is index 9; row walks x
                        ' and col walks y.
                        band.ReadRaster(0, 0, mWidth, mHeight, imgR, mWidth, mHeight, 0, 0)
                        bandBlue.ReadRaster(0, 0, mWidth, mHeight, imgG, mWidth, mHeight, 0, 0)
                        bandGreen.ReadRaster(0, 0, mWidth, mHeight, imgB, mWidth, mHeight, 0, 0)
                        For row As Integer = 0 To mWidth - 1
                            For col As Integer = 0 To mHeight - 1
                                Dim act_color As Color = Color.FromArgb( _
                                                Convert.ToInt32(imgR(row + col * mWidth)), _
                                                Convert.ToInt32(imgG(row + col * mWidth)), _
                                                Convert.ToInt32(imgB(row + col * mWidth)))
                                bmpBitmap.SetPixel(row, col, act_color)
                            Next
                        Next
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Colours an 8-bit palette band through its colour table. Only RGB palettes are drawn; any
    ''' other palette leaves no bitmap, though mColorTable still keeps the table.
    ''' </summary>
    Private Sub SaveBitmapPaletteBuffered(ByVal ds As OSGeo.GDAL.Dataset, ByVal filename As String, ByRef iOverview As Integer)
        Dim band As OSGeo.GDAL.Band = ds.GetRasterBand(1)
        If iOverview >= 0 AndAlso band.GetOverviewCount > iOverview Then
            band = band.GetOverview(iOverview)
        End If
        mColorTable = band.GetRasterColorTable
        If Not (mColorTable Is Nothing) AndAlso _
            mColorTable.GetPaletteInterpretation = OSGeo.GDAL.PaletteInterp.GPI_RGB Then
            If mWidth = band.XSize AndAlso _
                mHeight = band.YSize Then
                mDataType = unEdDeclare.enumRasterType.Bitmap
                bmpBitmap = New Bitmap(mWidth, mHeight, Drawing.Imaging.PixelFormat.Format32bppRgb)
                Dim imgByteArray((mWidth * mHeight)) As Byte
                band.ReadRaster(0, 0, mWidth, mHeight, imgByteArray, mWidth, mHeight, 0, 0)
                For row As Integer = 0 To mWidth - 1
                    For col As Integer = 0 To mHeight - 1
                        ' The byte value is the palette index; for an RGB palette c1, c2 and c3
                        ' are red, green and blue.
                        Dim cEntry As OSGeo.GDAL.ColorEntry = mColorTable.GetColorEntry(imgByteArray(row + col * mWidth))
                        Dim act_color As Color = Color.FromArgb(Convert.ToInt32(cEntry.c1), _
                                                                Convert.ToInt32(cEntry.c2), _
                                                                Convert.ToInt32(cEntry.c3))
                        bmpBitmap.SetPixel(row, col, act_color)
                    Next
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the offset, scale, nodata value and exact statistics of band 1, keeps the pixel values
    ''' in an integer or float array according to the GDAL data type, and colours the bitmap from
    ''' those values.
    ''' </summary>
    Private Sub SaveBitmapGrayBuffered(ByVal ds As OSGeo.GDAL.Dataset, ByVal filename As String, ByRef iOverview As Integer)
        Dim band As OSGeo.GDAL.Band = ds.GetRasterBand(1)
        If iOverview >= 0 AndAlso band.GetOverviewCount > iOverview Then
            band = band.GetOverview(iOverview)
        End If
        Dim newDouble As Double = -1
        Dim newInt32 As Integer = -1
        band.GetOffset(newDouble, newInt32)
        mOffset = Convert.ToSingle(newDouble)
        band.GetScale(newDouble, newInt32)
        mScale = Convert.ToSingle(newDouble)
        band.GetNoDataValue(newDouble, newInt32)
        mNoDataValue = Convert.ToSingle(newDouble)
        Dim minValue As Double = -1
        Dim maxValue As Double = -1
        Dim meanValue As Double = -1
        Dim stddevValue As Double = -1
        ' approx_ok = 0 and force = 1 ask GDAL for exact statistics, computing them when the file
        ' holds none; the min and max set the colour ramp range.
        band.GetStatistics(0, 1, minValue, maxValue, meanValue, stddevValue)
        mMinValue = Convert.ToSingle(minValue)
        mMaxValue = Convert.ToSingle(maxValue)
        If mWidth = band.XSize AndAlso _
            mHeight = band.YSize Then
            ' A side file named by appending .clr to the full name, such as map.tif.clr, supplies
            ' a palette. It is loaded before the automatic palette check, so a .clr table takes
            ' precedence.
            filename = filename & ".clr"
            If IO.File.Exists(filename) Then LoadColorTableFromFile(filename)
            mDataType = unEdDeclare.enumRasterType.IntegerData
            ' Integer types, including complex integer and 64-bit types, use the integer array,
            ' and float types use the float array; a type not listed keeps IntegerData from the
            ' line above.
            Select Case band.DataType
                Case OSGeo.GDAL.DataType.GDT_Unknown, OSGeo.GDAL.DataType.GDT_Byte
                    mDataType = unEdDeclare.enumRasterType.IntegerData
                Case OSGeo.GDAL.DataType.GDT_UInt16, OSGeo.GDAL.DataType.GDT_Int16
                    mDataType = unEdDeclare.enumRasterType.IntegerData
                Case OSGeo.GDAL.DataType.GDT_UInt32, OSGeo.GDAL.DataType.GDT_Int32
                    mDataType = unEdDeclare.enumRasterType.IntegerData
                Case OSGeo.GDAL.DataType.GDT_Float32, OSGeo.GDAL.DataType.GDT_Float64
                    mDataType = unEdDeclare.enumRasterType.FloatData
                Case OSGeo.GDAL.DataType.GDT_CInt16, OSGeo.GDAL.DataType.GDT_CInt32 'complex integer
                    mDataType = unEdDeclare.enumRasterType.IntegerData
                Case OSGeo.GDAL.DataType.GDT_CFloat32, OSGeo.GDAL.DataType.GDT_CFloat64 'complex float
                    mDataType = unEdDeclare.enumRasterType.FloatData
                Case OSGeo.GDAL.DataType.GDT_UInt64, OSGeo.GDAL.DataType.GDT_Int64
                    mDataType = unEdDeclare.enumRasterType.IntegerData
            End Select
            bmpBitmap = New Bitmap(mWidth, mHeight, Drawing.Imaging.PixelFormat.Format32bppRgb)
            If mDataType = unEdDeclare.enumRasterType.IntegerData Then
                ReDim mIntegerDataArray(mWidth * mHeight)
                band.ReadRaster(0, 0, mWidth, mHeight, mIntegerDataArray, mWidth, mHeight, 0, 0)
                ' With no palette and fewer than 30 distinct values (nodata counted), a palette is
                ' built so that each value keeps a fixed ramp colour, indexed by the value itself.
                ' For example, values {1,2,5} get the ramp colours at 1, 2 and 5.
                If mColorTable Is Nothing Then
                    Dim all_distinct_values As IEnumerable(Of Integer) = mIntegerDataArray.Distinct
                    If all_distinct_values.Count < 30 Then
                        Dim list_distinct_values As List(Of Integer) = all_distinct_values.ToList
                        If list_distinct_values.Contains(CInt(mNoDataValue)) Then
                            list_distinct_values.Remove(CInt(mNoDataValue))
                        End If
                        list_distinct_values.Sort()
                        Dim act_color As Color = Nothing
                        For iIndex As Integer = 0 To list_distinct_values.Count - 1
                            act_color = ConvertValueToCorrectColor(list_distinct_values(iIndex))
                            Dim entry As New OSGeo.GDAL.ColorEntry
                            entry.c1 = Convert.ToUInt16(act_color.R)
                            entry.c2 = Convert.ToUInt16(act_color.G)
                            entry.c3 = Convert.ToUInt16(act_color.B)
                            If mColorTable Is Nothing Then
                                mColorTable = New OSGeo.GDAL.ColorTable(OSGeo.GDAL.PaletteInterp.GPI_RGB)
                            End If
                            mColorTable.SetColorEntry(list_distinct_values(iIndex), entry)
                        Next
                    End If
                End If
            Else
                ReDim mFloatDataArray(mWidth * mHeight)
                band.ReadRaster(0, 0, mWidth, mHeight, mFloatDataArray, mWidth, mHeight, 0, 0)
            End If
            ' Fills the bitmap from the values just read.
            UpdateBitmapColorByData()
        End If
    End Sub

    ''' <summary>
    ''' This recolours every bitmap pixel from the value array matching mDataType. Nodata pixels
    ''' become white. With a palette, the value is the palette index; otherwise the min–max ramp
    ''' colours it. The colour setters and the palette setter call this again. An image
    ''' (Bitmap) keeps no values and keeps its own colours.
    ''' </summary>
    Private Sub UpdateBitmapColorByData()
        If mDataType = unEdDeclare.enumRasterType.Bitmap Then Exit Sub
        Dim act_color As Color = Nothing
        Dim entry As OSGeo.GDAL.ColorEntry = Nothing
        Dim data_value As Single = 0
        For row As Integer = 0 To mWidth - 1
            For col As Integer = 0 To mHeight - 1
                If mDataType = unEdDeclare.enumRasterType.IntegerData Then
                    data_value = CType(mIntegerDataArray((row) + (col) * mWidth), Single)
                Else
                    data_value = CType(mFloatDataArray((row) + (col) * mWidth), Single)
                End If
                ' Nodata is matched by exact Single equality after the stored value is converted.
                If data_value <> mNoDataValue Then
                    If Not (mColorTable Is Nothing) Then
                        ' Convert.ToInt32 rounds to nearest with halves to even, so a float 2.5
                        ' looks up palette entry 2 and 3.5 looks up entry 4.
                        entry = mColorTable.GetColorEntry(Convert.ToInt32(data_value))
                        act_color = Color.FromArgb(Convert.ToInt32(entry.c1), _
                                                   Convert.ToInt32(entry.c2), _
                                                   Convert.ToInt32(entry.c3))
                    Else
                        act_color = ConvertValueToCorrectColor(data_value)
                    End If
                Else
                    act_color = Color.FromArgb(255, Color.White)
                End If
                bmpBitmap.SetPixel(row, col, act_color)
            Next
        Next
        ' Every pixel that came out pure white becomes transparent, whether it is nodata or a
        ' white palette or ramp colour.
        bmpBitmap.MakeTransparent(Color.FromArgb(255, Color.White))
    End Sub

    ''' <summary>
    ''' Passes (min, min colour, max, max colour, value) to unEdMath.LinearInterpolation for each
    ''' channel and rounds each result with CInt.
    ''' </summary>
    Private Function ConvertValueToCorrectColor(ByVal fValue As Single) As Color
        ' Both bounds are inclusive. A value outside them gets white. UpdateBitmapColorByData
        ' then makes white transparent.
        If mMinValue <= fValue AndAlso fValue <= mMaxValue Then
            Dim r As Double = unEdMath.LinearInterpolation(mMinValue, mMinValueColor.R, mMaxValue, mMaxValueColor.R, _
                                                           fValue)
            Dim g As Double = unEdMath.LinearInterpolation(mMinValue, mMinValueColor.G, mMaxValue, mMaxValueColor.G, _
                                                           fValue)
            Dim b As Double = unEdMath.LinearInterpolation(mMinValue, mMinValueColor.B, mMaxValue, mMaxValueColor.B, _
                                                           fValue)
            Return System.Drawing.Color.FromArgb(CInt(r), CInt(g), CInt(b))
        Else
            Return Color.FromArgb(255, 255, 255)
        End If

    End Function

    ''' <summary>
    ''' Dispatches on the upper-cased extension; only .clr is read, and any other extension does
    ''' nothing.
    ''' </summary>
    Private Sub LoadColorTableFromFile(ByVal filename As String)
        Dim mIO As New IO.FileInfo(filename)
        Select Case mIO.Extension.ToUpper
            Case ".CLR"
                LoadColorTableFromFile_CLR(filename)
        End Select
    End Sub

    ''' <summary>
    ''' Each line must hold exactly four fields separated by single spaces: index, red, green, blue,
    ''' so "5 255 0 0" maps value 5 to red. Lines with another field count, for example because of
    ''' double spaces, are skipped. A non-numeric field throws, and LoadRasterFile's handler logs
    ''' it.
    ''' </summary>
    Private Sub LoadColorTableFromFile_CLR(ByVal filename As String)
        Dim reader As New IO.StreamReader(filename)
        Dim arrContent() As String = Regex.Split(reader.ReadToEnd, Environment.NewLine)
        reader.Close()
        reader.Dispose()
        Dim arrRow() As String = Nothing
        Dim cItem As OSGeo.GDAL.ColorEntry = Nothing
        For i As Integer = 0 To arrContent.Length - 1
            arrRow = Regex.Split(arrContent(i), " ")
            If (Not arrRow Is Nothing) AndAlso (arrRow.Length = 4) Then
                cItem = New OSGeo.GDAL.ColorEntry
                cItem.c1 = Convert.ToUInt16(arrRow(1))
                cItem.c2 = Convert.ToUInt16(arrRow(2))
                cItem.c3 = Convert.ToUInt16(arrRow(3))
                ' Entries are added to an existing table rather than replacing it.
                If mColorTable Is Nothing Then
                    mColorTable = New OSGeo.GDAL.ColorTable(OSGeo.GDAL.PaletteInterp.GPI_RGB)
                End If
                mColorTable.SetColorEntry(Convert.ToInt32(arrRow(0)), cItem)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Draws the raster into drawRect for the current canvas view. canvasZoomRect is in hundredths
    ''' of world units, hence the divisions by 100. Nothing is drawn when the view does not
    ''' intersect the raster's extent.
    ''' </summary>
    Friend Sub Redraw(ByVal hDc As System.Drawing.Graphics, _
                      ByVal drawRect As Rectangle, _
                      ByVal canvasZoomRect As Rectangle, _
                      ByVal canvasMarginXY As Drawing.Point, _
                      ByVal canvasScaleRate As Double, _
                      ByVal transparent_color As Color, _
                      Optional ByVal PrinterPlotter As Boolean = False)
        Try
            If Not bmpBitmap Is Nothing Then
                Dim zoomExtends As New clsExtends(canvasZoomRect.Left / 100, canvasZoomRect.Bottom / 100, _
                                                  canvasZoomRect.Right / 100, canvasZoomRect.Top / 100)
                Dim areaExtends As New clsExtends(mUpperLeft.X, mLowerRight.Y, mLowerRight.X, mUpperLeft.Y)
                If zoomExtends.Intersects(areaExtends) Then
                    Dim xPos As Double = mUpperLeft.X
                    Dim yPos As Double = mUpperLeft.Y
                    Dim start_point As Drawing.Point = Nothing
                    unEdGraphicObject.RecalculateUnitsToPixels(xPos, yPos, _
                                                               start_point.X, start_point.Y, _
                                                               canvasZoomRect, canvasMarginXY, canvasScaleRate)
                    ' Screen size is 100 * scale * world extent, so scale 0.01 and a raster 200
                    ' units wide give 200 pixels; a zero result falls back to the drawRect size.
                    Dim Width As Integer = Convert.ToInt32(100 * Math.Abs(canvasScaleRate * (mLowerRight.X - mUpperLeft.X)))
                    Dim Height As Integer = Convert.ToInt32(100 * Math.Abs(canvasScaleRate * (mLowerRight.Y - mUpperLeft.Y)))
                    If Width = 0 Then Width = drawRect.Width
                    If Height = 0 Then Height = drawRect.Height

                    ' The clip is narrowed to drawRect while drawing and restored afterwards.
                    Dim old_clip_region As Region = hDc.Clip()
                    Dim clipRect As Rectangle = Rectangle.FromLTRB(drawRect.Left, drawRect.Top, _
                                                                   drawRect.Left + _
                                                                    drawRect.Width, drawRect.Top + drawRect.Height)
                    Dim clip_region As New Drawing.Region(clipRect)
                    hDc.Clip = clip_region

                    Dim default_rect As Rectangle = Rectangle.FromLTRB(start_point.X, start_point.Y, start_point.X + Width, start_point.Y + Height)

                    ' Image rasters are stretched into the computed rectangle in a single call.
                    If mDataType = unEdDeclare.enumRasterType.Bitmap Then
                        hDc.DrawImage(bmpBitmap, default_rect)
                    Else
                        ' Data rasters are drawn as one rectangle per pixel, using the colour the
                        ' bitmap holds for it. Nodata cells are skipped entirely, and recolouring
                        ' shows on the next redraw.
                        Dim pixel_default_rect_width As Single = Convert.ToSingle(100.0 * Math.Abs(canvasScaleRate * mPixelSize.X))
                        Dim pixel_default_rect_height As Single = Convert.ToSingle(100.0 * Math.Abs(canvasScaleRate * mPixelSize.Y))
                        Dim pixel_default_rect As RectangleF = RectangleF.FromLTRB(start_point.X, start_point.Y, _
                                                                                   start_point.X + pixel_default_rect_width, _
                                                                                   start_point.Y + pixel_default_rect_height)
                        Dim pixel_point As New Point(start_point)
                        Dim data_value As Single = 0
                        Dim pixel_color As New SolidBrush(Color.Black)
                        For row As Integer = 0 To mWidth - 1
                            ' Positions are computed as Single and stored in an integer Point, so
                            ' each cell starts on a whole screen pixel.
                            pixel_point.X = start_point.X + row * pixel_default_rect_width
                            For col As Integer = 0 To mHeight - 1
                                pixel_point.Y = start_point.Y + col * pixel_default_rect_height
                                pixel_default_rect.Location = pixel_point
                                If mDataType = unEdDeclare.enumRasterType.IntegerData Then
                                    data_value = CType(mIntegerDataArray((row) + (col) * mWidth), Single)
                                Else
                                    data_value = CType(mFloatDataArray((row) + (col) * mWidth), Single)
                                End If
                                If data_value <> mNoDataValue Then
                                    ' A transparent bitmap pixel, formerly white, gives an
                                    ' invisible fill.
                                    pixel_color.Color = bmpBitmap.GetPixel(row, col)
                                    hDc.FillRectangle(pixel_color, pixel_default_rect)
                                End If
                            Next
                        Next
                    End If

                    hDc.Clip = old_clip_region
                End If
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdGDALRaster:Redraw", ex, "", "unEd")
        End Try
    End Sub

End Class
