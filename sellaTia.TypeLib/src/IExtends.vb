''' <summary>
''' Bounding rectangle of a geometry or of a table, in map coordinates.
''' </summary>
Public Interface IExtends
    Property Xmin As Double
    Property Ymin As Double
    Property Xmax As Double
    Property Ymax As Double
    Sub Copy(obj As IExtends)
End Interface
