Module unEdWin32API

    ''' <summary>
    ''' Index values passed to GetDeviceCaps as nIndex. They must match the GDI constants exactly,
    ''' since a wrong number queries a different capability.
    ''' </summary>
    Private Enum enumDeviceCaps
        ''' <summary>
        ''' Device driver version
        ''' </summary>
        DRIVERVERSION = 0
        ''' <summary>
        ''' Device classification
        ''' </summary>
        TECHNOLOGY = 2
        ''' <summary>
        ''' Horizontal size in millimeters
        ''' </summary>
        HORZSIZE = 4
        ''' <summary>
        ''' Vertical size in millimeters
        ''' </summary>
        VERTSIZE = 6
        ''' <summary>
        ''' Horizontal width in pixels
        ''' </summary>
        HORZRES = 8
        ''' <summary>
        ''' Vertical width in pixels
        ''' </summary>
        VERTRES = 10
        ''' <summary>
        ''' Number of bits per pixel
        ''' </summary>
        BITSPIXEL = 12
        ''' <summary>
        ''' Number of planes
        ''' </summary>
        PLANES = 14
        ''' <summary>
        ''' Number of brushes the device has
        ''' </summary>
        NUMBRUSHES = 16
        ''' <summary>
        ''' Number of pens the device has
        ''' </summary>
        NUMPENS = 18
        ''' <summary>
        ''' Number of markers the device has
        ''' </summary>
        NUMMARKERS = 20
        ''' <summary>
        ''' Number of fonts the device has
        ''' </summary>
        NUMFONTS = 22
        ''' <summary>
        ''' Number of colors the device supports
        ''' </summary>
        NUMCOLORS = 24
        ''' <summary>
        ''' Size required for device descriptor
        ''' </summary>
        PDEVICESIZE = 26
        ''' <summary>
        ''' Curve capabilities
        ''' </summary>
        CURVECAPS = 28
        ''' <summary>
        ''' Line capabilities
        ''' </summary>
        LINECAPS = 30
        ''' <summary>
        ''' Polygonal capabilities
        ''' </summary>
        POLYGONALCAPS = 32
        ''' <summary>
        ''' Text capabilities
        ''' </summary>
        TEXTCAPS = 34
        ''' <summary>
        ''' Clipping capabilities
        ''' </summary>
        CLIPCAPS = 36
        ''' <summary>
        ''' Bitblt capabilities
        ''' </summary>
        RASTERCAPS = 38
        ''' <summary>
        ''' Length of the X leg
        ''' </summary>
        ASPECTX = 40
        ''' <summary>
        ''' Length of the Y leg
        ''' </summary>
        ASPECTY = 42
        ''' <summary>
        ''' Length of the hypotenuse
        ''' </summary>
        ASPECTXY = 44
        ''' <summary>
        ''' Shading and Blending caps
        ''' </summary>
        SHADEBLENDCAPS = 45

        ''' <summary>
        ''' Logical pixels/inch in X
        ''' </summary>
        LOGPIXELSX = 88
        ''' <summary>
        ''' Logical pixels/inch in Y
        ''' </summary>
        LOGPIXELSY = 90

        ''' <summary>
        ''' Number of entries in physical palette
        ''' </summary>
        SIZEPALETTE = 104
        ''' <summary>
        ''' Number of reserved entries in palette
        ''' </summary>
        NUMRESERVED = 106
        ''' <summary>
        ''' Actual color resolution
        ''' </summary>
        COLORRES = 108

        ' Printing related DeviceCaps. These replace the appropriate Escapes
        ''' <summary>
        ''' Physical Width in device units
        ''' </summary>
        PHYSICALWIDTH = 110
        ''' <summary>
        ''' Physical Height in device units
        ''' </summary>
        PHYSICALHEIGHT = 111
        ''' <summary>
        ''' Physical Printable Area x margin
        ''' </summary>
        PHYSICALOFFSETX = 112
        ''' <summary>
        ''' Physical Printable Area y margin
        ''' </summary>
        PHYSICALOFFSETY = 113
        ''' <summary>
        ''' Scaling factor x
        ''' </summary>
        SCALINGFACTORX = 114
        ''' <summary>
        ''' Scaling factor y
        ''' </summary>
        SCALINGFACTORY = 115

        ''' <summary>
        ''' Current vertical refresh rate of the display device (for displays only) in Hz
        ''' </summary>
        VREFRESH = 116
        ''' <summary>
        ''' Vertical height of entire desktop in pixels
        ''' </summary>
        DESKTOPVERTRES = 117
        ''' <summary>
        ''' Horizontal width of entire desktop in pixels
        ''' </summary>
        DESKTOPHORZRES = 118
        ''' <summary>
        ''' Preferred blt alignment
        ''' </summary>
        BLTALIGNMENT = 119
    End Enum


    ''' <summary>
    ''' The HDC must come from Graphics.GetHdc and be returned with ReleaseHdc afterwards; the
    ''' Graphics cannot be drawn on while its HDC is held.
    ''' </summary>
    Private Declare Function GetDeviceCaps Lib "gdi32.dll" (ByVal hDC As IntPtr, ByVal nIndex As Integer) As Integer

    ''' <summary>
    ''' Logical pixels per inch of the device behind g, or of the whole screen when g is omitted,
    ''' taken through the null window handle. Returns 96 when the query throws.
    ''' </summary>
    Public Function Get_DPI_X(Optional g As System.Drawing.Graphics = Nothing) As Integer
        Dim retInt As Integer = DEFAULT_DPI
        Try
            If g Is Nothing Then g = System.Drawing.Graphics.FromHwnd(IntPtr.Zero)
            retInt = GetDeviceCaps(g.GetHdc(), enumDeviceCaps.LOGPIXELSX)
            Exit Try
        Catch ex As Exception
        Finally
            ' Released in Finally so the Graphics is usable again even after an exception.
            g.ReleaseHdc()
        End Try
        Return retInt
    End Function

    ''' <summary>
    ''' Vertical counterpart of Get_DPI_X, with the same default of 96.
    ''' </summary>
    Public Function Get_DPI_Y(Optional g As System.Drawing.Graphics = Nothing) As Integer
        Dim retInt As Integer = DEFAULT_DPI
        Try
            If g Is Nothing Then g = System.Drawing.Graphics.FromHwnd(IntPtr.Zero)
            retInt = GetDeviceCaps(g.GetHdc(), enumDeviceCaps.LOGPIXELSY)
            Exit Try
        Catch ex As Exception
        Finally
            g.ReleaseHdc()
        End Try
        Return retInt
    End Function

    ''' <summary>
    ''' Pixels per millimetre from the physical size the device reports, not from DPI: 1920 pixels
    ''' over 527 mm gives about 3.64. Returns 1 when the query throws.
    ''' </summary>
    Public Function Get_NoPixelsInMM_X(Optional g As System.Drawing.Graphics = Nothing) As Single
        Dim noMM As Integer
        Dim noPX As Integer
        Dim retSgl As Single = 1
        Try
            If g Is Nothing Then g = System.Drawing.Graphics.FromHwnd(IntPtr.Zero)
            ' Both queries share one HDC, so pixel count and size describe the same device.
            Dim gDC As IntPtr = g.GetHdc()
            noPX = GetDeviceCaps(gDC, enumDeviceCaps.HORZRES)
            noMM = GetDeviceCaps(gDC, enumDeviceCaps.HORZSIZE)
            ' The / operator divides the two Integers as Double, so the fraction is kept before
            ' narrowing to Single.
            retSgl = CSng(noPX / noMM)
            Exit Try
        Catch ex As Exception
        Finally
            g.ReleaseHdc()
        End Try
        Return retSgl
    End Function

    ''' <summary>
    ''' Vertical counterpart: 1080 pixels over 296 mm gives about 3.65. Returns 1 when the query
    ''' throws.
    ''' </summary>
    Public Function Get_NoPixelsInMM_Y(Optional g As System.Drawing.Graphics = Nothing) As Single
        Dim noMM As Integer
        Dim noPX As Integer
        Dim retSgl As Single = 1
        Try
            If g Is Nothing Then g = System.Drawing.Graphics.FromHwnd(IntPtr.Zero)
            Dim gDC As IntPtr = g.GetHdc()
            noPX = GetDeviceCaps(gDC, enumDeviceCaps.VERTRES)
            noMM = GetDeviceCaps(gDC, enumDeviceCaps.VERTSIZE)
            retSgl = CSng(noPX / noMM)
            Exit Try
        Catch ex As Exception
        Finally
            g.ReleaseHdc()
        End Try
        Return retSgl
    End Function

    ''' <summary>
    ''' Requires a Graphics; unlike the helpers above there is no screen fallback. Returns 0 when
    ''' the query throws.
    ''' </summary>
    Public Function Get_DisplayWidth_MM(g As System.Drawing.Graphics) As Integer
        Dim retInt As Integer = 0
        Try
            retInt = GetDeviceCaps(g.GetHdc(), enumDeviceCaps.HORZSIZE)
            Exit Try
        Catch ex As Exception
        Finally
            g.ReleaseHdc()
        End Try
        Return retInt
    End Function

    ''' <summary>
    ''' Horizontal pixel count; requires a Graphics and returns 0 when the query throws.
    ''' </summary>
    Public Function Get_DisplayWidth_PX(g As System.Drawing.Graphics) As Integer
        Dim retInt As Integer = 0
        Try
            retInt = GetDeviceCaps(g.GetHdc(), enumDeviceCaps.HORZRES)
            Exit Try
        Catch ex As Exception
        Finally
            g.ReleaseHdc()
        End Try
        Return retInt
    End Function

    ''' <summary>
    ''' Vertical size in millimetres; requires a Graphics and returns 0 when the query throws.
    ''' </summary>
    Public Function Get_DisplayHeight_MM(g As System.Drawing.Graphics) As Integer
        Dim retInt As Integer = 0
        Try
            retInt = GetDeviceCaps(g.GetHdc(), enumDeviceCaps.VERTSIZE)
            Exit Try
        Catch ex As Exception
        Finally
            g.ReleaseHdc()
        End Try
        Return retInt
    End Function
    ''' <summary>
    ''' Vertical pixel count; requires a Graphics and returns 0 when the query throws.
    ''' </summary>
    Public Function Get_DisplayHeight_PX(g As System.Drawing.Graphics) As Integer
        Dim retInt As Integer = 0
        Try
            retInt = GetDeviceCaps(g.GetHdc(), enumDeviceCaps.VERTRES)
            Exit Try
        Catch ex As Exception
        Finally
            g.ReleaseHdc()
        End Try
        Return retInt
    End Function

End Module
