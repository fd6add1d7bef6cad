''' <summary>
''' Settings and constants read by the flow modules through Calc, and the profile calculators that
''' GlobalConstructor creates in modMain.
''' </summary>
Public Class clsCalc

    ''' <summary>
    ''' Left at 0 until set, so the uniform-flow dispatchers return 0.
    ''' </summary>
    Public Property Author As CalcAuthor

    ''' <summary>
    ''' Manning or Pavlovski n [s/m^(1/3)], or Colebrook-White k [m]
    ''' </summary>
    Public Property Roughness As Double

    ''' <summary>
    ''' Local loss coefficient of pressure flow, hm = Kf·V²/2g
    ''' </summary>
    Public Property Kf As Double

    Public ReadOnly Property g As Double = 9.81            ' gravity [m/s2]
    Public ReadOnly Property alpha As Double = 1.0         ' Coriolis coefficient [-]
    Public ReadOnly Property ny As Double = 0.00000131     ' kinematic viscosity of water at 10 °C [m2/s]

    ' Reynolds number and friction factor of the last pressure-flow probe (modPressureFlow)
    Friend m_Re As Double
    Friend m_Lambda As Double

    Public ReadOnly Property Re() As Double
        Get
            Return m_Re
        End Get
    End Property

    Public ReadOnly Property User() As clsCalcUserProfile
        Get
            Return CalcUserProfile
        End Get
    End Property

    Public ReadOnly Property Circle() As clsCalcCircleProfile
        Get
            Return CalcCircleProfile
        End Get
    End Property

    Public ReadOnly Property Egg() As clsCalcEggProfile
        Get
            Return CalcEggProfile
        End Get
    End Property

    Public ReadOnly Property Mouth() As clsCalcMouthProfile
        Get
            Return CalcMouthProfile
        End Get
    End Property

    Public ReadOnly Property Rectangle() As clsCalcRectangleProfile
        Get
            Return CalcRectangleProfile
        End Get
    End Property

End Class
