''' <summary>
''' Fetches map images from a WMS service over HTTP, draws them onto a Graphics surface and saves
''' them to disk together with a georeferencing world file. Request settings start from the
''' constructor defaults and can be overridden from an XML settings node. The intended call order is
''' PrepareGetMapParameters, which builds the GetMap URL into mURI and drops the cached image when
''' the view changed, then GetMapFromWeb to send the request, then GetImageFromResponseStream to
''' decode it into mStreamImage. DrawImage and SaveImage then work from that cached image and the
''' rectangles stored alongside it.
''' </summary>
Friend Class sellaTiaWMSServer
    Private mName As String
    ''' <summary>
    ''' Key is the layer name sent in the LAYERS parameter, value is its title; only the keys reach
    ''' the request.
    ''' </summary>
    Private mListOfLayers As Dictionary(Of String, String)
    Private mQueryGetCapabilitiesUri As String
    Private mQueryGetCapabilitiesParameters As Dictionary(Of String, String)
    Private mQueryGetMapUri As String
    Private mQueryGetMapParameters As Dictionary(Of String, String)
    ''' <summary>
    ''' World coordinates kept as integers scaled by 100; every use divides by 100 before sending or
    ''' writing them.
    ''' </summary>
    Private mBoundingRect As Rectangle
    ''' <summary>
    ''' Pixel rectangle on the target surface; its size gives WIDTH and HEIGHT and its top-left
    ''' corner is where DrawImage places the image.
    ''' </summary>
    Private mDrawingRect As Rectangle
    ''' <summary>
    ''' Cached downloaded image; Nothing means a new download is needed, and both GetMapFromWeb and
    ''' GetImageFromResponseStream only act while it is Nothing.
    ''' </summary>
    Private mStreamImage As Image
    ''' <summary>
    ''' Reused buffer: first for joining layer names, then for holding the complete GetMap URL read
    ''' by GetMapFromWeb.
    ''' </summary>
    Private mURI As System.Text.StringBuilder
    Private mRequest As System.Net.HttpWebRequest
    Private mResponse As System.Net.HttpWebResponse
    Sub New()
        MyBase.New
        mURI = New System.Text.StringBuilder
        mName = "Prohlížecí služba WMS - Ortofoto"
        mListOfLayers = New Dictionary(Of String, String)
        mListOfLayers.Add("GR_ORTFOTORGB", "Ortofoto")
        mQueryGetCapabilitiesUri = "http://geoportal.cuzk.cz/WMS_ORTOFOTO_PUB/WMService.aspx"
        mQueryGetCapabilitiesParameters = New Dictionary(Of String, String)
        mQueryGetCapabilitiesParameters.Add("SERVICE", "WMS")
        mQueryGetCapabilitiesParameters.Add("VERSION", "1.3.0")
        mQueryGetCapabilitiesParameters.Add("EXCEPTIONS", "application/vnd.ogc.se_xml")
        mQueryGetCapabilitiesParameters.Add("REQUEST", "GetCapabilities")
        mQueryGetMapUri = "http://geoportal.cuzk.cz/WMS_ORTOFOTO_PUB/service.svc/get"
        mQueryGetMapParameters = New Dictionary(Of String, String)
        mQueryGetMapParameters.Add("SERVICE", "WMS")
        mQueryGetMapParameters.Add("VERSION", "1.3.0")
        mQueryGetMapParameters.Add("EXCEPTIONS", "INIMAGE")
        mQueryGetMapParameters.Add("REQUEST", "GetMap")
        mQueryGetMapParameters.Add("FORMAT", "image/png")
        mQueryGetMapParameters.Add("CRS", "EPSG:102067")        'EPSG (European Petroleum Survey Group) systém souřadnic
        ' BBOX, WIDTH, HEIGHT and LAYERS start empty and are filled by PrepareGetMapParameters;
        ' every key must already exist because LoadPresetWMSFromApplicationSettings only overrides
        ' keys present in this dictionary.
        mQueryGetMapParameters.Add("BBOX", "")                  'pozice souřadnicového rozsahu obrázku ve světových koordinátech
        mQueryGetMapParameters.Add("WIDTH", "")                 'šířka výstupního obrázku v pixelech
        mQueryGetMapParameters.Add("HEIGHT", "")                'výška výstupního obrázku v pixelech
        mQueryGetMapParameters.Add("LAYERS", "")                'vrstvy
        mQueryGetMapParameters.Add("STYLES", "")                'styly
        mQueryGetMapParameters.Add("TRANSPARENT", "TRUE")       'style background
        mBoundingRect = Rectangle.FromLTRB(0, 0, 100, 100)
        mDrawingRect = Rectangle.FromLTRB(0, 0, 100, 100)
        mStreamImage = Nothing
        mURI = New System.Text.StringBuilder
        mRequest = Nothing
        mResponse = Nothing
    End Sub
    Friend ReadOnly Property Name As String
        Get
            Return mName
        End Get
    End Property
    ''' <summary>
    ''' Derives a three-letter file extension from the FORMAT MIME type, e.g. "image/png" gives
    ''' "png".
    ''' </summary>
    Friend ReadOnly Property Format As String
        Get
            'vrátí koncovku výstupního formátu souboru
            Dim sReturnValue As String
            Dim sValue As String
            Dim iPosition As Integer
            sValue = mQueryGetMapParameters("FORMAT")
            iPosition = sValue.LastIndexOf("/")
            ' A slash at index 0 or no slash at all yields an empty extension.
            If iPosition > 0 Then
                sValue = sValue.Substring(iPosition + 1)
                If sValue.Length > 3 Then
                    ' Longer subtypes are cut to the first two letters plus the last, so "jpeg"
                    ' becomes "jpg" and "tiff" becomes "tif".
                    sValue = sValue.Substring(0, 2) & sValue.Substring(sValue.Length - 1, 1)
                End If
                sReturnValue = sValue
            Else
                sReturnValue = String.Empty
            End If
            'create return value
            Return sReturnValue
        End Get
    End Property
    ''' <summary>
    ''' Reads the service name, the GetCapabilities and GetMap base URIs from their "value"
    ''' attributes, overrides parameters from child elements named like the keys, and rebuilds the
    ''' layer list from LAYERS/layer elements.
    ''' </summary>
    Friend Sub LoadPresetWMSFromApplicationSettings(root As Xml.XmlNode)
        Dim listOfParameterNames As List(Of String)
        Dim ndXChild As Xml.XmlNode, ndXValue As Xml.XmlNode
        Dim iMax As Integer, iCount As Integer
        Try
            mName = GetElementAttributeValue(root, "name")
            'PŘÍPRAVA STRUKTURY PARAMETRŮ
            listOfParameterNames = New List(Of String)
            'NAČTENÍ PARAMETRŮ PŘÍKAZU GET CAPABILITES
            ndXValue = root.SelectSingleNode("GetCapabilities")
            If ndXValue IsNot Nothing Then
                mQueryGetCapabilitiesUri = GetElementAttributeValue(ndXValue, "value")
                'příprava názvů parametrů
                listOfParameterNames.Clear()
                ' Keys are copied to a list first so the dictionary is not written to while it is
                ' being enumerated.
                For Each item In mQueryGetCapabilitiesParameters
                    listOfParameterNames.Add(item.Key)
                Next
                'čtení hodnot parametrů ze souboru definic
                For i = 0 To listOfParameterNames.Count - 1
                    ndXChild = ndXValue.SelectSingleNode(listOfParameterNames(i))
                    If ndXChild IsNot Nothing Then
                        ' Only keys already in the dictionary are looked up; other child elements
                        ' are ignored and missing ones keep their current value.
                        mQueryGetCapabilitiesParameters(listOfParameterNames(i)) = GetElementAttributeValue(ndXChild, "value")
                    End If
                Next
            End If
            'NAČTENÍ PARAMETRŮ PŘÍKAZU GET MAP
            'vyčištění seznamu vrstev
            mListOfLayers.Clear()
            'čtení hodnot
            ndXValue = root.SelectSingleNode("GetMap")
            If ndXValue IsNot Nothing Then
                mQueryGetMapUri = GetElementAttributeValue(ndXValue, "value")
                'příprava názvů parametrů
                listOfParameterNames.Clear()
                listOfParameterNames.Clear()
                For Each item In mQueryGetMapParameters
                    ' LAYERS is skipped here because its element holds nested layer entries rather
                    ' than a single value.
                    If Not String.Equals(item.Key, "LAYERS") Then
                        listOfParameterNames.Add(item.Key)
                    End If
                Next
                'čtení hodnot parametrů ze souboru definic
                For i = 0 To listOfParameterNames.Count - 1
                    ndXChild = ndXValue.SelectSingleNode(listOfParameterNames(i))
                    If ndXChild IsNot Nothing Then
                        mQueryGetMapParameters(listOfParameterNames(i)) = GetElementAttributeValue(ndXChild, "value")
                    End If
                Next
                'definice výběru parametru LAYER
                ndXChild = ndXValue.SelectSingleNode("LAYERS")
                If ndXChild IsNot Nothing Then                 'v tomto bloku je definice vrstev, které mají být načteny
                    Dim ndXList As Xml.XmlNodeList
                    Dim sName As String, sTitle As String
                    ndXList = ndXChild.SelectNodes("layer")
                    If ndXList IsNot Nothing AndAlso ndXList.Count > 0 Then
                        iMax = ndXList.Count - 1
                        For i = 0 To iMax
                            sName = GetElementAttributeValue(ndXList.Item(i), "name")
                            sTitle = GetElementAttributeValue(ndXList.Item(i), "title")
                            ' Layers with an empty name are skipped; a repeated name makes Add
                            ' throw, which ends loading at the Catch below.
                            If sName.Length > 0 Then
                                mListOfLayers.Add(sName, sTitle)
                            End If
                        Next i
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors are only logged, so values already assigned before the failure stay in
            ' effect.
            GlobalWriteError("sellaTiaWMSServer:LoadPresetWMSFromApplicationSettings", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when a new image must be fetched, after rebuilding the parameters and the URL
    ''' in mURI; returns False when an image is cached and both rectangles are unchanged, leaving
    ''' the previous URL in place.
    ''' </summary>
    Friend Function PrepareGetMapParameters(drawRect As Rectangle, canvasZoomRect As Rectangle) As Boolean
        Dim bChangedValues As Boolean
        Dim iCount As Integer
        Dim sValue As String
        Try
            'test change of parameters
            bChangedValues = True
            If mStreamImage IsNot Nothing AndAlso Equals(mDrawingRect, drawRect) AndAlso Equals(mBoundingRect, canvasZoomRect) Then bChangedValues = False
            'prepare new parameters for Get Map
            If bChangedValues Then
                ' Inflating by zero stores a copy of each rectangle for the next comparison.
                mBoundingRect = Rectangle.Inflate(canvasZoomRect, 0, 0)
                mDrawingRect = Rectangle.Inflate(drawRect, 0, 0)
                ' The old image is released so the next GetMapFromWeb call downloads a fresh one.
                If mStreamImage IsNot Nothing Then mStreamImage.Dispose()
                mStreamImage = Nothing
                'preparation of parameters
                ' Nastavení parametru BBOX :
                'parametr Bounding-box musí mít formát BBOX=x1,y1,x2,y2 - čárkami oddělený - bez mezer
                'X1-X2,Y1-Y2 souřadnice levého dolního a pravého horního rohu oblasti požadovaného výstupního obrázku ve spojitém systému EPSG.
                mQueryGetMapParameters("BBOX") = String.Format("{0},{1},{2},{3}",
                                                                  GetSQLFormOfNumber(mBoundingRect.Left / 100),
                                                                  GetSQLFormOfNumber(mBoundingRect.Bottom / 100),
                                                                  GetSQLFormOfNumber(mBoundingRect.Right / 100),
                                                                  GetSQLFormOfNumber(mBoundingRect.Top / 100))
                ' The BBOX just set divides each bound by 100 (Left 250000 gives 2500) and sends
                ' Bottom second and Top fourth; WIDTH and HEIGHT take the pixel size of the
                ' drawing rectangle.
                mQueryGetMapParameters("WIDTH") = mDrawingRect.Width.ToString
                mQueryGetMapParameters("HEIGHT") = mDrawingRect.Height.ToString
                mQueryGetMapParameters("LAYERS") = ""
                ' Layer names are joined with commas, e.g. two layers A and B give "A,B"; with no
                ' layers LAYERS stays empty.
                If mListOfLayers IsNot Nothing AndAlso mListOfLayers.Count > 0 Then
                    mURI.Clear()
                    For Each item In mListOfLayers
                        If mURI.Length = 0 Then
                            mURI.Append(item.Key)
                        Else
                            mURI.Append("," + item.Key)
                        End If
                    Next
                    mQueryGetMapParameters("LAYERS") = mURI.ToString
                End If
                'prepare final string
                mURI.Clear()
                ' The first pair is joined to the base URI with "?" and the rest with "&", e.g.
                ' base?SERVICE=WMS&VERSION=1.3.0&…; empty values still appear, as in "STYLES=".
                For Each item In mQueryGetMapParameters
                    If mURI.Length = 0 Then
                        mURI.Append(mQueryGetMapUri)
                        mURI.Append(String.Format("?{0}={1}", item.Key, item.Value))
                    Else
                        mURI.Append(String.Format("&{0}={1}", item.Key, item.Value))
                    End If
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaWMSServer:PrepareGetMapParameters", ex, "")
        End Try
        'vrací pravdu pokud nebyla dosud vytvořena instance a je možné nyní z webu nahrát data
        Return bChangedValues
    End Function
    ''' <summary>
    ''' Sends the GetMap request built by PrepareGetMapParameters; exceptions from GetResponse are
    ''' not caught here and reach the caller.
    ''' </summary>
    Friend Sub GetMapFromWeb()
        'přístup k webové službě a načtení dat
        If mStreamImage Is Nothing Then
            mRequest = System.Net.WebRequest.Create(mURI.ToString)
            ' Timeout is in milliseconds, so a request waits at most 10 seconds.
            mRequest.Timeout = 10000
            mResponse = mRequest.GetResponse
        End If
    End Sub
    Friend Sub GetImageFromResponseStream()
        If mStreamImage Is Nothing AndAlso mResponse IsNot Nothing Then
            Try
                ' A text/xml response is not decoded, so mStreamImage stays Nothing and DrawImage
                ' draws nothing.
                If Not String.Equals(mResponse.ContentType, "text/xml") Then
                    ' The image is decoded from a memory copy, which stays referenced by the image
                    ' because Image.FromStream needs its stream for the image's lifetime.
                    Dim msImage As New System.IO.MemoryStream
                    mResponse.GetResponseStream().CopyTo(msImage)
                    msImage.Position = 0
                    mStreamImage = Image.FromStream(msImage)
                End If
            Finally
                ' The response is closed whether decoding succeeds or throws.
                mResponse.Close()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Draws at original pixel size with the top-left corner at the drawing rectangle; nothing is
    ''' scaled.
    ''' </summary>
    Friend Sub DrawImage(hDc As Graphics)
        If mStreamImage IsNot Nothing Then
            hDc.DrawImage(mStreamImage, New Point(mDrawingRect.Left, mDrawingRect.Top))
        End If
    End Sub
    ''' <summary>
    ''' Replaces the extension of sFileName with one derived from FORMAT, e.g. "map.bmp" with
    ''' image/png becomes "map.png", then writes the matching world file next to it.
    ''' </summary>
    Friend Sub SaveImage(sFileName As String)
        'uloží obrázek do daného souboru, druh souboru vznikne z formátu stahovaných dat
        Dim sFormat As String
        Dim iPosition As Integer
        Try
            If mQueryGetMapParameters IsNot Nothing AndAlso mQueryGetMapParameters.ContainsKey("FORMAT") Then
                sFormat = mQueryGetMapParameters("FORMAT")
                iPosition = sFormat.LastIndexOf("/")
                If iPosition > 0 Then
                    sFormat = sFormat.Substring(iPosition + 1)
                    If sFormat.Length > 3 Then sFormat = sFormat.Substring(0, 2) & sFormat.Substring(sFormat.Length - 1, 1)
                    iPosition = sFileName.LastIndexOf(".")
                    If iPosition > 0 Then sFileName = sFileName.Substring(0, iPosition)
                    'smazání předchozího souboru
                    If My.Computer.FileSystem.FileExists(String.Format("{0}.{1}", sFileName, sFormat)) Then My.Computer.FileSystem.DeleteFile(String.Format("{0}.{1}", sFileName, sFormat))
                    ' For any other extension no image is saved, while the world file below is
                    ' still written.
                    Select Case sFormat
                        Case "jpg"
                            mStreamImage.Save(String.Format("{0}.{1}", sFileName, sFormat), Imaging.ImageFormat.Jpeg)
                        Case "png"
                            mStreamImage.Save(String.Format("{0}.{1}", sFileName, sFormat), Imaging.ImageFormat.Png)
                        Case "gif"
                            mStreamImage.Save(String.Format("{0}.{1}", sFileName, sFormat), Imaging.ImageFormat.Gif)
                        Case "tif"
                            mStreamImage.Save(String.Format("{0}.{1}", sFileName, sFormat), Imaging.ImageFormat.Tiff)
                        Case Else
                    End Select
                    'uložení informací ke geolokaci prvku
                    sFormat = sFormat.Substring(0, 1) & sFormat.Substring(sFormat.Length - 1, 1) & "w"
                    ' World file extension is the first and last letter of the image extension
                    ' plus "w": png gives "pgw", jpg gives "jgw", tif gives "tfw".
                    SaveWorldFile(String.Format("{0}.{1}", sFileName, sFormat))
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaWMSServer:SaveImage", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes six lines: pixel width, two rotation terms, negative pixel height, then X and Y of
    ''' the centre of the top-left pixel, all in world units.
    ''' </summary>
    Private Sub SaveWorldFile(sFileName As String)
        Dim SW As System.IO.StreamWriter, dPrecission As Double, dValue As Double
        If My.Computer.FileSystem.FileExists(sFileName) Then My.Computer.FileSystem.DeleteFile(sFileName)
        ' The writer is created before Try, so a failure here skips the Finally; errors reach
        ' SaveImage's Catch.
        SW = New System.IO.StreamWriter(sFileName)
        Try
            ' Example: Left 0 and Right 50000 give 500 units; across an image 1000 pixels wide
            ' that is 0.5 per pixel.
            dPrecission = Math.Abs(mBoundingRect.Left - mBoundingRect.Right) / 100       'v metrech
            dPrecission /= mStreamImage.Width
            SW.WriteLine(String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0:0.000000}", dPrecission))                     'velikost pixelu v map. jednotkách v horizontálním směru
            SW.WriteLine("0")                                           'otočení
            SW.WriteLine("0")                                           'otočení
            dValue = Math.Abs(mBoundingRect.Bottom - mBoundingRect.Top) / 100            'v metrech
            dValue /= mStreamImage.Height
            ' Negative because the Y value decreases from one image row to the next, downward.
            SW.WriteLine(String.Format(System.Globalization.CultureInfo.InvariantCulture, "-{0:0.000000}", dValue))           'velikost pixelu v map. jednotkách ve vertikálním směru
            ' Half a pixel is added so the position marks the pixel centre, e.g. Left 0 with 0.5
            ' per pixel gives 0.25; likewise Top 120000 gives 1200 − 0.25 = 1199.75.
            SW.WriteLine(String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0}", mBoundingRect.Left / 100 + dPrecission / 2))                        'souřadnice X světové středu levého horního (nízkého) pixelu
            SW.WriteLine(String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0}", mBoundingRect.Top / 100 - dValue / 2))                        'souřadnice Y světové středu levého horního (nízkého) pixelu
        Finally
            SW.Close()
        End Try
    End Sub
End Class
