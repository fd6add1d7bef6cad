' Plain data holders describe drawing styles: a circle with position, radius, origin, pen and
' brush; a definition that groups an origin with lists of circles, shapes and polylines; and a
' line with name, font colour, pen and a list of marks. Every constructor fills in defaults so
' that no field starts as Nothing. Every property simply stores or returns the reference it is
' given, with no copying or checking. Pens and brushes come from clsPen and clsBrush, colours from
' clsColor.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports sellaTia.TypeLib

Public Class clsUnEdStyleCircle
    Private _mPosition As Integer
    Private _mRadius As Integer
    Private _mOrigin As Point

    Private _mPen As IPen
    Private _mBrush As IBrush

    ''' <summary>
    ''' Defaults are position 0, radius 5 at origin (0,0), a solid blue outline of width 1 and a
    ''' cross-hatch fill of blue on wheat.
    ''' </summary>
    Public Sub New()
        MyClass._mPosition = 0
        MyClass._mRadius = 5
        MyClass._mOrigin = New Point(0, 0)
        MyClass._mPen = New clsPen(DashStyle.Solid, 1.0F, Color.Blue)
        MyClass._mBrush = New clsBrush(enumBrushType.Hatched, Color.Blue, Color.Wheat, HatchStyle.Cross)
    End Sub

    Public Property Position() As Integer
        Get
            Return MyClass._mPosition
        End Get
        Set(value As Integer)
            MyClass._mPosition = value
        End Set
    End Property
    Public Property Radius() As Integer
        Get
            Return MyClass._mRadius
        End Get
        Set(value As Integer)
            ' There is no range check, so zero or negative radii are stored as given.
            MyClass._mRadius = value
        End Set
    End Property
    Public Property Origin() As Point
        Get
            Return MyClass._mOrigin
        End Get
        Set(value As Point)
            MyClass._mOrigin = value
        End Set
    End Property
    ''' <summary> Pen As IPen </summary>
    Public Property Pen() As IPen
        Get
            Return MyClass._mPen
        End Get
        Set(value As IPen)
            ' The pen object itself is kept, not copied, so one IPen instance assigned to several
            ' styles changes for all of them when it is changed through any one.
            MyClass._mPen = value
        End Set
    End Property
    ''' <summary> Brush As IBrush </summary>
    Public Property Brush() As IBrush
        Get
            Return MyClass._mBrush
        End Get
        Set(value As IBrush)
            MyClass._mBrush = value
        End Set
    End Property

End Class
Public Class clsUnEdStyleDefinition
    Private _mOrigin As Point
    Private _mCircleList As List(Of clsUnEdStyleCircle)
    Private _mShapeList As List(Of clsUnEdStyleShape)
    Private _mPolylineList As List(Of clsUnEdStylePolyline)

    ''' <summary>
    ''' The lists start empty, not Nothing. The setters below replace the list object itself, so a
    ''' list handed in stays shared with the caller.
    ''' </summary>
    Public Sub New()
        MyClass._mOrigin = New Point(0, 0)
        MyClass._mCircleList = New List(Of clsUnEdStyleCircle)
        MyClass._mShapeList = New List(Of clsUnEdStyleShape)
        MyClass._mPolylineList = New List(Of clsUnEdStylePolyline)
    End Sub

    Public Property Origin() As Point
        Get
            Return MyClass._mOrigin
        End Get
        Set(value As Point)
            MyClass._mOrigin = value
        End Set
    End Property
    ''' <summary> CircleList As List(Of clsUnEdStyleCircle) </summary>
    Public Property CircleList() As List(Of clsUnEdStyleCircle)
        Get
            Return MyClass._mCircleList
        End Get
        Set(value As List(Of clsUnEdStyleCircle))
            MyClass._mCircleList = value
        End Set
    End Property
    ''' <summary> ShapeList As List(Of clsUnEdStyleShape) </summary>
    Public Property ShapeList() As List(Of clsUnEdStyleShape)
        Get
            Return MyClass._mShapeList
        End Get
        Set(value As List(Of clsUnEdStyleShape))
            MyClass._mShapeList = value
        End Set
    End Property
    ''' <summary> PolylineList As List(Of clsUnEdStylePolyline) </summary>
    Public Property PolylineList() As List(Of clsUnEdStylePolyline)
        Get
            Return MyClass._mPolylineList
        End Get
        Set(value As List(Of clsUnEdStylePolyline))
            MyClass._mPolylineList = value
        End Set
    End Property

End Class
Public Class clsUnEdStyleLine
    Private _mName As String
    Private _mFontColor As IColor
    Private _mPen As IPen
    Private _mWithMark As List(Of clsUnEdStyleWithMark)

    Public Sub New()
        MyClass._mName = ""
        ' A parameterless clsColor is black with alpha 0, so the font colour starts fully
        ' transparent until it is set.
        MyClass._mFontColor = New clsColor()
        MyClass._mPen = New clsPen(DashStyle.Solid, 1.0F, Color.Blue)
        ' The mark list starts empty and, like the other lists, is handed out by reference, so
        ' callers add to it in place.
        MyClass._mWithMark = New List(Of clsUnEdStyleWithMark)
    End Sub
    Public Property Name() As String
        Get
            Return MyClass._mName
        End Get
        Set(value As String)
            MyClass._mName = value
        End Set
    End Property
    Public Property FontColor() As IColor
        Get
            Return MyClass._mFontColor
        End Get
        Set(value As IColor)
            MyClass._mFontColor = value
        End Set
    End Property
    ''' <summary> Pen As IPen </summary>
    Public Property Pen() As IPen
        Get
            Return MyClass._mPen
        End Get
        Set(value As IPen)
            MyClass._mPen = value
        End Set
    End Property
    ''' <summary> WithMark As List(Of clsUnEdStyleWithMark) </summary>
    Public Property WithMark() As List(Of clsUnEdStyleWithMark)
        Get
            Return MyClass._mWithMark
        End Get
        Set(value As List(Of clsUnEdStyleWithMark))
            MyClass._mWithMark = value
        End Set
    End Property

End Class
