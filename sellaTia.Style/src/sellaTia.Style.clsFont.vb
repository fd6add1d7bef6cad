' Describes a text font by value (family name, size, style flags, colour, orientation and
' alignments) and turns it into a GDI+ Font on demand. Nothing is cached: GetFont builds a new
' pixel-sized Font on every call from the stored fields and a scale factor, and returns Nothing
' when the text would be too small. A family name that cannot be resolved falls back to the first
' installed family. Copy takes over every field, copying the colour's value rather than sharing
' the colour object.
Imports System
Imports System.Drawing
Imports System.Drawing.Text
Imports System.Drawing.Drawing2D
Imports sellaTia.TypeLib

Public Class clsFont
    Implements IFont
    ' implementiert unEd.TypeLib.IFont
    Private _mName As String
    Private _mSize As Single
    Private _mBold, _mItalic As Boolean
    Private _mUnderline As Boolean
    Private _mStrikeout As Boolean
    Private _mColor As IColor
    Private _mOrientation As Single
    Private _mAlignment As StringAlignment
    Private _mLineAlignment As StringAlignment

    Private _mFont As Font = Nothing
#Region "constructor"
    Public Sub New()
        ' The default family name comes from unEdService.GetLanguageCorrectTextOfItem, with size 5
        ' and black text.
        Me.New(unEdService.GetLanguageCorrectTextOfItem("unEd.names.font_family"), 5.0F, System.Drawing.Color.Black)
    End Sub
    Public Sub New(font_family_name As String, text_size As Single)
        Me.New(font_family_name, text_size, System.Drawing.Color.Black)
    End Sub
    Public Sub New(font_family_name As String, text_size As Single, text_color As Color)
        MyClass._mName = font_family_name
        MyClass._mSize = text_size
        MyClass._mBold = False
        MyClass._mItalic = False
        MyClass._mUnderline = False
        MyClass._mStrikeout = False
        ' The colour is wrapped in a fresh clsColor, which keeps the alpha of text_color;
        ' Color.Black is opaque.
        MyClass._mColor = New clsColor(text_color)
        MyClass._mOrientation = 0
        MyClass._mAlignment = StringAlignment.Near
        MyClass._mLineAlignment = StringAlignment.Near
    End Sub
#End Region

    ''' <summary> Copy(obj As IFont) </summary>
    Public Sub Copy(obj As sellaTia.TypeLib.IFont) Implements sellaTia.TypeLib.IFont.Copy
        If obj IsNot Nothing Then
            With DirectCast(obj, IFont)
                MyClass._mName = .Name
                MyClass._mSize = .Size
                MyClass._mBold = .Bold
                MyClass._mItalic = .Italic
                MyClass._mUnderline = .Underline
                MyClass._mStrikeout = .Strikeout
                ' The colour is copied into this object's own clsColor so the two fonts do not
                ' share it. A Nothing colour on the source leaves the current one unchanged.
                If MyClass._mColor Is Nothing Then
                    MyClass._mColor = New clsColor()
                End If
                MyClass._mColor.Copy(.Color)
                MyClass._mOrientation = .Orientation
                MyClass._mAlignment = .Alignment
                MyClass._mLineAlignment = .LineAlignment
            End With
        End If
    End Sub

#Region "properties"
    ''' <summary> Name As String </summary>
    Public Property Name() As String Implements sellaTia.TypeLib.IFont.Name
        Get
            Return MyClass._mName
        End Get
        Set(value As String)
            MyClass._mName = value
        End Set
    End Property
    ''' <remarks>
    ''' modifizieren wenn geändert!!!
    ''' </remarks>
    ''' <summary> Size As Single </summary>
    Public Property Size() As Single Implements sellaTia.TypeLib.IFont.Size
        Get
            Return MyClass._mSize
        End Get
        Set(value As Single)
            MyClass._mSize = value
        End Set
    End Property
    ''' <summary> Bold As Boolean </summary>
    Public Property Bold() As Boolean Implements sellaTia.TypeLib.IFont.Bold
        Get
            Return MyClass._mBold
        End Get
        Set(value As Boolean)
            MyClass._mBold = value
        End Set
    End Property
    ''' <summary> Italic As Boolean </summary>
    Public Property Italic() As Boolean Implements sellaTia.TypeLib.IFont.Italic
        Get
            Return MyClass._mItalic
        End Get
        Set(value As Boolean)
            MyClass._mItalic = value
        End Set
    End Property
    ''' <summary> Underline As Boolean </summary>
    Public Property Underline() As Boolean Implements sellaTia.TypeLib.IFont.Underline
        Get
            Return MyClass._mUnderline
        End Get
        Set(value As Boolean)
            MyClass._mUnderline = value
        End Set
    End Property
    ''' <summary> Strikeout As Boolean </summary>
    Public Property Strikeout() As Boolean Implements sellaTia.TypeLib.IFont.Strikeout
        Get
            Return MyClass._mStrikeout
        End Get
        Set(value As Boolean)
            MyClass._mStrikeout = value
        End Set
    End Property
    ''' <summary> Color As IColor </summary>
    Public Property Color() As IColor Implements sellaTia.TypeLib.IFont.Color
        Get
            Return MyClass._mColor
        End Get
        Set(value As IColor)
            ' Unlike Copy, the setter keeps the given object, so later changes to that object show
            ' up here.
            MyClass._mColor = value
        End Set
    End Property
    ''' <summary> Orientation As Single </summary>
    Public Property Orientation() As Single Implements sellaTia.TypeLib.IFont.Orientation
        Get
            ' Orientation and the two alignments are only stored here; GetFont does not use them.
            Return MyClass._mOrientation
        End Get
        Set(value As Single)
            MyClass._mOrientation = value
        End Set
    End Property
    ''' <summary> Alignment As StringAlignment </summary>
    Public Property Alignment() As StringAlignment Implements sellaTia.TypeLib.IFont.Alignment
        Get
            Return MyClass._mAlignment
        End Get
        Set(value As StringAlignment)
            MyClass._mAlignment = value
        End Set
    End Property
    ''' <summary> LineAlignment As StringAlignment </summary>
    Public Property LineAlignment() As StringAlignment Implements sellaTia.TypeLib.IFont.LineAlignment
        Get
            Return MyClass._mLineAlignment
        End Get
        Set(value As StringAlignment)

            MyClass._mLineAlignment = value
        End Set
    End Property
