''' <summary>
''' Three pointer head styles; Bottom comes first, so it is the default value 0.
''' </summary>
Public Enum enUnEdPointerHeadStyle
    Bottom
    Top
    Centre
End Enum
