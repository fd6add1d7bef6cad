''' <summary>
''' Colour channels plus alpha, shared by pens, brushes and fonts; GetColor and SetColor convert to
''' and from Color.
''' </summary>
Public Interface IColor
    Property Red As Integer
    Property Green As Integer
    Property Blue As Integer
    Property Alpha As Integer
    Sub Copy(obj As IColor)
    Function GetColor() As Color
    Sub SetColor(value As Color)
    Sub SetColor(win32value As Integer)
End Interface
