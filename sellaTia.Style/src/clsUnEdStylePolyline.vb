Imports System.Drawing.Drawing2D

Imports sellaTia.TypeLib

''' <summary>
''' Style of an open polyline: points and a pen, with no brush.
''' </summary>
Public Class clsUnEdStylePolyline
    Private _mPosition As Int32
    Private _mPointArray() As Point
    Private _mPen As IPen

    Sub New()
        Me._mPosition = 0
        ' Starts as an empty array, not Nothing, so Length is 0.
        ReDim Me._mPointArray(-1)
        ' Default pen is a solid blue line of width 1.
        Me._mPen = New clsPen(DashStyle.Solid, 1, Drawing.Color.Blue)
    End Sub

    ''' <summary>
    ''' Represents the position of the start point relative to the origin
    ''' </summary>
    Public Property Position As Int32
        Get
            Return Me._mPosition
        End Get
        Set(value As Int32)
            Me._mPosition = value
        End Set
    End Property

    ''' <summary>
    ''' An array that represents, each point that will be paint into the matrtix
    ''' </summary>
    Public Property PointArray As Point()
        Get
            Return Me._mPointArray
        End Get
        Set(value As Point())
            Me._mPointArray = value
        End Set
    End Property

    ''' <summary>
    ''' Represents the pen that will draw the shape into the matrix
    ''' </summary>
    Public Property Pen As IPen
        Get
            Return Me._mPen
        End Get
        Set(value As IPen)
            Me._mPen = value
        End Set
    End Property


End Class
