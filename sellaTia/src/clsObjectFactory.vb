''' <summary>
''' object factory, creating new instance of library classes
''' </summary>
Friend Class clsObjectFactory
    Implements TypeLib.IObjectFactory


#Region "brush"

    ''' <summary>
    ''' Every method returns a new instance and keeps nothing. The concrete classes are Friend, so
    ''' outside this assembly they are used through the TypeLib interfaces returned here.
    ''' </summary>
    Public Function GetNewBrush() As TypeLib.IBrush Implements TypeLib.IObjectFactory.GetNewBrush

        Return New Style.clsBrush

    End Function

    ''' <summary>
    ''' Visual Basic picks the overload by argument type: an enumBrushType value binds here, a
    ''' System.Drawing.Color binds to the next one, and no call mixes the two.
    ''' </summary>
    Public Function GetNewBrush(ByVal BrushType As TypeLib.enumBrushType) As TypeLib.IBrush Implements TypeLib.IObjectFactory.GetNewBrush

        Return New Style.clsBrush(BrushType)

    End Function

    Public Function GetNewBrush(ByVal ForeColor As System.Drawing.Color) As TypeLib.IBrush Implements TypeLib.IObjectFactory.GetNewBrush

        Return New Style.clsBrush(ForeColor)

    End Function

    ''' <summary>
    ''' The four values go to the constructor in the same order and are not checked or adjusted at
    ''' this level.
    ''' </summary>
    Public Function GetNewBrush(ByVal BrushType As TypeLib.enumBrushType, ByVal ForeColor As System.Drawing.Color, ByVal BackgroundColor As System.Drawing.Color, ByVal HatchStyle As System.Drawing.Drawing2D.HatchStyle) As TypeLib.IBrush Implements TypeLib.IObjectFactory.GetNewBrush

        Return New Style.clsBrush(BrushType, ForeColor, BackgroundColor, HatchStyle)

    End Function

#End Region

#Region "color"

    Public Function GetNewColor() As TypeLib.IColor Implements TypeLib.IObjectFactory.GetNewColor

        Return New Style.clsColor

    End Function

    ''' <summary>
    ''' Red, Green and Blue are passed on as plain Integers with no range check here, so any limit
    ''' on them is applied by clsColor.
    ''' </summary>
    Public Function GetNewColor(ByVal Red As Integer, ByVal Green As Integer, ByVal Blue As Integer) As TypeLib.IColor Implements TypeLib.IObjectFactory.GetNewColor

        Return New Style.clsColor(Red, Green, Blue)

    End Function

    ''' <summary>
    ''' Differs from the three-channel overload only by Alpha, which is forwarded in fourth place.
    ''' </summary>
    Public Function GetNewColor(ByVal Red As Integer, ByVal Green As Integer, ByVal Blue As Integer, ByVal Alpha As Integer) As TypeLib.IColor Implements TypeLib.IObjectFactory.GetNewColor

        Return New Style.clsColor(Red, Green, Blue, Alpha)

    End Function

#End Region

