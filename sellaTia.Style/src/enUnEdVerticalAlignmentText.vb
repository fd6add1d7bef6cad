''' <summary>
''' Three vertical text alignments; Bottom comes first, so an unassigned field holds it.
''' </summary>
Public Enum enUnEdVerticalAlignmentText
    Bottom
    Top
    Center
End Enum
