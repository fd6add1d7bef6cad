''' <summary>
''' Calc and Fact are shared by the whole library, and each call to GlobalConstructor replaces both.
''' </summary>
Module modMain
  'Declaration:
  Public Calc As clsCalc                    ' class for calculations
  Public Fact As clsFactory                 ' class for creation of profile [x, y] cords

  ''' <summary>
  ''' Geometry at one depth; every field is derived from the same H.
  ''' </summary>
  Public Structure structHWSPR                ' geometric profile characteristics for water depth [h]:
    Public H As Double                        ' water depth [m]
    Public W As Double                        ' top width [m]
    Public S As Double                        ' area [m2]
    Public P As Double                        ' wetted perimeter [m]
    Public R As Double                        ' hydraulic radius [m]
  End Structure

  'Global constructor:
  Public Sub GlobalConstructor()
    Calc = New clsCalc
    Fact = New clsFactory
  End Sub

End Module
