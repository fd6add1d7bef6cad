''' <summary>
''' Fill of region and point styles; GetBrush builds the matching System.Drawing brush.
''' </summary>
Public Interface IBrush
    Event BrushDataChanged As DataChangedHandler
    Property Type As enumBrushType
    Property ForeColor As IColor
    Property BackColor As IColor
    Property HatchStyle As HatchStyle
    Sub Copy(obj As IBrush)
    Function GetBrush() As Brush
End Interface
