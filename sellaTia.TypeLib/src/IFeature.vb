''' <summary>
''' One record of a feature table: its attribute row, geometry, style and network connections.
''' </summary>
Public Interface IFeature
    ReadOnly Property DataRow As DataRow
    ReadOnly Property Parent As IFeatureTable
    ReadOnly Property Index As Integer
    Property sellaTiaID As String
    Property GraphicObject As IGraphicObject
    Property Style As IGraphicObjectStyle
    Property SubType As Integer
    Property Selected As Boolean
    Property Enabled As Boolean
    Property FromConnection As IFeatureConnection
    Property ToConnection As IFeatureConnection
    Sub Copy(obj As IFeature)
End Interface
