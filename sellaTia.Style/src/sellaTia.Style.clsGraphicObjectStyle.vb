Imports sellaTia.TypeLib

''' <summary>
''' The drawing style of a feature, one class a feature type. A region is an edge with a fill, and
''' a point a region of the given diameter, so each class takes over the members of the one before.
''' Copy takes from any style the members both have, pen, brush and font by value.
''' </summary>
Public Class clsGraphicObjectEdgeStyle
    Implements IGraphicObjectEdgeStyle

    ''' <summary>
    ''' Copy fills this pen through Pen.Copy instead of assigning the source's pen, so the reference
    ''' held here stays the same. If Pen is set to Nothing, Copy throws.
    ''' </summary>
    Public Property Pen As IPen = New clsPen Implements IGraphicObjectEdgeStyle.Pen
    Public Property unEdEdgeStyle As String = String.Empty Implements IGraphicObjectEdgeStyle.unEdEdgeStyle

    ''' <summary>
    ''' Each derived class overrides this, so a point style still reports Point when it is reached
    ''' through an edge-style reference.
    ''' </summary>
    Public Overridable ReadOnly Property FeatureType As enumFeatureType Implements IGraphicObjectStyle.FeatureType
        Get
            Return enumFeatureType.Edge
        End Get
    End Property

    ''' <summary>
    ''' If obj is Nothing or is not an edge style, such as a text style, the TypeOf test is False
    ''' and every member keeps its value.
    ''' </summary>
    Public Overridable Sub Copy(obj As IGraphicObjectStyle) Implements IGraphicObjectStyle.Copy
        If TypeOf obj Is IGraphicObjectEdgeStyle Then
            With CType(obj, IGraphicObjectEdgeStyle)
                Pen.Copy(.Pen)
                unEdEdgeStyle = .unEdEdgeStyle
            End With
        End If
    End Sub
End Class

Public Class clsGraphicObjectRegionStyle
    Inherits clsGraphicObjectEdgeStyle
    Implements IGraphicObjectRegionStyle

    Public Property Brush As IBrush = New clsBrush Implements IGraphicObjectRegionStyle.Brush
    Public Property Diameter As Single Implements IGraphicObjectRegionStyle.Diameter

    ''' <summary>
    ''' This maps the region interface's own Pen onto the inherited Pen, so both interface views
    ''' read and write the same object.
    ''' </summary>
    Private Property RegionPen As IPen Implements IGraphicObjectRegionStyle.Pen
        Get
            Return Pen
        End Get
        Set(value As IPen)
            Pen = value
        End Set
    End Property

    Public Overrides ReadOnly Property FeatureType As enumFeatureType
        Get
            Return enumFeatureType.Region
        End Get
    End Property

    ''' <summary>
    ''' The base copy runs first. A region copied from a plain edge style therefore takes Pen and
    ''' unEdEdgeStyle, but keeps its own Brush and Diameter.
    ''' </summary>
    Public Overrides Sub Copy(obj As IGraphicObjectStyle)
        MyBase.Copy(obj)
        If TypeOf obj Is IGraphicObjectRegionStyle Then
            Brush.Copy(CType(obj, IGraphicObjectRegionStyle).Brush)
            Diameter = CType(obj, IGraphicObjectRegionStyle).Diameter
        End If
    End Sub
End Class

Public Class clsGraphicObjectPointStyle
    Inherits clsGraphicObjectRegionStyle
    Implements IGraphicObjectPointStyle

    Public Property unEdPointStyle As String = String.Empty Implements IGraphicObjectPointStyle.unEdPointStyle

    Public Overrides ReadOnly Property FeatureType As enumFeatureType
        Get
            Return enumFeatureType.Point
        End Get
    End Property

    ''' <summary>
    ''' Copying from a region style fills pen, edge, brush and diameter, and leaves unEdPointStyle
    ''' unchanged.
    ''' </summary>
    Public Overrides Sub Copy(obj As IGraphicObjectStyle)
        MyBase.Copy(obj)
        If TypeOf obj Is IGraphicObjectPointStyle Then unEdPointStyle = CType(obj, IGraphicObjectPointStyle).unEdPointStyle
    End Sub
End Class

''' <summary>
''' This class does not inherit the edge hierarchy, so copying between it and an edge, region or
''' point style changes nothing.
''' </summary>
Public Class clsGraphicObjectTextStyle
    Implements IGraphicObjectTextStyle

    Public Property Font As IFont = New clsFont Implements IGraphicObjectTextStyle.Font
    Public Property Text As String = String.Empty Implements IGraphicObjectTextStyle.Text
    Public Property Offset As PointF Implements IGraphicObjectTextStyle.Offset

    Public ReadOnly Property FeatureType As enumFeatureType Implements IGraphicObjectStyle.FeatureType
        Get
            Return enumFeatureType.enumText
        End Get
    End Property

    ''' <summary>
    ''' Offset is a structure and is copied on assignment. The font is filled in place, as the pen
    ''' is above.
    ''' </summary>
    Public Sub Copy(obj As IGraphicObjectStyle) Implements IGraphicObjectStyle.Copy
        If TypeOf obj Is IGraphicObjectTextStyle Then
            With CType(obj, IGraphicObjectTextStyle)
                Font.Copy(.Font)
                Text = .Text
                Offset = .Offset
            End With
        End If
    End Sub
End Class