#Region "extends"

    ''' <summary>
    ''' Gives the same empty box that clsGraphicObject starts with before any vertex is added.
    ''' </summary>
    Public Function GetNewExtends() As TypeLib.IExtends Implements TypeLib.IObjectFactory.GetNewExtends

        Return New clsExtends

    End Function

    ''' <summary>
    ''' The bounds are forwarded in MinX, MinY, MaxX, MaxY order; nothing here checks that MinX is
    ''' at most MaxX or MinY at most MaxY.
    ''' </summary>
    Public Function GetNewExtends(ByVal MinX As Double, ByVal MinY As Double, ByVal MaxX As Double, ByVal MaxY As Double) As TypeLib.IExtends Implements TypeLib.IObjectFactory.GetNewExtends

        Return New clsExtends(MinX, MinY, MaxX, MaxY)

    End Function

    ''' <summary>
    ''' Builds the box straight from the given points, with none of the orientation or spacing
    ''' clean-up that clsGraphicObject runs before it builds its extends this way.
    ''' </summary>
    Public Function GetNewExtends(ByVal ListOfPoints As List(Of TypeLib.unEdPoint)) As TypeLib.IExtends Implements TypeLib.IObjectFactory.GetNewExtends

        Return New clsExtends(ListOfPoints)

    End Function

#End Region

#Region "feature/graphic object"

    Public Function GetNewFeature(ByVal GraphicObjectType As TypeLib.enumGraphicObjectType) As TypeLib.IFeature Implements TypeLib.IObjectFactory.GetNewFeature

        Return New clsFeature(GraphicObjectType)

    End Function

    Public Function GetNewFeature(ByVal GraphicObject As TypeLib.IGraphicObject) As TypeLib.IFeature Implements TypeLib.IObjectFactory.GetNewFeature

        Return New clsFeature(GraphicObject)

    End Function

    Public Function GetNewFeature(ByVal GraphicObject As TypeLib.IGraphicObject, ByVal index As Integer, ByVal id As String) As TypeLib.IFeature Implements TypeLib.IObjectFactory.GetNewFeature
        ' index and id reach clsFeature unchanged, with no range or format check.
        Return New clsFeature(GraphicObject, index, id)
    End Function

    Public Function GetNewFeatureConnection(ByVal FeatureTableName As String, ByVal FeatureObjectID As String) As TypeLib.IFeatureConnection Implements TypeLib.IObjectFactory.GetNewFeatureConnection

        Return New clsFeatureConnection(FeatureTableName, FeatureObjectID)

    End Function

    ''' <summary>
    ''' FeatureAddress is a Single and is forwarded as is; the shorter overload simply leaves it
    ''' out.
    ''' </summary>
    Public Function GetNewFeatureConnection(ByVal FeatureTableName As String, ByVal FeatureObjectID As String, ByVal FeatureAddress As Single) As TypeLib.IFeatureConnection Implements TypeLib.IObjectFactory.GetNewFeatureConnection

        Return New clsFeatureConnection(FeatureTableName, FeatureObjectID, FeatureAddress)

    End Function

    ''' <summary>
    ''' GetNewTable takes Name before FeatureType, the reverse of this signature. WithDatabase is
    ''' True unless the caller passes False.
    ''' </summary>
    Public Function GetNewFeatureTable(ByVal FeatureType As TypeLib.enumFeatureType, ByVal Name As String, Optional ByVal WithDatabase As Boolean = True) As TypeLib.IFeatureTable Implements TypeLib.IObjectFactory.GetNewFeatureTable

        ' Visual Basic fills in optional arguments at the call site, so a caller using a
        ' TypeLib.IObjectFactory reference gets the default declared on the interface member.
        Return unEdFeatures.GetNewTable(Name, FeatureType, WithDatabase)

    End Function

    ''' <summary>
    ''' Same as the named overload with Name passed as Nothing.
    ''' </summary>
    Public Function GetNewFeatureTable(ByVal FeatureType As TypeLib.enumFeatureType, Optional ByVal WithDatabase As Boolean = True) As TypeLib.IFeatureTable Implements TypeLib.IObjectFactory.GetNewFeatureTable

        ' A call with only a feature type, or with a feature type and a Boolean, binds here, since
        ' the other overload needs a String name in second place.
        Return unEdFeatures.GetNewTable(Nothing, FeatureType, WithDatabase)

    End Function

    ''' <summary>
    ''' The new object holds the default unit shape for its type, e.g. three vertexes for an Edge
    ''' and two for a LobCircle; None gets no vertexes.
    ''' </summary>
    Public Function GetNewGraphicObject(ByVal GraphicObjectType As TypeLib.enumGraphicObjectType) As TypeLib.IGraphicObject Implements TypeLib.IObjectFactory.GetNewGraphicObject

        ' Point and Text get one vertex at (0, 0, 0) and a Region the triangle (1, 1), (-1, -1),
        ' (1, -1). No clean-up runs, and the extends stay the empty default rather than covering
        ' these vertexes.
        Return New clsGraphicObject(GraphicObjectType)

    End Function

    ''' <summary>
    ''' The list is copied, not kept. Region points may be reversed and close neighbours removed for
    ''' Edge, Region and LobCurve. LobEllipse and LobCircle are cut to their first two points.
    ''' </summary>
    Public Function GetNewGraphicObject(ByVal GraphicObjectType As TypeLib.enumGraphicObjectType, ByVal ListOfPoints As List(Of TypeLib.unEdPoint)) As TypeLib.IGraphicObject Implements TypeLib.IObjectFactory.GetNewGraphicObject

        ' The list must not be Nothing, because the constructor calls ToArray on it. The extends
        ' are built only after the point clean-up, so they cover the points that remain.
        Return New clsGraphicObject(GraphicObjectType, ListOfPoints)

    End Function

    Public Function GetNewGraphicObjectStyle(ByVal FeatureType As TypeLib.enumFeatureType) As TypeLib.IGraphicObjectStyle Implements TypeLib.IObjectFactory.GetNewGraphicObjectStyle

        ' Bound when the argument is an enumFeatureType; the next overload takes an
        ' enumGraphicObjectType, so the two cannot be confused at the call.
        Return unEdGraphicObject.CreateNewGraphicObjectStyle(FeatureType)

    End Function

    Public Function GetNewGraphicObjectStyle(ByVal GraphicObjectType As TypeLib.enumGraphicObjectType) As TypeLib.IGraphicObjectStyle Implements TypeLib.IObjectFactory.GetNewGraphicObjectStyle

        Return unEdGraphicObject.CreateNewGraphicObjectStyle(GraphicObjectType)

    End Function

