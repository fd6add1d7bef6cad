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
End Class
