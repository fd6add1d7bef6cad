Public Interface IGraphicObjectStyle
    ReadOnly Property FeatureType As enumFeatureType
    Sub Copy(obj As IGraphicObjectStyle)
End Interface

''' <summary> unEdEdgeStyle names a line style of the style library, empty for none. </summary>
Public Interface IGraphicObjectEdgeStyle
    Inherits IGraphicObjectStyle
    Property Pen As IPen
    Property unEdEdgeStyle As String
End Interface

Public Interface IGraphicObjectRegionStyle
    Inherits IGraphicObjectStyle
    Property Pen As IPen
    Property Brush As IBrush
    Property Diameter As Single
End Interface

''' <summary>
''' A point is drawn like a small region of the given diameter; unEdPointStyle names a mark of the
''' style library, empty for none.
''' </summary>
Public Interface IGraphicObjectPointStyle
    Inherits IGraphicObjectRegionStyle
    Property unEdPointStyle As String
End Interface

Public Interface IGraphicObjectTextStyle
    Inherits IGraphicObjectStyle
    Property Font As IFont
    Property Text As String
    Property Offset As PointF
End Interface