#End Region

#Region "font"

    Public Function GetNewFont() As TypeLib.IFont Implements TypeLib.IObjectFactory.GetNewFont

        Return New Style.clsFont

    End Function

    ''' <summary>
    ''' FontFamilyName and Size are forwarded unchanged, and no check on the family name or size is
    ''' made here.
    ''' </summary>
    Public Function GetNewFont(ByVal FontFamilyName As String, ByVal Size As Single) As TypeLib.IFont Implements TypeLib.IObjectFactory.GetNewFont

        Return New Style.clsFont(FontFamilyName, Size)

    End Function

    Public Function GetNewFont(ByVal FontFamilyName As String, ByVal Size As Single, ByVal Color As System.Drawing.Color) As TypeLib.IFont Implements TypeLib.IObjectFactory.GetNewFont

        Return New Style.clsFont(FontFamilyName, Size, Color)

    End Function

#End Region

#Region "pen"

    Public Function GetNewPen() As TypeLib.IPen Implements TypeLib.IObjectFactory.GetNewPen

        Return New Style.clsPen

    End Function

    ''' <summary>
    ''' DashStyle is the System.Drawing.Drawing2D enumeration, and Width is a Single passed through
    ''' as is.
    ''' </summary>
    Public Function GetNewPen(ByVal DashStyle As System.Drawing.Drawing2D.DashStyle, ByVal Width As Single) As TypeLib.IPen Implements TypeLib.IObjectFactory.GetNewPen

        Return New Style.clsPen(DashStyle, Width)

    End Function

    ''' <summary>
    ''' Same as the previous overload with a System.Drawing.Color added in third place.
    ''' </summary>
    Public Function GetNewPen(ByVal DashStyle As System.Drawing.Drawing2D.DashStyle, ByVal Width As Single, ByVal Color As System.Drawing.Color) As TypeLib.IPen Implements TypeLib.IObjectFactory.GetNewPen

        Return New Style.clsPen(DashStyle, Width, Color)

    End Function

#End Region


End Class
