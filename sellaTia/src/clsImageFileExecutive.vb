' Declares the managed side of two native interfaces: constants, marshaled structures and P/Invoke
' entry points for the image functions exported by PVW32Lt.dll, plus a few Win32 GDI region and
' object functions. PVOpenImage writes an image handle back through its ByRef Img argument and
' fills an LPPVImageInfo. The other PV functions that work on an image take that handle by value,
' and PVCloseImage takes it as its only argument. Handles and device contexts are passed as 32-bit
' Integer values throughout. The PVC_ constants name the Integer status values these functions
' return, and PVDrawImage wraps the native draw call so callers can pass a
' System.Drawing.Rectangle.
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Image
Imports System.Runtime.InteropServices
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Windows.Forms
''' <summary>
''' Members are Public or Friend module members, so the rest of the assembly can call them without a
''' module prefix.
''' </summary>
Module DeclarePVW32DLL

    ''' <summary>
    ''' Length of each inline Info buffer in LPPVImageInfo; both the MarshalAs SizeConst and
    ''' Initialize's ReDim depend on it, so changing it changes the structure layout the DLL
    ''' receives.
    ''' </summary>
    Public Const PV_MAX_INFO_LEN As Short = 30

    Public Const PV_MAXIMUM_BITMAP_SIZE = -1

    Public Const PV_STRETCH_NO As Short = 0

    Public Const PV_USE_DIB_ALWAYS = 0
    ''' <summary>
    ''' &amp;H7FFFFFFF is Int32.MaxValue; like every constant here declared without an As clause, it
    ''' is typed Integer.
    ''' </summary>
    Public Const PV_USE_DDB_ALWAYS = &H7FFFFFFF

    Public Const PV_TILES_KEEP As Short = 4
    Public Const PV_TILES_BREAK As Short = 0
    Public Const PV_TILES_MAKE As Short = 8

    Public Const PV_TRANSPARENT_COLOR As Short = -1
    ''' <summary>
    ''' These values are 65533 to 65535 and are declared without As, so they are Integer; as Short
    ''' they would fall outside the -32768 to 32767 range.
    ''' </summary>
    Public Const PV_COLOR_HC15 = &HFFFD
    Public Const PV_COLOR_HC16 = &HFFFE
    Public Const PV_COLOR_TC24 = &HFFFF

    Public Const PV_VERSION_100 = &H10000
    Public Const PV_VERSION_101 = &H10001
    Public Const PV_VERSION_102 = &H10002
    Public Const PV_VERSION_103 = &H10003
    Public Const PV_VERSION_104 = &H10004
    Public Const PV_VERSION_105 = &H10005
    Public Const PV_VERSION_106 = &H10006

    ''' <summary>
    ''' The format codes are not contiguous: 11 and 48 are unused, and 34 and 35 are listed before
    ''' 21, so rely on the names rather than on ordering or range checks.
    ''' </summary>
    Public Const PVF_BMP As Short = 1
    Public Const PVF_PCX As Short = 2
    Public Const PVF_GIF As Short = 3
    Public Const PVF_TGA As Short = 4
    Public Const PVF_ICO As Short = 5
    Public Const PVF_CUT As Short = 6
    Public Const PVF_IMG As Short = 7
    Public Const PVF_TIFF As Short = 8
    Public Const PVF_RLE As Short = 9
    Public Const PVF_PSD As Short = 10
    Public Const PVF_RAS As Short = 12
    Public Const PVF_PCT As Short = 13
    Public Const PVF_LBM As Short = 14
    Public Const PVF_JPG As Short = 15
    Public Const PVF_MSP As Short = 16
    Public Const PVF_ICN As Short = 17
    Public Const PVF_JMX As Short = 18
    Public Const PVF_HRZ As Short = 19
    Public Const PVF_FLI As Short = 20
    Public Const PVF_PIC As Short = 34
    Public Const PVF_RIX As Short = 35

    Public Const PVF_CALS As Short = 21
    Public Const PVF_SGI As Short = 22
    Public Const PVF_PNG As Short = 23
    Public Const PVF_HSIJPG As Short = 24
    Public Const PVF_PC2 As Short = 25
    Public Const PVF_MAC As Short = 26
    Public Const PVF_CUR As Short = 27
    Public Const PVF_CDR As Short = 28
    Public Const PVF_X As Short = 29
    Public Const PVF_Vivid As Short = 30
    Public Const PVF_PNM As Short = 31
    Public Const PVF_DCX As Short = 32
    Public Const PVF_WPG As Short = 33

    Public Const PVF_SAM As Short = 36
    Public Const PVF_CEL As Short = 37
    Public Const PVF_ZBR As Short = 38
    Public Const PVF_UDI As Short = 39
    Public Const PVF_CLP As Short = 40
    Public Const PVF_IRF As Short = 41
    Public Const PVF_OFX As Short = 42
    Public Const PVF_PCD As Short = 43
    Public Const PVF_PYX As Short = 44
    Public Const PVF_BMI As Short = 45
    Public Const PVF_ZMF As Short = 46
    Public Const PVF_AVI As Short = 47
    Public Const PVF_WMF As Short = 49

    ''' <summary>
    ''' The negative codes, from PVC_INVALID_HANDLE down to PVC_EXPIRED, all lie below PVC_OK, so a
    ''' result below 0 separates them from the positive extended codes.
    ''' </summary>
    Public Const PVC_EXPIRED As Short = -6
    Public Const PVC_CANCELED As Short = -5
    Public Const PVC_NO_MORE_IMAGES As Short = -4
    Public Const PVC_OOM As Short = -3
    Public Const PVC_SYNC_ERROR As Short = -2
    Public Const PVC_INVALID_HANDLE As Short = -1
    Public Const PVC_OK As Short = 0
    ' Extended return codes-warnings   
    Public Const PVC_UNKNOWN_COMPRESSION As Short = 6
    Public Const PVC_OUT_OF_MEMORY As Short = 7
    Public Const PVC_TOO_MANY_BITS_PER_PLANE As Short = 9
    Public Const PVC_LOSSLESS_JPEG_UNSUP As Short = 17
    Public Const PVC_COMPED_TC_IMAGES_UNSUP As Short = 51
    Public Const PVC_NO_IMAGES_IN_AMIPRO_DOC As Short = 63
    Public Const PVC_TOO_MUCH_FRAGMENTED_FILE As Short = 70
    Public Const PVC_CMYK_UNSUP As Short = 74
    Public Const PVC_YIQ_UNSUP As Short = 75
    Public Const PVC_UNKNOWN_COLOR_MODEL As Short = 76
    Public Const PVC_ARITHMETIC_COMP_UNSUP As Short = 77
    Public Const PVC_UNEXPECTED_EOF As Short = 78
    Public Const PVC_UNEXPECTED_MARKER_IN_FILE As Short = 79
    Public Const PVC_UNEXPECTED_MARKER_IN_DATA As Short = 80
    Public Const PVC_TOO_MANY_HUFFMAN_TABLES As Short = 81
    Public Const PVC_TOO_MANY_COL_COMPONENTS As Short = 82
    Public Const PVC_NON_INTERLEAVING_UNSUP As Short = 83
    Public Const PVC_BAD_NUM_OF_COL_COMPONENTS As Short = 84
    Public Const PVC_BOGUS_DRI_MARKER_SIZE As Short = 85
    Public Const PVC_HEIGHT_UNKNOWN_PRIOR_DECOMP As Short = 86
    Public Const PVC_UNKNOWN_MARKER_FOUND As Short = 87
    Public Const PVC_UNSUP_SUBSAMPLING As Short = 88
    Public Const PVC_TOO_MANY_QUANT_TABLES As Short = 89
    Public Const PVC_UNSUP_FILE_TYPE As Short = 94
    Public Const PVC_UNKNOWN_FILE_STRUCT As Short = 97
    Public Const PVC_CANNOT_OPEN_FILE As Short = 99
    Public Const PVC_NO_HUFFMAN_TABLE_DEFINED As Short = 111
    Public Const PVC_UNSUP_CONTROL_BYTE As Short = 112
    Public Const PVC_WRITING_ERROR As Short = 115
    Public Const PVC_READING_ERROR As Short = 117
    Public Const PVC_UNSUP_NUM_OF_COLORS As Short = 126
    Public Const PVC_UNSUP_DIMENSIONS As Short = 130
    Public Const PVC_NOT_YET_SUP_COMP As Short = 195
    Public Const PVC_TOO_WIDE_FOR_GIVEN_SUBSAMPLING As Short = 206
    Public Const PVC_BAD_FILE_HEADER_SIZE As Short = 207
    Public Const PVC_OVERFLOW_OF_HUFFMAN_TABLE As Short = 209
    Public Const PVC_IMAGE_TOO_BIG As Short = 221
    Public Const PVC_IMAGE_TOO_WIDE As Short = 222
    Public Const PVC_UNSUP_NUM_OF_COL_COMPONENTS As Short = 223
    Public Const PVC_DIFFERENT_BPS_UNSUP As Short = 224
    Public Const PVC_ERROR_CREATING_DIB As Short = 228
    Public Const PVC_UNSUP_TYPE_OF_INTERLEAVING As Short = 232
    Public Const PVC_TOO_BIG_DECOMP_BUF As Short = 243
    Public Const PVC_INCORRECT_UNCOMP_BLOCK_SIZE As Short = 244
    Public Const PVC_INTERLEAVING_LIMITED As Short = 245
    Public Const PVC_INCORRECT_HEADER_CRC As Short = 246
    Public Const PVC_HSI_JPEG_UNSUP As Short = 248
    Public Const PVC_UNKNOWN_FILTER As Short = 250
    Public Const PVC_2D_CCITT3_UNSUP As Short = 253
    Public Const PVC_UNCOMP_CCITT3_UNSUP As Short = 254
    Public Const PVC_BAD_SCAN_DEFINITION As Short = 280
    Public Const PVC_UNSUP_NUM_OF_COMPONENTS_IN_SCAN As Short = 281
    Public Const PVC_TEXT_FORMAT_UNSUP As Short = 297
    Public Const PVC_INCORRECT_PARAMETER As Short = 312
    Public Const PVC_PREVIEW_NOT_PRESENT As Short = 313
    Public Const PVC_PATH_NOT_FOUND As Short = 318
    Public Const PVC_UNSUP_COLOR_DEPTH As Short = 319
    Public Const PVC_NO_FILES_FOUND As Short = 320
    Public Const PVC_VECTOR_FILES_UNSUP As Short = 326
    Public Const PVC_AUDIO_FILES_UNSUP As Short = 332

    ''' <summary>
    ''' Sequential layout with 4-byte packing fixes field order and offsets: 11 Int32 fields take 44
    ''' bytes, the three 30-byte arrays bring that to 134, padding aligns the next Int32 to 136, and
    ''' 6 more Int32 fields give 160 bytes in all.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=4)>
    Public Structure LPPVImageInfo
        Dim Size As Int32
        Dim Width As Int32
        Dim Height As Int32
        Dim BytesPerLine As Int32
        Dim FileSize As Int32
        Dim Colors As Int32
        Dim Format_Renamed As Int32
        Dim flags As Int32
        Dim ColorModel As Int32
        Dim NumOfImages As Int32
        Dim CurrentImage As Int32
        ''' <summary>
        ''' ByValArray embeds exactly PV_MAX_INFO_LEN bytes inline instead of a pointer, and the
        ''' marshaler throws ArgumentException if the managed array is shorter than that.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=PV_MAX_INFO_LEN)> Dim Info1() As Byte
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=PV_MAX_INFO_LEN)> Dim Info2() As Byte
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=PV_MAX_INFO_LEN)> Dim Info3() As Byte
        Dim StretchedWidth As Int32
        Dim StretchedHeight As Int32
        Dim StretchMode As Int32
        Dim HorDPI As Int32
        Dim VerDPI As Int32
        Dim FormatSpecificInfo As Int32

        ''' <summary>
        ''' Allocates each Info buffer with indices 0 to 29, the 30 elements SizeConst expects; call
        ''' it on a new instance before passing it to PVOpenImage or PVGetImageInfo.
        ''' </summary>
        Public Sub Initialize()
            ReDim Info1(PV_MAX_INFO_LEN - 1)
            ReDim Info2(PV_MAX_INFO_LEN - 1)
            ReDim Info3(PV_MAX_INFO_LEN - 1)
        End Sub
    End Structure
    ''' <summary>
    ''' There is no StructLayout attribute, but VB structures default to sequential layout with
    ''' 8-byte packing, so padding follows the Int32 Size before X_OR and follows the Byte SLO
    ''' before ROT.
    ''' </summary>
    Public Structure IRF_FormatSpecificInfo
        Dim Size As Int32
        Dim X_OR As Double
        Dim Y_OR As Double
        Dim Z_OR As Double
        Dim X_DL As Double
        Dim Y_DL As Double
        Dim Z_DL As Double
        ''' <summary>
        ''' Sixteen inline Doubles; Initialize's ReDim TRN(15) creates exactly that many.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16, ArraySubType:=UnmanagedType.R8)> Dim TRN() As Double
        Dim SLO As Byte
        Dim ROT As Double
        Dim SKW As Double

        Public Sub Initialize()
            ReDim TRN(15)
        End Sub
    End Structure
    Public Structure GIF_FormatSpecificInfo
        Dim ScreenWidth As Int32
        Dim ScreenHeight As Int32
        Dim XPosition As Int32
        Dim YPosition As Int32
    End Structure
    Public Structure LPPVMemoryOptions
        Dim Size As Int32
        Dim UseDDBFor1BPP As Int32
        Dim UseDDBFor4BPP As Int32
        Dim UseDDBFor8BPP As Int32
        Dim UseDDBForHC As Int32
        Dim UseDDBForTC As Int32
        Dim MaxZoomedDDB As Int32
        Dim OptimizeTiles As Int32
    End Structure
    Public Structure PVImageHandles
        Dim NumOfImgHandles As Int32
        Dim TransparentBitmapHandle As Int32
        Dim TransparentBackgroundBitmapHandle As Int32
        Dim HPal As Int32
        Dim LinesInBlock As Int32
        Dim LinesInLastBlock As Int32
        Dim ImgHandles As Int32
        Dim StretchedBitmapHandle As Int32
        Dim StretchedTransparentBitmapHandle As Int32
        Dim TileWidth As Int32
        Dim LastTileWidth As Int32
        Dim HorTiles As Int32
        Dim VerTiles As Int32
        Dim Reserved1 As Int32
        Dim Reserved2 As Int32
    End Structure

    ''' <summary>
    ''' Ignores both arguments and returns 0, the default value of e, which is never assigned; the
    ''' signature matches ProgressProcDelegate.
    ''' </summary>
    Public Function TProgressProc(ByVal Done As Integer, ByVal AppSpecific As Integer) As Integer
        Dim e As Integer
        TProgressProc = e
    End Function

    ''' <summary>
    ''' The marshaler turns an instance into a native function pointer that stays valid only while
    ''' the delegate object is reachable, so if the native side can call it after PVReadImage
    ''' returns, the caller must hold a reference.
    ''' </summary>
    Public Delegate Function ProgressProcDelegate(ByVal Done As Integer, ByVal AppSpecific As Integer) As Integer

    ''' <summary>
    ''' Takes the handle written by PVOpenImage.
    ''' </summary>
    <DllImport("PVW32Lt.dll")> Friend Function PVCloseImage(ByVal Img As Integer) As Integer
    End Function
    ''' <summary>
    ''' Mirrors the Win32 RECT, which stores edge coordinates rather than width and height, as four
    ''' sequential Int32 fields.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure RECT
        Dim Left As Int32
        Dim Top As Int32
        Dim Right As Int32
        Dim Bottom As Int32
    End Structure
    ''' <summary>
    ''' EntryPoint binds this private name to the DLL's PVDrawImage export, so the public wrapper
    ''' below can use that name; the RECT is passed ByRef, that is, as a pointer.
    ''' </summary>
    <DllImport("PVW32Lt.dll", EntryPoint:="PVDrawImage")> Private Function PVDrawImageNative(ByVal Img As Integer, ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByRef lpDCRect As RECT) As Integer
    End Function
    ''' <summary>
    ''' Converts the Rectangle's position and size to RECT edges, with Right = X + Width and Bottom
    ''' = Y + Height: Rectangle(10, 20, 100, 50) becomes Left 10, Top 20, Right 110, Bottom 70.
    ''' Because r is a local copy, any change the native side makes through the pointer does not
    ''' reach the caller.
    ''' </summary>
    Friend Function PVDrawImage(ByVal Img As Integer, ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal lpDCRect As Rectangle) As Integer
        Dim r As RECT
        r.Left = lpDCRect.Left
        r.Top = lpDCRect.Top
        r.Right = lpDCRect.Right
        r.Bottom = lpDCRect.Bottom
        Return PVDrawImageNative(Img, hdc, x, y, r)
    End Function
    <DllImport("PVW32Lt.dll")> Friend Function PVGetDLLVersion() As Integer
    End Function
    ''' <summary>
    ''' pImgInfo must have had Initialize called so its Info arrays marshal; Size and ImageIndex are
    ''' passed as separate arguments.
    ''' </summary>
    <DllImport("PVW32Lt.dll")> Friend Function PVGetImageInfo( _
   ByVal Img As Integer, _
   ByRef pImgInfo As LPPVImageInfo, _
   ByVal Size As Integer, _
   ByVal ImageIndex As Integer) As Integer
    End Function
    <DllImport("PVW32Lt.dll")> Friend Function PVGetMemoryOptions( _
  ByRef MemoryOptions As LPPVMemoryOptions, _
  ByVal Size As Integer) As Integer
    End Function
    ''' <summary>
    ''' Img is ByRef so the DLL can write the new handle back; filename is marshaled as an ANSI
    ''' string, the DllImport default when no CharSet is given.
    ''' </summary>
    <DllImport("PVW32Lt.dll")> Friend Function PVOpenImage( _
   ByRef Img As Integer, _
   ByVal filename As String, _
   ByRef pImgInfo As LPPVImageInfo, _
   ByVal Size As Integer) As Integer
    End Function
    ''' <summary>
    ''' lpTProgressProc is marshaled as a function pointer built from the delegate; TProgressProc
    ''' matches its signature.
    ''' </summary>
    <DllImport("PVW32Lt.dll")> Friend Function PVReadImage( _
    ByVal Img As Integer, _
    ByVal hdc As Integer, _
    ByVal x As Integer, _
    ByVal y As Integer, _
    ByVal lpTProgressProc As ProgressProcDelegate, _
    ByVal AppSpecific As Integer, _
    ByVal ImageIndex As Integer) As Integer
    End Function
    <DllImport("PVW32Lt.dll")> Friend Function PVSetBkHandle(ByVal Img As Integer, ByVal BkHandle As Integer) As Integer
    End Function
    <DllImport("PVW32Lt.dll")> Friend Function PVSetMaxDIBSize(ByVal Img As Integer, ByVal Size As Integer) As Integer
    End Function
    ''' <summary>
    ''' Unlike PVGetMemoryOptions, this call declares no separate Size argument.
    ''' </summary>
    <DllImport("PVW32Lt.dll")> Friend Function PVSetMemoryOptions( _
   ByRef MemoryOptions As LPPVMemoryOptions) As Integer
    End Function
    <DllImport("PVW32Lt.dll")> Friend Function PVSetStretchParameters(ByVal Img As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal Mode As Integer) As Integer
    End Function
    <DllImport("PVW32Lt.dll")> Friend Function PVSetBWColors(ByVal Img As Integer, ByVal Black As Integer, ByVal White As Integer) As Integer
    End Function

End Module

''' <summary>
''' Declares Win32 GDI region and object functions, with every handle typed as a 32-bit Integer.
''' </summary>
Module DeclareAPI

    'Window API - START'
    <DllImport("gdi32.dll")>
    Friend Function GetClipRgn(ByVal hDc As Integer, ByVal hRgn As Integer) As Integer
    End Function
    ''' <summary>
    ''' GDI copies the region, so the caller still owns hRgn and must delete it; passing 0 removes
    ''' clipping from the device context.
    ''' </summary>
    <DllImport("gdi32.dll")>
    Friend Function SelectClipRgn(ByVal hDc As Integer, ByVal hRgn As Integer) As Integer
    End Function
    ''' <summary>
    ''' Includes the left and top edges but excludes the right and bottom edges; the returned handle
    ''' must be freed with DeleteObject.
    ''' </summary>
    <DllImport("gdi32.dll")> Friend Function CreateRectRgn(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer) As Integer
    End Function
    ''' <summary>
    ''' Returns the object of the same type that was selected before; selecting it back restores the
    ''' device context.
    ''' </summary>
    <DllImport("gdi32.dll")> Friend Function SelectObject(ByVal hDc As Integer, ByVal hObject As Integer) As Integer
    End Function
    ''' <summary>
    ''' Returns nonzero on success; do not delete an object while it is still selected into a device
    ''' context.
    ''' </summary>
    <DllImport("gdi32.dll")> Friend Function DeleteObject(ByVal hObject As Integer) As Integer
    End Function
    Friend Function GetStockObject(ByVal nIndex As Integer) As Integer
        Dim res As Integer
        Return res
    End Function
    'Window API - END'

End Module
