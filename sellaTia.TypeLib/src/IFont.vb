''' <summary>
''' Text appearance used by text styles; GetFont builds a Font for the given scale rate, and
''' Alignment and LineAlignment are StringFormat values.
''' </summary>
Public Interface IFont
    Property Name As String
    Property Size As Single
    Property Bold As Boolean
    Property Italic As Boolean
    Property Underline As Boolean
    Property Strikeout As Boolean
    Property Color As IColor
    Property Orientation As Single
    Property Alignment As StringAlignment
    Property LineAlignment As StringAlignment
    Sub Copy(obj As IFont)
    Function GetFont(ScaleRate As Double) As Font
End Interface
