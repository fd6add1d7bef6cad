''' <summary>
''' One line of a multiline, offset from its axis.
''' </summary>
Public Class clsUnEdStyleWithLine
    Private _mName As String
    Private _mAxisSeparation As Int32

    Sub New()
        Me._mName = ""
        ' Default separation is Int32.MaxValue; adding to it overflows.
        Me._mAxisSeparation = Int32.MaxValue
    End Sub

    ''' <summary>
    ''' Represents the multiline's name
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
    ''' Represents the separation between the multiline and its axis
    ''' </summary>
    Public Property AxisSeparation As Int32
        Get
            Return Me._mAxisSeparation
        End Get
        Set(value As Int32)
            Me._mAxisSeparation = value
        End Set
    End Property
End Class
