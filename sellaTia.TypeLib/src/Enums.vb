''' <summary>
''' The numbers are stored in project files and databases, and 0 to 4 are the items of the
''' feature type lists, in this order.
''' </summary>
Public Enum enumFeatureType
    ftNonSpatial = 0
    Point = 1
    Edge = 2
    Region = 3
    enumText = 4
    Symbol = 5
End Enum

''' <summary>
''' Point types are 1 to 3, line types 4 to 6 and region types 7 to 9. The numbers are stored after
''' the WKB geometry, where 0 keeps the type the reader asked for.
''' </summary>
Public Enum enumGraphicObjectType
    None = 0
    POINT = 1
    enumMarker = 2
    enumText = 3
    UsekObjekt = 4
    LINESTRING3D = 5
    GRIP = 6
    enumPolygon = 7
    BOX = 8
    ELLIPSE = 9
    POLYGON_NOT_USED = 10
End Enum

Public Enum enumWorkingMode
    wmNoMode = 0
    ZoomIn = 11
    wmZoomOut = 12
    ZoomPan = 13
    wmInfo = 21
    InfoMeasure = 22
    wmSelect = 31
    SelectFeatureByPolygon = 32
    wmSelectBetween = 33
    wmSelectTreeUp = 34
    wmSelectTreeDown = 35
    unEdTurnThematicMapValue = 36
    SelectFeatureMove = 37
    wmAdd = 41
    unEdDeleteMode = 42
    wmEdit = 51
    unEd3dMode = 52
    unEdDTMapMode = 53
    wmEditReshape = 54
    wmEditLengthChange = 55
    wmEditInsertPoint = 56
    wmEditDeletePoint = 57
    EditVertex = 58
    GeomSplitPart = 59
    wmEditLineTrim = 101
    wmEditLineExtend = 102
    wmEditJoin = 103
    wmEditCut = 104
    SpecEditConnectBottom = 105
    SpecEditConnectLeft = 106
    SpecEditConnectRight = 107
    SpecEditConnectTop = 108
End Enum

''' <summary> Where a table's data come from; stored as a number with the table. </summary>
Public Enum enumDataSourceType
    dstNone = 0
    unEd = 1
    FILE = 2
    dstDATABASE = 3
    nonSpatial = 4
End Enum

''' <summary> Stored as a number in the style files. </summary>
Public Enum enumBrushType
    NoBrush = 0
    SolidColor = 1
    Hatched = 2
End Enum

''' <summary>
''' The project's model, stored as a number; the settings list shows these names in this order, so
''' the values run 0, 1, 2.
''' </summary>
Public Enum enumModelType
    mike1d = 0
    mike1dmike2d = 1
    mikeUrban = 2
End Enum

''' <summary> Modules of the licence key, passed to the licence check. </summary>
Public Enum enumLicenceType
    HVDSP_Expert
    Canalisation
    Water
End Enum