#End Region

    ''' <summary> GetFont As Font </summary>
    Public Function GetFont(ByVal ScaleRate As Double) As Font Implements sellaTia.TypeLib.IFont.GetFont
        Dim font_Style As FontStyle = FontStyle.Regular


        ' Each style flag is ORed in, so Bold and Italic together give FontStyle.Bold Or
        ' FontStyle.Italic.
        If MyClass._mBold Then font_Style = (font_Style Or FontStyle.Bold)
        If MyClass._mItalic Then font_Style = (font_Style Or FontStyle.Italic)
        If MyClass._mStrikeout Then font_Style = (font_Style Or FontStyle.Strikeout)
        If MyClass._mUnderline Then font_Style = (font_Style Or FontStyle.Underline)

        ' Size is scaled by 100 and by ScaleRate to a pixel size. For example, Size 5 at ScaleRate
        ' 0.02 gives 10 px, while ScaleRate 0.005 gives 2.5 px and the method returns Nothing.
        Dim nEmSize As Single = Convert.ToSingle((ScaleRate * (100 * MyClass._mSize)))
        If nEmSize > 3 Then
            Dim fontfam As FontFamily = GetFontFamily(MyClass._mName)
            ' The pixel size is multiplied by the family's line spacing over its em height, so the
            ' requested size sets the line height rather than the em. A family with spacing 2355
            ' and em 2048 turns 10 px into about 11.5 px.
            nEmSize = (nEmSize * CSng(fontfam.GetLineSpacing(FontStyle.Regular) / fontfam.GetEmHeight(FontStyle.Regular)))
            ' A new Font is returned on each call; the caller owns it, and nothing here disposes
            ' it.
            Return New Font(fontfam, nEmSize, font_Style, GraphicsUnit.Pixel)
        End If
        ' Callers must handle Nothing for sizes of 3 px or less.
        Return Nothing
    End Function
    Private Function GetFontFamily(fontFamilyName As String) As FontFamily
        Try
            ' The FontFamily constructor throws for a name that is not installed. The Catch then
            ' returns the first installed family instead of failing.
            Return New FontFamily(fontFamilyName)
        Catch ex As Exception
            ' Rückgabe des 1. auf dem System verfügbaren InstalledFont
            Dim fonts As New InstalledFontCollection()
            Return fonts.Families(0)
        End Try
    End Function
End Class
