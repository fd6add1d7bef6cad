''' <summary>
''' Four text positions, numbered from zero, so Left is 0 and Bottom is 3.
''' </summary>
Public Enum enUnEdMarkTextPosition
    Left
    Right
Top
Bottom
End Enum
