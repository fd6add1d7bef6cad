''' <summary>
''' Five point positions numbered from zero; Centre is listed last, so it holds 4.
''' </summary>
Public Enum enUnEdPointPosition
    Left
    Top
    Right
    Bottom
    Centre
End Enum
