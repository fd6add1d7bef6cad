Imports System.Drawing.Drawing2D

Imports sellaTia.TypeLib

''' <summary>
''' Style of a filled shape: points drawn with a pen and filled with a brush.
''' </summary>
Public Class clsUnEdStyleShape
    Private _mPosition As Int32
    Private _mPointArray() As Point
    Private _mPen As IPen
    Private _mBrush As IBrush

    Sub New()
        Me._mPosition = 0
        ' ReDim to -1 gives an empty array rather than Nothing, so PointArray starts with Length
        ' 0.
        ReDim Me._mPointArray(-1)
        Me._mPen = New clsPen(DashStyle.Solid, 1, Drawing.Color.Blue)
        ' Default fill is a blue cross hatch on wheat.
        Me._mBrush = New clsBrush(enumBrushType.Hatched, Drawing.Color.Blue, Drawing.Color.Wheat, Drawing2D.HatchStyle.Cross)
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
            ' The caller's array is kept, not copied, and Nothing is accepted.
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

    ''' <summary>
    ''' Represents the brush thta will fill the shaoe
    ''' </summary>
    Public Property Brush As IBrush
        Get
            Return Me._mBrush
        End Get
        Set(value As IBrush)
            Me._mBrush = value
        End Set
    End Property

End Class
