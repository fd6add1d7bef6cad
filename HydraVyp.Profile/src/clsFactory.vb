Imports System.Array

''' <summary>
''' Holds one shape at a time. Each Create_ call overwrites the stored width, height and outline,
''' and returns True whatever its inputs.
''' </summary>
Public Class clsFactory
  'By Factory creates user desirable profile [x,y] and set its width an height.

  'By Factory can create:
  'Circle - true circle
  'LowerSegmentCutByPlaneCircle - circle which lower segment is cut by horizontal plane
  'CircleWithCircleCunette - circle with circle cunette in the bottom
  'CircleWithTrapezoidCunette - circle with trapezoid cunette in the bottom
  'Ellipse -
  'Oval - vertical sides and circles on top and bottom of oval
  'Rectangle -
  'RectangleWithCircleSegmentBottom - rectangle with bottom circle segment
  'RectangleWithCircleSegmentTop - rectangle with top circle segment
  'RectangleWithCircleSegmentTopAndBottom - rectangle with top and bottom circle segment
  'Rectangle_EllipticSegmentTop - rectangle with top elliptic segment
  'Trapezoid - standard trapezoid
  'TrapezoidWithCircleSegmentTop - trapezoid with top circle segment
  'TrapezoidWithCircleSegmentBottom - trapezoid with bottom circle segment
  'TrapezoidWithCircleSegmentTopAndBottom - trapezoid with top and bottom circle segment
  'TrapezoidWithEllipticSegmentTop - trapezoid with top elliptic segment
  'Egg,
  'Egg_OverSized - Egg betweem rectangle with circles segments
  'Egg_Universal - Egg between rectangle with eliptic segments
  'Mouth - 
  'Mouth_Oversized_WithVerticalSides - 
  'Mouth_Universal_WithElipticBottom
  'Mouth_Universal_ByCircleSegments
  'Mouth_Universal_ByEllipseSegments
  'Horseshoe_Standard
  'Arch_Standard
  'Arch_Extended
  'Arch_Universal

  'Private members:
  Private m_Step As Double = 0.05
  Private m_Width As Double = 1.0
  Private m_Height As Double = 1.0
  ''' <summary>
  ''' This is the outline before any Create_ call. x and y are paired by index, start and end at (0,
  ''' 0), and x is mirrored about 0. Each CreateShape_ routine receives these arrays to fill.
  ''' </summary>
  Private m_X() As Double = {0.000, 0.443, 0.623, 0.758, 0.869, 0.965, 1.050, 1.050, -1.050, -1.050, -0.965, -0.869, -0.758, -0.623, -0.443, 0.000}
  Private m_Y() As Double = {0.000, 0.050, 0.100, 0.150, 0.200, 0.250, 0.300, 1.500, 1.500, 0.300, 0.250, 0.200, 0.150, 0.100, 0.050, 0.000}

#Region "PROPERTIES_GET_AND_SET_METHODS"
  Public Property HeightStep() As Double
    Get
      Return m_Step
    End Get
    Set(ByVal Value As Double)
      m_Step = Value
    End Set
  End Property
  'Dimensions:
  Public ReadOnly Property Width() As Double
    Get
      Return m_Width
    End Get
  End Property
  Public ReadOnly Property Height() As Double
    Get
      Return m_Height
    End Get
  End Property
#End Region 'PROPERTIES_GET_AND_SET_METHODS

#Region "PUBLIC_METHODS"
  ''' <summary>
  ''' Returns copies in freshly sized arrays, so editing them never changes the stored outline. Both
  ''' copies use m_X.Length, so m_Y must hold at least as many points as m_X.
  ''' </summary>
  Public Sub GetProfileDefinition(ByRef profile_x() As Double, ByRef profile_y() As Double)
    'Get profile definition:
    ReDim profile_x(0 To m_X.Length - 1)
    ReDim profile_y(0 To m_X.Length - 1)
    Copy(m_X, profile_x, m_X.Length)
    Copy(m_Y, profile_y, m_X.Length)
  End Sub

  'Conduit shapes:
  Public Function Create_Circle(ByVal Diameter As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Diameter
    m_Height = Diameter
    CreateShape_Circle(m_Height, m_X, m_Y)

    Return True
  End Function
  ''' <summary>
  ''' Width and Height are both set to the full diameter. HeightOfPlane and LowerPart go only to the
  ''' shape routine.
  ''' </summary>
  Public Function Create_CircleLowerSegmentCutByPlane(ByVal Diameter As Double, ByVal HeightOfPlane As Double, Optional ByVal LowerPart As Boolean = True) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Diameter
    m_Height = Diameter
    CreateShape_Circle_SegmentCutByPlane(m_Height, HeightOfPlane, m_X, m_Y, LowerPart)

    Return True
  End Function
  Public Function Create_CircleWithCircleCunette(ByVal Width As Double, ByVal Height As Double, ByVal WidthOfCunette As Double, ByVal HeightOfCircleAboveCunette As Double, ByVal WidthOfCircleAboveCunette As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    m_Height = Height
    CreateShape_Circle_CircleCunette(m_Width, m_Height, WidthOfCunette, HeightOfCircleAboveCunette, WidthOfCircleAboveCunette, m_X, m_Y)

    Return True
  End Function
  Public Function Create_CircleWithTrapezoidCunette(ByVal Width As Double, ByVal Height As Double, ByVal WidthOfCunetteBottom As Double, ByVal WidthOfCunetteTop As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    m_Height = Height
    CreateShape_Circle_TrapezoidCunette(m_Width, m_Height, WidthOfCunetteBottom, WidthOfCunetteTop, m_X, m_Y)

    Return True
  End Function
  Public Function Create_Ellipse(ByVal Width As Double, ByVal Height As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    m_Height = Height
    CreateShape_Ellipse(m_Width, m_Height, m_X, m_Y)

    Return True
  End Function
  Public Function Create_Oval(ByVal Width As Double, ByVal Height As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    m_Height = Height
    CreateShape_Oval(m_Width, m_Height, m_X, m_Y)

    Return True
  End Function
  Public Function Create_Rectangle(ByVal Width As Double, ByVal Height As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    m_Height = Height
    CreateShape_Rectangle(m_Width, m_Height, m_X, m_Y)

    Return True
  End Function
  Public Function Create_RectangleWithCircleSegmentBottom(ByVal Width As Double, ByVal Height As Double, ByVal HeightOfCircle As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    m_Height = Height
    CreateShape_Rectangle_CircleSegmentBottom(m_Width, m_Height, HeightOfCircle, m_X, m_Y)

    Return True
  End Function
  Public Function Create_RectangleWithCircleSegmentTop(ByVal Width As Double, ByVal Height As Double, ByVal HeightOfCircle As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    m_Height = Height
    CreateShape_Rectangle_CircleSegmentTop(m_Width, m_Height, HeightOfCircle, m_X, m_Y)

    Return True
  End Function
  Public Function Create_RectangleWithCircleSegmentTopAndBottom(ByVal Width As Double, ByVal Height As Double, ByVal HeightOfTopCircle As Double, ByVal HeightOfBottomCircle As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    m_Height = Height
    CreateShape_Rectangle_CircleSegmentTopAndBottom(m_Width, m_Height, HeightOfTopCircle, HeightOfBottomCircle, m_X, m_Y)

    Return True
  End Function

  Public Function Create_Rectangle_EllipticSegmentTop(ByVal Width As Double, ByVal Height As Double, ByVal TopRadius As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    m_Height = Height
    CreateShape_Rectangle_EllipticSegmentTop(m_Width, m_Height, TopRadius, m_X, m_Y)

    Return True
  End Function

  Public Function Create_Trapezoid(ByVal Width As Double, ByVal Height As Double, ByVal BedWidth As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    m_Height = Height
    CreateShape_Trapezoid(m_Width, m_Height, BedWidth, m_X, m_Y)

    Return True
  End Function
  Public Function Create_TrapezoidWithCircleSegmentTop(ByVal Width As Double, ByVal Height As Double, ByVal BedWidth As Double, ByVal HeightOfCircle As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    m_Height = Height
    CreateShape_Trapezoid_CircleSegmentTop(m_Width, m_Height, BedWidth, HeightOfCircle, m_X, m_Y)

    Return True
  End Function
  Public Function Create_TrapezoidWithCircleSegmentBottom(ByVal Width As Double, ByVal Height As Double, ByVal BedWidth As Double, ByVal HeightOfCircle As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    m_Height = Height
    CreateShape_Trapezoid_CircleSegmentBottom(m_Width, m_Height, BedWidth, HeightOfCircle, m_X, m_Y)

    Return True
  End Function
  Public Function Create_TrapezoidWithCircleSegmentTopAndBottom(ByVal Width As Double, ByVal Height As Double, ByVal BedWidth As Double, ByVal HeightOfTopCircle As Double, ByVal HeightOfBottomCircle As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    m_Height = Height
    CreateShape_Trapezoid_CircleSegmentTopAndBottom(m_Width, m_Height, BedWidth, HeightOfTopCircle, HeightOfBottomCircle, m_X, m_Y)

    Return True
  End Function
  Public Function Create_TrapezoidWithEllipticSegmentTop(ByVal Width As Double, ByVal Height As Double, ByVal BedWidth As Double, ByVal TopRadius As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    m_Height = Height
    CreateShape_Trapezoid_EllipticSegmentTop(m_Width, m_Height, BedWidth, TopRadius, m_X, m_Y)

    Return True
  End Function

  ''' <summary>
  ''' Height is not assigned here. It keeps the value from before the call unless CreateShape_Egg
  ''' changes it.
  ''' </summary>
  Public Function Create_Egg(ByVal Width As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    CreateShape_Egg(m_Width, m_Height, m_X, m_Y)

    Return True
  End Function
  ''' <summary>
  ''' As in Create_Egg, height is not assigned here.
  ''' </summary>
  Public Function Create_Egg_OverSized(ByVal Width As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    CreateShape_Egg_OverSized(m_Width, m_Height, m_X, m_Y)

    Return True
  End Function
 
  Public Function Create_Egg_Universal(ByVal Width As Double, ByVal Height As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    m_Height = Height
    CreateShape_Egg_Universal(m_Width, m_Height, m_X, m_Y)

    Return True
  End Function

  ''' <summary>
  ''' As in Create_Egg, height is not assigned here.
  ''' </summary>
  Public Function Create_Mouth(ByVal Width As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    CreateShape_Mouth(m_Width, m_Height, m_X, m_Y)

    Return True
  End Function
  Public Function Create_Mouth_Oversized_WithVerticalSides(ByVal Width As Double, ByVal Height As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    m_Height = Height
    CreateShape_Mouth_Oversized_WithVerticalSides(m_Width, m_Height, m_X, m_Y)

    Return True
  End Function
  Public Function Create_Mouth_Universal_WithElipticBottom(ByVal Width As Double, ByVal Height As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    m_Height = Height
    CreateShapeMouth_Universal_WithElipticBottom(m_Width, m_Height, m_X, m_Y)

    Return True
  End Function
  Public Function Create_Mouth_Universal_ByCircleSegments(ByVal Width As Double, ByVal Height As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    m_Height = Height
    CreateShape_Mouth_Universal_ByCircleSegments(m_Width, m_Height, m_X, m_Y)

    Return True
  End Function
  Public Function Create_Mouth_Universal_ByEllipseSegments(ByVal Width As Double, ByVal Height As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    m_Height = Height
    CreateShape_Mouth_Universal_ByEllipseSegments(m_Width, m_Height, m_X, m_Y)

    Return True
  End Function

  ''' <summary>
  ''' The shape routine takes only the width, and Height is set equal to it.
  ''' </summary>
  Public Function Create_Horseshoe_Standard(ByVal Width As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    m_Height = Width
    CreateShape_Horseshoe_Standard(m_Width, m_X, m_Y)

    Return True
  End Function

  ''' <summary>
  ''' As with the horseshoe, Height is set equal to the width.
  ''' </summary>
  Public Function Create_Arch_Standard(ByVal Width As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    m_Height = Width
    CreateShape_Arch_Standard(m_Width, m_X, m_Y)

    Return True
  End Function
  Public Function Create_Arch_Extended(ByVal Width As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    m_Height = Width
    CreateShape_Arch_Extended(m_Width, m_X, m_Y)

    Return True
  End Function
  Public Function Create_Arch_Universal(ByVal Width As Double, ByVal Height As Double) As Boolean
    'Set width and height and compute profile [x, y]:
    m_Width = Width
    m_Height = Height

    'Check minimal height:
    If m_Height < (m_Width / 2) Then m_Height = (m_Width / 2)

    ' Height reaching this point is at least half the width. Width 2.0 with a requested height of
    ' 0.8 builds at 1.0, and Height reports 1.0.
    CreateShape_Arch_Universal(m_Width, m_Height, m_X, m_Y)

    Return True
  End Function
#End Region 'PUBLIC_METHODS

End Class
