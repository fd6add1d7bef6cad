''' <summary>
''' Three pointer line styles numbered from zero; Vertical is the default value 0.
''' </summary>
Public Enum enUnEdPointerLineStyle
    Vertical
    Horizontal
    Oblic
End Enum
