''' <summary>
''' One mark entry inside a multimark or multiline, with its own scale.
''' </summary>
Public Class clsUnEdStyleWithMark
    Private _mName As String
    Private _mCenter As Int32
    Private _mInterval As Int32
    Private _mScale As Single

    Sub New()
        Me._mName = ""
        Me._mCenter = 0
        ' Defaults to Int32.MaxValue; adding any positive value to it raises an overflow in
        ' checked arithmetic.
        Me._mInterval = Int32.MaxValue
        ' Single, so fractional scales such as 0.5 are allowed.
        Me._mScale = 1
    End Sub

    ''' <summary>
    ''' represents a name
    ''' </summary>
    Public Property Name As String
        Get
            Return Me._mName
        End Get
        Set(value As String)
            Me._mName = value
        End Set
    End Property

    ''' <summary>
    ''' Represents the center of counting
    ''' </summary>
    Public Property Center As Int32
        Get
            Return Me._mCenter
        End Get
        Set(value As Int32)
            Me._mCenter = value
        End Set
    End Property

    ''' <summary>
    ''' Represents the interval in which the mark is considered to fall within
    ''' </summary>
    Public Property Interval As Int32
        Get
            Return Me._mInterval
        End Get
        Set(value As Int32)
            Me._mInterval = value
        End Set
    End Property

    ''' <summary>
    ''' Represents the scale of the mark
    ''' </summary>
    Public Property Scale As Single
        Get
            Return Me._mScale
        End Get
        Set(value As Single)
            Me._mScale = value
        End Set
    End Property
End Class
