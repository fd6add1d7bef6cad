''' <summary>
''' Holds the calculator instances that the rest of the library shares. GlobalConstructor creates
''' one of each, and GlobalDestructor releases them in reverse order. Any code that reads Calc or a
''' profile calculator, as the flow modules do with Calc, needs GlobalConstructor to have run first,
''' or it finds Nothing.
''' </summary>
Module modMain

    Friend Calc As clsCalc
    Friend CalcCircleProfile As clsCalcCircleProfile
    Friend CalcEggProfile As clsCalcEggProfile
    Friend CalcMouthProfile As clsCalcMouthProfile
    Friend CalcRectangleProfile As clsCalcRectangleProfile
    Friend CalcTrapezoidProfile As clsCalcTrapezoidProfile
    Friend CalcUserProfile As clsCalcUserProfile
    Friend Fact As clsFactory

    ''' <summary>
    ''' One row of a profile table; modUniformFlow expects arrays of these sorted by ascending H.
    ''' </summary>
    Structure structHWSPR
        Dim H As Double
        Dim W As Double
        Dim S As Double
        Dim P As Double
        Dim R As Double
    End Structure

    Friend Sub GlobalConstructor()
        Calc = New clsCalc
        CalcCircleProfile = New clsCalcCircleProfile
        CalcEggProfile = New clsCalcEggProfile
        CalcMouthProfile = New clsCalcMouthProfile
        CalcRectangleProfile = New clsCalcRectangleProfile
        CalcTrapezoidProfile = New clsCalcTrapezoidProfile
        CalcUserProfile = New clsCalcUserProfile
        Fact = New clsFactory
    End Sub

    Friend Sub GlobalDestructor()
        Fact = Nothing
        CalcUserProfile = Nothing
        CalcTrapezoidProfile = Nothing
        CalcRectangleProfile = Nothing
        CalcMouthProfile = Nothing
        CalcEggProfile = Nothing
        CalcCircleProfile = Nothing
        Calc = Nothing
    End Sub

End Module
