''' <summary>
''' A layer: a DataTable with one IFeature per row. Feature(id) finds a feature by its sellaTiaID.
''' </summary>
Public Interface IFeatureTable
    ''' <summary>
    ''' Connections store this value as their FeatureTable, and a feature compares it with that
    ''' value when its sellaTiaID changes.
    ''' </summary>
    Property Name As String
    Property Description As String
    ReadOnly Property DataSet As String
    ReadOnly Property FeatureType As enumFeatureType
    Property DataSourceName As String
    Property DataSourceType As enumDataSourceType
    ''' <summary>
    ''' A feature read from a row that holds no STYLE gets a copy of this style.
    ''' </summary>
    Property DefaultStyle As IGraphicObjectStyle
    ReadOnly Property DataTable As DataTable
    ReadOnly Property ColumnNames As String()
    ReadOnly Property RowCount As Integer
    ReadOnly Property Features As List(Of IFeature)
    ''' <summary>
    ''' Gives Nothing for an ID that no feature holds; clsFeature tests this before it rewrites
    ''' connections that name an old ID.
    ''' </summary>
    ReadOnly Property Feature(id As String) As IFeature
    ReadOnly Property Extends As IExtends
    Sub ExtendsRefresh()
    Sub FeatureAdd(ByRef feature As IFeature)
    Sub FeatureRemove(index As Integer)
    Sub ColumnAdd(column As DataColumn)
    Sub RowAdd(values As Dictionary(Of String, Object))
    Sub RowRemove(index As Integer)
    Function SelectFeatures(filter As String) As List(Of IFeature)
    Function SelectIndexes(filter As String) As List(Of Integer)
    Function SelectObjectIDs(filter As String) As List(Of String)
    Sub Copy(obj As IFeatureTable)
End Interface
