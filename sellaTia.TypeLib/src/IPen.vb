''' <summary>
''' Outline settings of edge and region styles; GetPen builds the matching System.Drawing Pen.
''' </summary>
Public Interface IPen
    Property DashStyle As DashStyle
    Property Width As Single
    Property LineCap As LineCap
    Property LineJoin As LineJoin
    Property Color As IColor
    Property DashPattern As List(Of Single)
    Property CompoundArray As List(Of Single)
    Sub Copy(obj As IPen)
    Function GetPen() As Pen
End Interface
