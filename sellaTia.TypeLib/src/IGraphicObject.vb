''' <summary>
''' The geometry of a feature: its vertexes, and further parts such as the inner rings of a region.
''' </summary>
Public Interface IGraphicObject
    ReadOnly Property Type As enumGraphicObjectType
    Property Vertexes As List(Of unEdPoint)
    Property Vertex(Index As Integer) As unEdPoint
    ReadOnly Property NumberOfVertexes As Integer
    Sub VertexAdd(value As unEdPoint)
    Sub VertexRemove(index As Integer)
    ReadOnly Property Extends As IExtends
    Sub ExtendsRefresh()
    ReadOnly Property NumberOfParts As Integer
    Property Part(index As Integer) As IGraphicObject
    Sub PartAdd(value As IGraphicObject)
    Sub PartRemove(index As Integer)
    Sub Copy(obj As IGraphicObject)
End Interface
