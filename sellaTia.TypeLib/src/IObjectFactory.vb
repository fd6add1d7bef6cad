''' <summary>
''' The main program's factory, through which plug-ins create features, tables, geometry and styles.
''' </summary>
Public Interface IObjectFactory
    ''' <summary>
    ''' Plug-ins build every object here, and each overload takes a few starting values of the
    ''' interface it returns.
    ''' </summary>
    Function GetNewBrush() As IBrush
    Function GetNewBrush(BrushType As enumBrushType) As IBrush
    Function GetNewBrush(ForeColor As Color) As IBrush
    Function GetNewBrush(BrushType As enumBrushType, ForeColor As Color, BackgroundColor As Color, HatchStyle As HatchStyle) As IBrush
    Function GetNewColor() As IColor
    Function GetNewColor(Red As Integer, Green As Integer, Blue As Integer) As IColor
    Function GetNewColor(Red As Integer, Green As Integer, Blue As Integer, Alpha As Integer) As IColor
    Function GetNewExtends() As IExtends
    Function GetNewExtends(MinX As Double, MinY As Double, MaxX As Double, MaxY As Double) As IExtends
    ''' <summary>
    ''' These extends span the given vertexes; their Z values play no part, as IExtends keeps only X
    ''' and Y.
    ''' </summary>
    Function GetNewExtends(ListOfPoints As List(Of unEdPoint)) As IExtends
    Function GetNewFeature(GraphicObjectType As enumGraphicObjectType) As IFeature
    ''' <summary>
    ''' These overloads take an existing geometry instead of a type; index and id fill
    ''' IFeature.Index and sellaTiaID.
    ''' </summary>
    Function GetNewFeature(GraphicObject As IGraphicObject) As IFeature
    Function GetNewFeature(GraphicObject As IGraphicObject, index As Integer, id As String) As IFeature
    ''' <summary>
    ''' The two-argument overload gives no position along the target feature; use the three-argument
    ''' one when the link needs FeatureAddress.
    ''' </summary>
    Function GetNewFeatureConnection(FeatureTableName As String, FeatureObjectID As String) As IFeatureConnection
    Function GetNewFeatureConnection(FeatureTableName As String, FeatureObjectID As String, FeatureAddress As Single) As IFeatureConnection
    ''' <summary>
    ''' WithDatabase is True unless passed; Name is the value connections store as their
    ''' FeatureTable.
    ''' </summary>
    Function GetNewFeatureTable(FeatureType As enumFeatureType, Name As String, Optional WithDatabase As Boolean = True) As IFeatureTable
    Function GetNewFeatureTable(FeatureType As enumFeatureType, Optional WithDatabase As Boolean = True) As IFeatureTable
    Function GetNewGraphicObject(GraphicObjectType As enumGraphicObjectType) As IGraphicObject
    Function GetNewGraphicObject(GraphicObjectType As enumGraphicObjectType, ListOfPoints As List(Of unEdPoint)) As IGraphicObject
    ''' <summary>
    ''' A style can be asked for by feature type or by geometry type;
    ''' IGraphicObjectStyle.FeatureType shows which kind came back.
    ''' </summary>
    Function GetNewGraphicObjectStyle(FeatureType As enumFeatureType) As IGraphicObjectStyle
    Function GetNewGraphicObjectStyle(GraphicObjectType As enumGraphicObjectType) As IGraphicObjectStyle
    Function GetNewFont() As IFont
    Function GetNewFont(FontFamilyName As String, Size As Single) As IFont
    Function GetNewFont(FontFamilyName As String, Size As Single, Color As Color) As IFont
    Function GetNewPen() As IPen
    Function GetNewPen(DashStyle As DashStyle, Width As Single) As IPen
    Function GetNewPen(DashStyle As DashStyle, Width As Single, Color As Color) As IPen
End Interface
