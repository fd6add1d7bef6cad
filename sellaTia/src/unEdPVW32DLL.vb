''' <summary>
''' Holds one raster image opened through the external imaging library, together with the map-unit
''' rectangle it covers. LoadRasterFile resolves the file path against the project directory, opens
''' and reads the image into the handle h_Img, and, when both corners are still all zero, places the
''' image from an embedded georeference header, then a world file, then a tab file, falling back to
''' pixel size. Redraw later uses that handle, the image info and the two corners to stretch the
''' image onto a device context, clipped to a rectangle. Redraw paints nothing until LoadRasterFile
''' has produced a nonzero handle.
''' </summary>
Friend  Class unEdPVW32DLL
    Private mName As String = ""
    Private mDataSourceFileName As String = ""
    Private mUpperLeft As New sellaTia.TypeLib.unEdPoint
    Private mLowerRight As New sellaTia.TypeLib.unEdPoint

    ''' <summary>
    ''' Zero means no image is open; LoadRasterFile and Redraw test it as a boolean, so any nonzero
    ''' handle counts as loaded.
    ''' </summary>
    Private h_Img As Integer = 0
    ''' <summary>
    ''' Filled by PVOpenImage; its Width and Height feed every corner calculation and its format
    ''' selects the colour setup in Redraw.
    ''' </summary>
    Private pImgInfo As DeclarePVW32DLL.LPPVImageInfo
    Private PVMO As DeclarePVW32DLL.LPPVMemoryOptions

    Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Property DataSourceFileName() As String
        Get
            Return mDataSourceFileName
        End Get
        Set(ByVal Value As String)
            mDataSourceFileName = Value
            ' Only a still-empty Name is replaced, and only when the file exists, with the file
            ' name plus extension, so an explicit Name set earlier survives.
            If mName.Length < 1 Then
                If My.Computer.FileSystem.FileExists(mDataSourceFileName) Then
                    Dim pFileInfo As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(mDataSourceFileName)
                    mName = pFileInfo.Name
                End If
            End If
        End Set
    End Property
    Property UpperLeftCorner() As sellaTia.TypeLib.unEdPoint
        Get
            Return mUpperLeft
        End Get
        Set(ByVal Value As sellaTia.TypeLib.unEdPoint)
            mUpperLeft = Value
        End Set
    End Property
    Property LowerRightCorner() As sellaTia.TypeLib.unEdPoint
        Get
            Return mLowerRight
        End Get
        Set(ByVal Value As sellaTia.TypeLib.unEdPoint)
            mLowerRight = Value
        End Set
    End Property

    ''' <summary>
    ''' Opens and fully reads the image named by DataSourceFileName, rewriting that property to a
    ''' project-relative path when the file lies under the project directory; every failure is
    ''' logged rather than thrown.
    ''' </summary>
    Friend Sub LoadRasterFile()
        Dim hr As Integer
        Dim strProjectDirectory As String
        Dim bPathContainsProjectDirectory As Boolean
        Dim strFileName As String

        Try
            strProjectDirectory = unEdMain.GetProjectDirectory()
            bPathContainsProjectDirectory = False
            strFileName = mDataSourceFileName
            If strFileName.Length > 0 Then
                ' A leading backslash marks a project-relative path, e.g. "\maps\a.tif" is
                ' combined with the project directory before the existence check.
                If String.Equals(strFileName.Substring(0, 1), "\") Then
                    strFileName = strFileName.Substring(1, strFileName.Length - 1)
                    strFileName = My.Computer.FileSystem.CombinePath(strProjectDirectory, strFileName)
                End If
                ' The flag becomes true whenever the resolved path exists, whether or not it lies
                ' under the project directory.
                If My.Computer.FileSystem.FileExists(strFileName) Then bPathContainsProjectDirectory = True
            End If

            If bPathContainsProjectDirectory Then
                If strFileName.Contains(strProjectDirectory) Then
                    ' Keeps the text after the project directory, e.g. project "C:\p" and
                    ' "C:\p\maps\a.tif" give "\maps\a.tif", which the leading-backslash branch
                    ' resolves again on the next load.
                    mDataSourceFileName = strFileName.Substring(strProjectDirectory.Length, strFileName.Length - strProjectDirectory.Length)
                End If

                '  SetMemoryOptions arguments
                '  Arg1 - address of DisplayOptions structure (or 0)
                '  Arg2 - address of MemoryOptions structure (or 0)
                '  Arg3 - size of MemoryOptions structure (or 0)
                PVMO.Size = System.Runtime.InteropServices.Marshal.SizeOf(GetType(DeclarePVW32DLL.LPPVMemoryOptions))
                ' Size must be set first so the library knows how much of the structure to read.
                hr = DeclarePVW32DLL.PVSetMemoryOptions(PVMO)
                pImgInfo.Initialize()
                ' The info structure is reset and its Size set before PVOpenImage writes into it.
                pImgInfo.Size = System.Runtime.InteropServices.Marshal.SizeOf(GetType(DeclarePVW32DLL.LPPVImageInfo))
                '  OpenImage arguments
                '  Arg1 - address where OpenImage is to store handle returned
                '  Arg2 - address of name of image file to be opened
                '  Arg3 - address where OpenImage is to store info about the file
                '  Arg4 - size of structure in Arg3
                Try
                    ' If this call throws, hr still holds the PVSetMemoryOptions result, and that
                    ' is the number written into the log message.
                    hr = DeclarePVW32DLL.PVOpenImage(h_Img, strFileName, pImgInfo, pImgInfo.Size)
                Catch ex As Exception
                    GlobalWriteError("unEdPVW32DLL:LoadRasterFile", ex, String.Format(unEdLanguage.UpdateLanguageOfItem("message.pvw32dll_err_open_image"), hr, mDataSourceFileName), "unEd")
                End Try

                If h_Img Then
                    Dim strInfo1 As String = System.Text.Encoding.ASCII.GetString(pImgInfo.Info1)
                    Dim strInfo2 As String = System.Text.Encoding.ASCII.GetString(pImgInfo.Info2)
                    Dim strInfo3 As String = System.Text.Encoding.ASCII.GetString(pImgInfo.Info3)

                    ' Corners already set through the properties are kept; only an all-zero pair
                    ' triggers header lookup, which needs pImgInfo from the open above.
                    If mUpperLeft.X = 0 AndAlso mUpperLeft.Y = 0 _
                          AndAlso mLowerRight.X = 0 AndAlso mLowerRight.Y = 0 Then
                        LoadHeaderCoordinates(strFileName)
                    End If
                    '  ReadImage parameters
                    '  Arg1 - handle of image to be read
                    '  Arg2 - image panel X origin
                    '  Arg3 - image panel Y origin
                    '  Arg4 - image panel X extent
                    '  Arg5 - address of procedure to be called to repaint
                    '         progress bar during read
                    '  Arg6 - parameter to be passed to ProgressProc when called
                    '         (Note Arg5 and Arg6 must be given together, or both omitted)
                    '  Arg7 - image panel Y extent
                    Dim tProgressProc As DeclarePVW32DLL.ProgressProcDelegate
                    tProgressProc = AddressOf DeclarePVW32DLL.TProgressProc
                    ' Zero origin and extents with the progress delegate read the whole image; any
                    ' nonzero hr is treated as failure and logged, but h_Img stays set.
                    hr = DeclarePVW32DLL.PVReadImage(h_Img, 0, 0, 0, tProgressProc, Nothing, 0)
                    If hr Then
                        GlobalWriteError("unEdPVW32DLL:LoadRasterFile", Nothing, String.Format(unEdLanguage.UpdateLanguageOfItem("message.pvw32dll_err_read_image"), hr, mDataSourceFileName), "unEd")
                    End If
                End If
            Else
                ' Reached when the name is empty or the resolved file does not exist.
                GlobalWriteError("unEdPVW32DLL:LoadRasterFile", Nothing, unEdLanguage.UpdateLanguageOfItem("message.pvw32dll_err_file_not_found") & " " & mDataSourceFileName, "unEd")
            End If
        Catch ex As Exception
            GlobalWriteError("unEdPVW32DLL:LoadRasterFile", ex, "", "unEd")
        End Try
    End Sub
    ''' <summary>
    ''' Tries each placement source in turn, stopping at the first that reports success; with none,
    ''' corners become (0,0) and (Width,Height) so one map unit equals one pixel.
    ''' </summary>
    Private Sub LoadHeaderCoordinates(ByVal strFileName As String)
        Try
            If Not LoadGeoRefHeader(strFileName) Then
                ' The world file name drops the middle letter of a three-letter extension and
                ' appends "w", e.g. "map.tif" becomes "map.tfw" and "a.jpg" becomes "a.jgw".
                Dim strWorldFileName As String = strFileName.Substring(0, strFileName.Length - 2) & strFileName.Substring(strFileName.Length - 1, 1) & "w"
                If Not LoadHeaderFileTFW(strWorldFileName) Then
                    ' Replaces the last three characters, e.g. "map.tif" becomes "map.tab".
                    strWorldFileName = strFileName.Substring(0, strFileName.Length - 3) & "tab"
                    If Not LoadHeaderFileTAB(strWorldFileName) Then
                        mUpperLeft.X = 0
                        mUpperLeft.Y = 0
                        mLowerRight.X = mUpperLeft.X + pImgInfo.Width
                        mLowerRight.Y = mUpperLeft.Y + pImgInfo.Height
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdPVW32DLL:LoadHearedCoordinates", ex, "", "unEd")
        End Try
    End Sub
    ''' <summary>
    ''' Succeeds only for the georeference format with a nonzero format-specific pointer; then it
    ''' returns True even when TRN is Nothing and the corners stay unchanged.
    ''' </summary>
    Private Function LoadGeoRefHeader(ByVal strFileName As String) As Boolean
        LoadGeoRefHeader = False

        Try
            If pImgInfo.FormatSpecificInfo AndAlso pImgInfo.Format_Renamed = DeclarePVW32DLL.File_Format.PVF_GEOREF Then
                Dim i_IRF_Info As DeclarePVW32DLL.IRF_FormatSpecificInfo = DirectCast(System.Runtime.InteropServices.Marshal.PtrToStructure(New System.IntPtr(pImgInfo.FormatSpecificInfo), GetType(DeclarePVW32DLL.IRF_FormatSpecificInfo)), DeclarePVW32DLL.IRF_FormatSpecificInfo)
                If i_IRF_Info.TRN IsNot Nothing Then
                    ' Values are divided by 1000 and TRN(5) scales both axes, e.g. TRN(3)=500000,
                    ' TRN(7)=4000000, TRN(5)=500, Width=2000 give upper left (500, 4000) and lower
                    ' right X 500+2000*0.5=1500.
                    mUpperLeft.X = i_IRF_Info.TRN(3) / 1000
                    mUpperLeft.Y = i_IRF_Info.TRN(7) / 1000
                    mLowerRight.X = mUpperLeft.X + pImgInfo.Width * i_IRF_Info.TRN(5) / 1000
                    mLowerRight.Y = mUpperLeft.Y + pImgInfo.Height * i_IRF_Info.TRN(5) / 1000
                End If
                ' When the library reports a structure shorter than the managed one, the values
                ' are reread from the file itself, overriding those just computed.
                If i_IRF_Info.Size < System.Runtime.InteropServices.Marshal.SizeOf(GetType(DeclarePVW32DLL.IRF_FormatSpecificInfo)) Then
                    Dim pFileFW_IMG As System.IO.FileStream = New System.IO.FileStream(strFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
                    Try
                        Dim rw_file As System.IO.BinaryReader = New System.IO.BinaryReader(pFileFW_IMG)
                        'Size, Width, Height, Bits per cel
                        rw_file.ReadInt16()
                        rw_file.ReadInt16()
                        rw_file.ReadInt16()
                        ' Four Int16 values skip the first 8 bytes, so X_OR is read at offset 8,
                        ' TRN(0) at 56, TRN(3) at 80, TRN(5) at 96 and TRN(7) at 112.
                        rw_file.ReadInt16()
                        i_IRF_Info.X_OR = rw_file.ReadDouble()
                        i_IRF_Info.Y_OR = rw_file.ReadDouble()
                        i_IRF_Info.Z_OR = rw_file.ReadDouble()
                        i_IRF_Info.X_DL = rw_file.ReadDouble()
                        i_IRF_Info.Y_DL = rw_file.ReadDouble()
                        i_IRF_Info.Z_DL = rw_file.ReadDouble()
                        ' If TRN is Nothing these assignments throw; the exception is logged and
                        ' the function returns False, moving the caller on to the world file.
                        i_IRF_Info.TRN(0) = rw_file.ReadDouble()
                        i_IRF_Info.TRN(1) = rw_file.ReadDouble()
                        i_IRF_Info.TRN(2) = rw_file.ReadDouble()
                        i_IRF_Info.TRN(3) = rw_file.ReadDouble()
                        i_IRF_Info.TRN(4) = rw_file.ReadDouble()
                        i_IRF_Info.TRN(5) = rw_file.ReadDouble()
                        i_IRF_Info.TRN(6) = rw_file.ReadDouble()
                        i_IRF_Info.TRN(7) = rw_file.ReadDouble()
                    Finally
                        ' The Finally closes the stream even when the file is too short to supply
                        ' all fourteen doubles.
                        pFileFW_IMG.Close()
                        pFileFW_IMG.Dispose()
                    End Try
                    mUpperLeft.X = i_IRF_Info.TRN(3) / 1000
                    mUpperLeft.Y = i_IRF_Info.TRN(7) / 1000
                    mLowerRight.X = mUpperLeft.X + pImgInfo.Width * i_IRF_Info.TRN(5) / 1000
                    mLowerRight.Y = mUpperLeft.Y + pImgInfo.Height * i_IRF_Info.TRN(5) / 1000
                End If
                LoadGeoRefHeader = True
            End If
        Catch ex As Exception
            GlobalWriteError("unEdPVW32DLL:LoadGeoRefHeader", ex, "", "unEd")
        End Try

    End Function
    Private Function LoadHeaderFileTFW(ByVal strFileName As String) As Boolean
        LoadHeaderFileTFW = False
        Try
            If My.Computer.FileSystem.FileExists(strFileName) Then
                Dim sr As New System.IO.StreamReader(strFileName, True)
                Dim str As String = sr.ReadToEnd
                sr.Close()
                sr.Dispose()

                Dim lineaDati() As String = Nothing
                ' Prefers the platform newline, then CRLF, then a bare LF, so files with Unix line
                ' endings still split into lines.
                If str.Contains(System.Environment.NewLine) Then
                    lineaDati = System.Text.RegularExpressions.Regex.Split(str, System.Environment.NewLine)
                ElseIf str.Contains(vbCrLf) Then
                    lineaDati = System.Text.RegularExpressions.Regex.Split(str, vbCrLf)
                Else
                    lineaDati = System.Text.RegularExpressions.Regex.Split(str, vbLf)
                End If
                If lineaDati.Length > 5 Then
                    Dim strNumberSeparator As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
                    ' Each dot is swapped for the culture's decimal separator so CDbl parses "0.5"
                    ' under a comma-decimal culture.
                    Dim dblRisX As Double = CDbl(lineaDati(0).Trim.Replace(".", strNumberSeparator))
                    Dim dblAngoloX As Double = CDbl(lineaDati(1).Trim.Replace(".", strNumberSeparator))
                    Dim dblAngoloY As Double = CDbl(lineaDati(2).Trim.Replace(".", strNumberSeparator))
                    Dim dblRisY As Double = CDbl(lineaDati(3).Trim.Replace(".", strNumberSeparator))
                    Dim dblLonW As Double = CDbl(lineaDati(4).Trim.Replace(".", strNumberSeparator))
                    Dim dblLatW As Double = CDbl(lineaDati(5).Trim.Replace(".", strNumberSeparator))
                    ' The world file gives the centre of the first pixel, so half a pixel is
                    ' subtracted; with A=0.5, E=-0.5, C=1000.25, F=2000.25, 400 by 300 pixels, the
                    ' corners are (1000, 2000.5) and (1200, 1850.5).
                    mUpperLeft.X = dblLonW - dblRisX / 2
                    mUpperLeft.Y = dblLatW - dblRisY / 2
                    mLowerRight.X = mUpperLeft.X + dblRisX * pImgInfo.Width
                    mLowerRight.Y = mUpperLeft.Y + dblRisY * pImgInfo.Height
                    LoadHeaderFileTFW = True
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdPVW32DLL:LoadHeaderFileTFW", ex, "", "unEd")
        End Try
    End Function
    ''' <summary>
    ''' Derives placement from tab-file control points, lines shaped like "(1000.5,2000) (10,20)
    ''' ...", pairing a map coordinate with a pixel coordinate.
    ''' </summary>
    Private Function LoadHeaderFileTAB(ByVal strFileName As String) As Boolean
        LoadHeaderFileTAB = False
        Try
            If My.Computer.FileSystem.FileExists(strFileName) Then
                Dim sr As New System.IO.StreamReader(strFileName, True)
                Dim str As String = sr.ReadToEnd
                sr.Close()
                sr.Dispose()
                ' Splits on the platform newline only, and needs more than six resulting lines
                ' before any point is read.
                Dim lineaDati() As String = System.Text.RegularExpressions.Regex.Split(str, System.Environment.NewLine)
                If lineaDati.Length > 6 Then
                    Dim strNumberSeparator As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
                    Dim pUnPts() As sellaTia.TypeLib.unEdPoint = {}
                    Dim pPts() As System.Drawing.Point = {}
                    For j As Integer = 0 To lineaDati.Length - 1
                        Dim strData As String = lineaDati(j).Trim
                        If strData.Length > 0 AndAlso String.Equals(strData.Substring(0, 1), "(") Then
                            ' i and ii bound the map pair, iii, iv and v the pixel pair; a line
                            ' missing any delimiter makes Substring throw, which is logged and
                            ' returns False.
                            Dim i As Integer = strData.IndexOf(",", 1)
                            Dim ii As Integer = strData.IndexOf(")", i + 1)
                            Dim iii As Integer = strData.IndexOf("(", ii + 1)
                            Dim iv As Integer = strData.IndexOf(",", iii + 1)
                            Dim v As Integer = strData.IndexOf(")", iv + 1)
                            ' The first point sizes both arrays to one element; later ones grow
                            ' them by one, keeping the two arrays index-aligned.
                            If pUnPts.Length > 0 Then
                                ReDim Preserve pUnPts(pUnPts.Length)
                                ReDim Preserve pPts(pPts.Length)
                            Else
                                ReDim pUnPts(0)
                                ReDim pPts(0)
                            End If
                            Dim id As Integer = pUnPts.Length - 1
                            pUnPts(id).X = CDbl(strData.Substring(1, i - 1).Trim.Replace(".", strNumberSeparator))
                            pUnPts(id).Y = CDbl((strData.Substring(i + 1, ii - i - 1)).Replace(".", strNumberSeparator))
                            pPts(id).X = CInt(strData.Substring(iii + 1, iv - iii - 1).Trim)
                            pPts(id).Y = CInt(strData.Substring(iv + 1, v - iv - 1).Trim)
                        End If
                    Next
                    ' Needs at least two points; the scale per axis is the average, over each
                    ' point against point 0, of map difference divided by pixel difference.
                    If pUnPts.Length > 1 Then
                        Dim dblRisX As Double = 0
                        Dim dblRisY As Double = 0
                        Dim intRisX As Integer = 0, intRisY As Integer = 0
                        For j As Integer = 1 To pUnPts.Length - 1
                            ' Pairs with no pixel difference on an axis are skipped to avoid
                            ' dividing by zero; e.g. point 0 map (1000,2000) px (0,0) and point 1
                            ' map (1100,1900) px (200,200) give scales 0.5 and -0.5.
                            If (pPts(j).X - pPts(0).X) Then
                                intRisX += 1
                                Dim dblRis_X As Double = (pUnPts(j).X - pUnPts(0).X) / (pPts(j).X - pPts(0).X)
                                dblRisX = dblRisX + dblRis_X
                            End If
                            If (pPts(j).Y - pPts(0).Y) Then
                                intRisY += 1
                                Dim dblRis_Y As Double = (pUnPts(j).Y - pUnPts(0).Y) / (pPts(j).Y - pPts(0).Y)
                                dblRisY = dblRisY + dblRis_Y
                            End If
                        Next
                        ' If no pair differs on an axis, that scale stays 0 and the extent
                        ' collapses, which Redraw replaces with the draw rectangle size.
                        If intRisX > 0 Then dblRisX = dblRisX / intRisX
                        If intRisY > 0 Then dblRisY = dblRisY / intRisY
                        ' Extrapolates from point 0 back to pixel (0,0), e.g. map X 1100 at pixel
                        ' 200 with scale 0.5 gives 1000.
                        mUpperLeft.X = pUnPts(0).X - dblRisX * pPts(0).X
                        mUpperLeft.Y = pUnPts(0).Y - dblRisY * pPts(0).Y
                        mLowerRight.X = mUpperLeft.X + dblRisX * pImgInfo.Width
                        mLowerRight.Y = mUpperLeft.Y + dblRisY * pImgInfo.Height
                        LoadHeaderFileTAB = True
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdPVW32DLL:LoadHeaderFileTAB", ex, "", "unEd")
        End Try
    End Function

    ''' <summary>
    ''' Paints the image onto the Graphics' device context; the handle taken here is released after
    ''' the Try block, so it is returned even when drawing throws and the error is only logged.
    ''' </summary>
    Friend Sub Redraw(ByVal hDc As System.Drawing.Graphics, ByVal drawRect As System.Drawing.Rectangle, ByVal canvasZoomRect As System.Drawing.Rectangle, ByVal canvasMarginXY As System.Drawing.Point, ByVal canvasScaleRate As Double, ByVal transparent_color As System.Drawing.Color, Optional ByVal PrinterPlotter As Boolean = False)
        Dim lngDC As System.IntPtr = hDc.GetHdc
        Dim lngDc32 As Integer = lngDC.ToInt32
        Try
            If h_Img Then
                ' The zoom rectangle is in hundredths of map units; both rectangles are built in
                ' the same left, bottom, right, top order so Intersects compares like with like,
                ' and an off-screen image is skipped entirely.
                Dim recWindow As New clsExtends(canvasZoomRect.Left / 100.0#, canvasZoomRect.Bottom / 100.0#, canvasZoomRect.Right / 100.0#, canvasZoomRect.Top / 100.0#)
                Dim recImage As New clsExtends(mUpperLeft.X, mLowerRight.Y, mLowerRight.X, mUpperLeft.Y)
                If recWindow.Intersects(recImage) Then
                    Dim pointPosition As System.Drawing.Point
                    ' Converts the upper-left corner to the device pixel where drawing starts.
                    Call unEdGraphicObject.RecalculateUnitsToPixels(mUpperLeft.X, mUpperLeft.Y, pointPosition.X, pointPosition.Y, canvasZoomRect, canvasMarginXY, canvasScaleRate)
                    ' Pixel size is 100 times scale times extent, with Abs covering downward Y
                    ' axes, e.g. scale 0.02 and extent 500 give 1000 pixels.
                    Dim intWidthPixel As Integer = CInt(100.0# * Math.Abs(canvasScaleRate * (mLowerRight.X - mUpperLeft.X)))
                    Dim intHeightPixel As Integer = CInt(100.0# * Math.Abs(canvasScaleRate * (mLowerRight.Y - mUpperLeft.Y)))
                    If intWidthPixel = 0 Then intWidthPixel = drawRect.Width
                    If intHeightPixel = 0 Then intHeightPixel = drawRect.Height
                    ' Stretch size and background must be set before PVDrawImage, which draws at
                    ' the stretched size.
                    Call DeclarePVW32DLL.PVSetStretchParameters(h_Img, intWidthPixel, intHeightPixel, DeclarePVW32DLL.StretchModeConstants.HALFTONE)
                    Call DeclarePVW32DLL.PVSetBkHandle(h_Img, 0)
                    Dim transparentColor As Integer = System.Drawing.ColorTranslator.ToWin32(transparent_color)
                    ' The transparent colour goes into the second colour slot for bilevel TIFF and
                    ' into the first for georeference and other formats.
                    If pImgInfo.Format_Renamed = DeclarePVW32DLL.File_Format.PVF_TIFF_BILEVEL Then
                        Call DeclarePVW32DLL.PVSetBkHandle(h_Img, GetStockObject(5))
                        Call DeclarePVW32DLL.PVSetBWColors(h_Img, -1, transparentColor)
                    ElseIf pImgInfo.Format_Renamed = DeclarePVW32DLL.File_Format.PVF_GEOREF Then
                        Call DeclarePVW32DLL.PVSetBkHandle(h_Img, GetStockObject(5))
                        Call DeclarePVW32DLL.PVSetBWColors(h_Img, transparentColor, -1)
                    Else
                        Call DeclarePVW32DLL.PVSetBkHandle(h_Img, GetStockObject(0))
                        Call DeclarePVW32DLL.PVSetBWColors(h_Img, transparentColor, System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.White))
                    End If
                    ' Saves the existing clip region; GetClipRgn returns 1 only when one exists,
                    ' otherwise the handle is deleted and 0 kept so restoring with 0 removes
                    ' clipping.
                    Dim hrgn As Integer = CreateRectRgn(0, 0, 0, 0)
                    If GetClipRgn(lngDc32, hrgn) <> 1 Then
                        Call DeleteObject(hrgn)
                        hrgn = 0
                    End If
                    ' Clips drawing to drawRect so the stretched image cannot paint outside it.
                    Dim hRgnDrawRect As Integer = CreateRectRgn(drawRect.Left, drawRect.Top, drawRect.Left + drawRect.Width, drawRect.Top + drawRect.Height)
                    Call SelectClipRgn(lngDc32, hRgnDrawRect)

                    If PrinterPlotter Then
                        DeclarePVW32DLL.PVDrawImage(h_Img, lngDc32, pointPosition.X, pointPosition.Y, Nothing)
                    Else
                        Call DeclarePVW32DLL.PVDrawImage(h_Img, lngDc32, pointPosition.X, pointPosition.Y, Nothing)
                    End If

                    ' The original clip is reselected before the temporary region is deleted, and
                    ' the saved copy is freed only when one was made.
                    Call SelectClipRgn(lngDc32, hrgn)
                    Call DeleteObject(hRgnDrawRect)
                    If hrgn <> 0 Then Call DeleteObject(hrgn)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdPVW32DLL:Redraw", ex, "", "unEd")
        End Try
        hDc.ReleaseHdc(lngDC)
    End Sub


End Class
