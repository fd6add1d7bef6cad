''' <summary>
''' Exposes the module-wide calculator and factory, which every instance shares and each
''' construction replaces.
''' </summary>
Public Class Profile

  Public Sub New()
    ' Earlier Profile instances then also return these new objects.
    GlobalConstructor()
  End Sub

  Public ReadOnly Property Calculation() As clsCalc
    Get
      Return Calc
    End Get
  End Property

  Public ReadOnly Property Factory() As clsFactory
    Get
      Return Fact
    End Get
  End Property
End Class
