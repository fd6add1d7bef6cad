''' <summary>
''' A vertex: map coordinates X, Y and a height Z.
''' </summary>
<Serializable()>
Public Class unEdPoint
    Public Property X As Double
    Public Property Y As Double
    Public Property Z As Double

    Public Sub New()
    End Sub

    Public Sub New(x As Double, y As Double, z As Double)
        Me.X = x
        Me.Y = y
        Me.Z = z
    End Sub

    Public Sub New(p As unEdPoint)
        Copy(p)
    End Sub

    Public Sub Copy(p As unEdPoint)
        X = p.X
        Y = p.Y
        Z = p.Z
    End Sub

    ''' <summary>Two points with the same coordinates are equal.</summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        Dim p As unEdPoint = TryCast(obj, unEdPoint)
        Return p IsNot Nothing AndAlso p.X = X AndAlso p.Y = Y AndAlso p.Z = Z
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return (X, Y, Z).GetHashCode
    End Function
End Class
