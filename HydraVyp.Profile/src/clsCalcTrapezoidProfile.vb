''' <summary>
''' Trapezoid channel of bed width m_Width, full depth m_Height and side slope m_Slope. Nothing is
''' cached, so a property change applies to the next call.
''' </summary>
Public Class clsCalcTrapezoidProfile
  Implements iCalcProfile

#Region "INTERFACE_METHODS"
  'Geometric characteristic: S - Flow area, R - Hydraulic radius: 
  Public Function ProfileCharacteristics_Capacity_GetValues(ByRef S As Double, ByRef R As Double) As Boolean Implements iCalcProfile.ProfileCharacteristics_Capacity_GetValues
    ' S and R are for the section filled to m_Height. The defaults give S = 2.625 m2 and R ≈ 0.603
    ' m.
    GetSR_Full(S, R)

    Return True
  End Function
  Public Function ProfileCharacteristics_GetAllCurves(ByRef H() As Double, ByRef W() As Double, ByRef S() As Double, ByRef P() As Double, ByRef R() As Double, Optional ByVal MinStep As Double = -1) As Boolean Implements iCalcProfile.ProfileCharacteristics_GetAllCurves
    GetHWSPR(H, W, S, P, R, MinStep)

    Return True
  End Function
  'Hydraulic characteristics: Q - Flow rate per slope I, H - water depth, V - cross-section average velocity: 
  Public Function HydraulicCharacteristics_GetAllCurves(ByVal slope As Double, ByRef H() As Double, ByRef V() As Double, ByRef Q() As Double, Optional ByVal MinStep As Double = -1) As Boolean Implements iCalcProfile.HydraulicCharacteristics_GetAllCurves
    ' These are placeholders only; GetHWSPR re-sizes all four arrays before filling them.
    Dim W2(-1) As Double
    Dim S2(-1) As Double
    Dim P2(-1) As Double
    Dim R2(-1) As Double
    GetHWSPR(H, W2, S2, P2, R2, MinStep)

    Return ComputeFlowAndVelocityBySlope_FromSRCurve(slope, S2, R2, V, Q)
  End Function
  Public Function HydraulicCharacteristics_GetAllCurves_ByWaterDepth(ByVal slope As Double, ByVal H() As Double, ByRef V() As Double, ByRef Q() As Double) As Boolean Implements iCalcProfile.HydraulicCharacteristics_GetAllCurves_ByWaterDepth
    ' A Nothing or empty H returns False and leaves V and Q as they were.
    If (H IsNot Nothing) AndAlso (H.Length > 0) Then
      Dim size As Integer = H.Length - 1

      ReDim V(0 To size)
      ReDim Q(0 To size)
      ' One structure serves every depth. GetHWSPR overwrites W, S, P and R each time, so no value
      ' carries over from the previous depth.
      Dim hwspr As structHWSPR
      For i As Integer = 0 To size
        'Compute S and R:
        hwspr.H = H(i)
        GetHWSPR(hwspr)
        H(i) = hwspr.H
        V(i) = GetVelocity(hwspr.R, slope)
        Q(i) = hwspr.S * V(i)
      Next i

      Return True
    Else
      Return False
    End If
  End Function
  'Maximum flow an capacity velocity:
  Public Function Capacity_GetValues(ByVal slope As Double, ByRef Qcap As Double, ByRef Vcap As Double) As Boolean Implements iCalcProfile.Capacity_GetValues
    'Get Qcap and Vcap using Chezy‘s formula:
    Dim S As Double = Nothing, R As Double = Nothing
    GetSR_Full(S, R)
    Vcap = GetVelocity(R, slope)
    Qcap = S * Vcap

    Return True
  End Function
  'Critical flow:
  Public Function CriticalFlow_GetValues(ByVal Qreal As Double, ByRef Hcrit As Double, ByRef Vcrit As Double) As Boolean Implements iCalcProfile.CriticalFlow_GetValues
    ' Built from the fixed 10 mm depth table over the full height, whatever step the other curves
    ' use.
    Dim hwspr As structHWSPR = GetHWSPR_CriticalFlow(Qreal)
    Hcrit = hwspr.H

    ' Zero area, as at depth 0, would divide by zero, so velocity is reported as 0.
    If hwspr.S <> 0 Then
      Vcrit = Qreal / hwspr.S
    Else
      Vcrit = 0.0
    End If

    Return True
  End Function
  'Uniform flow:
  Public Function UniformFlow_GetValuesByFlowAndSlope(ByVal slope As Double, ByVal Qreal As Double, ByRef Hreal As Double, ByRef Vreal As Double, ByRef Wreal As Double, ByRef Sreal As Double, ByRef Rreal As Double) As Boolean Implements iCalcProfile.UniformFlow_GetValuesByFlowAndSlope
    ' The result lies in 0..Height. A flow that cannot be bracketed there comes back as depth 0.
    Hreal = BisectionMethod_GetHrealFromQreal(slope, Qreal)
    Dim hwspr As New structHWSPR
    hwspr.H = Hreal
    GetHWSPR(hwspr)
    Wreal = hwspr.W
    Sreal = hwspr.S
    Rreal = hwspr.R
    Vreal = GetVelocity(hwspr.R, slope)

    Return True
  End Function
  Public Function UniformFlow_GetValuesByWaterDepthAndSlope(ByVal slope As Double, ByVal Hreal As Double, ByRef Qreal As Double, ByRef Vreal As Double, ByRef Wreal As Double, ByRef Sreal As Double, ByRef Rreal As Double) As Boolean Implements iCalcProfile.UniformFlow_GetValuesByWaterDepthAndSlope
    Dim hwspr As New structHWSPR
    hwspr.H = Hreal
    GetHWSPR(hwspr)
    Wreal = hwspr.W
    Sreal = hwspr.S
    Rreal = hwspr.R
    Vreal = GetVelocity(hwspr.R, slope)
    Qreal = Sreal * Vreal

    Return True
  End Function
  Public Function UniformFlow_GetValuesByFlowAndWaterDepth(ByVal Qreal As Double, ByVal Hreal As Double, ByRef Vreal As Double, ByRef Wreal As Double, ByRef Sreal As Double, ByRef Rreal As Double) As Boolean Implements iCalcProfile.UniformFlow_GetValuesByFlowAndWaterDepth
    Dim hwspr As New structHWSPR
    hwspr.H = Hreal
    GetHWSPR(hwspr)
    Wreal = hwspr.W
    Sreal = hwspr.S
    Rreal = hwspr.R

    If Sreal <> 0 Then
      Vreal = Qreal / Sreal
    Else
      Vreal = 0.0
    End If

    Return True
  End Function
  'Calibration of gravitational conduit (the Manning‘s roughness coefficient determination):
  Public Function UniformFlow_Calibration_GetRoughness(ByVal slope As Double, ByVal Qreal As Double, ByVal Hreal As Double, ByRef RoughCoeff As Double) As Boolean Implements iCalcProfile.UniformFlow_Calibration_GetRoughness
    Dim hwspr As New structHWSPR
    hwspr.H = Hreal
    GetHWSPR(hwspr)
    RoughCoeff = GetRoughnessCoeff(slope, hwspr.R, hwspr.S, Qreal)

    Return True
  End Function
  ''' <summary>
  ''' Qreal(i) pairs with Hreal(i), so Qreal needs at least as many items as Hreal. An empty Hreal
  ''' returns False and leaves RoughCoeff unchanged.
  ''' </summary>
  Public Function UniformFlow_Calibration_GetRoughness(ByVal slope As Double, ByVal Qreal() As Double, ByVal Hreal() As Double, ByRef RoughCoeff() As Double) As Boolean Implements iCalcProfile.UniformFlow_Calibration_GetRoughness
    Dim size As Integer = Hreal.Length
    If size > 0 Then
      size -= 1
      ReDim RoughCoeff(0 To size)
      Dim hwspr As structHWSPR
      For i As Integer = 0 To size
        hwspr.H = Hreal(i)
        GetHWSPR(hwspr)
        RoughCoeff(i) = GetRoughnessCoeff(slope, hwspr.R, hwspr.S, Qreal(i))
      Next i

      Return True
    Else
      Return False
    End If
  End Function
  'Gravitational pressure pipe:
  Public Function PressureFlow_GetValuesByFlowAndLength(ByVal length As Double, ByVal Qreal As Double, ByVal V_in As Double, ByRef hv_in As Double, ByRef V_out As Double, ByRef hv_out As Double, ByRef hm As Double, ByRef hf As Double) As Boolean Implements iCalcProfile.PressureFlow_GetValuesByFlowAndLength
    Dim S As Double = Nothing, R As Double = Nothing
    GetSR_Full(S, R)

    ' Pressure flow fills the conduit, so the full-section S and R are used.
    Return GetValuesByFlowAndLength(R, S, length, Qreal, V_in, hv_in, V_out, hv_out, hm, hf)
  End Function
  Public Function GetValuesByWaterDepthAndSlopeAndLength(ByVal slope As Double, ByVal length As Double, ByVal H_in As Double, ByVal H_out As Double, ByVal V_in As Double, ByRef hv_in As Double, ByRef Q As Double, ByRef V_out As Double, ByRef hv_out As Double, ByRef hm As Double, ByRef hf As Double) As Boolean Implements iCalcProfile.GetValuesByWaterDepthAndSlopeAndLength
    Dim S As Double = Nothing, R As Double = Nothing
    GetSR_Full(S, R)

    Return modPressureFlow.GetValuesByWaterDepthAndSlopeAndLength(R, S, slope, length, H_in, H_out, V_in, hv_in, Q, V_out, hv_out, hm, hf)
  End Function

#End Region 'INTERFACE_METHODS

  'Private members:
  Private m_Width As Double = 1.0                     ' bottom width in [m]
  ''' <summary>
  ''' Full depth of the section. It caps the depth tables and the search range for uniform depth.
  ''' </summary>
  Private m_Height As Double = 1.5                    ' water depth in [m]
  ''' <summary>
  ''' Horizontal run per unit rise on each side. With 0.5, each side moves out 0.5 m per metre of
  ''' depth.
  ''' </summary>
  Private m_Slope As Double = 0.5                     ' side slope in [-]

#Region "PROPERTIES_GET_AND_SET_METHODS"
  Public Property BedWidth() As Double                ' bottom width in [m]
    Get
      Return m_Width
    End Get
    Set(ByVal Value As Double)
      m_Width = Value
    End Set
  End Property
  Public Property Height() As Double                 ' water depth in [m]
    Get
      Return m_Height
    End Get
    Set(ByVal Value As Double)
      m_Height = Value
    End Set
  End Property
  Public Property SideSlope() As Double               ' side slope in [-]
    Get
      Return m_Slope
    End Get
    Set(ByVal Value As Double)
      m_Slope = Value
    End Set
  End Property
#End Region 'PROPERTIES_GET_AND_SET_METHODS

#Region "PRIVATE_METHODS"
  'Geometric and hydraulic characteristics: 
  '-> h - depth [m], w - top width [m], s - area [m2], p - wetted perimeter [m], r - hydraulic radius [m]
  '-> q - flow rate per longitudinal slope I [m3/s], v - mean velocity [m/s]

  'Get S, R - full profile:
  Private Sub GetSR_Full(ByRef S As Double, ByRef R As Double)
    'Get values:
    Dim Wfull As Double = m_Width + 2 * (m_Height * m_Slope)
    ' For the defaults, Wfull = 1.0 + 2*(1.5*0.5) = 2.5 and S = (1.0 + 2.5)/2*1.5 = 2.625.
    S = ((m_Width + Wfull) / 2) * Height
    ' Each side face is the hypotenuse of depth and depth*slope: 1.0 + 2*sqrt(1.5^2 + 0.75^2) ≈
    ' 4.354, so R ≈ 0.603.
    Dim Pfull As Double = m_Width + 2 * System.Math.Sqrt(System.Math.Pow(m_Height, 2) + System.Math.Pow(m_Height * m_Slope, 2))

    ' A zero perimeter gives R = 0 rather than a division by zero.
    If Pfull <> 0 Then
      R = S / Pfull
    Else
      R = 0.0
    End If
  End Sub

  'Get S, R - incompletely filled profile:

#Region "GETS_ARRAY"
  'Get water depth [H], top width [W], area [S], wetted perimeter [P], hydraulic radius [R]:
  Private Sub GetHWSPR(ByRef h() As Double, ByRef w() As Double, ByRef s() As Double, ByRef p() As Double, ByRef r() As Double, Optional ByVal MinStep As Double = -1)
    'Set height step:
    Dim minStep_mm As Integer = 10
    'If optional MinStep argument is set then compute step in millimeters:
    If MinStep > 0 Then minStep_mm = Math.Max(1, Math.Round(1000 * MinStep))
    'Get all possible step indexes:
    Dim max_index As Integer = 1000 * m_Height / minStep_mm
    'Get step for fraction:
    Dim step_frac As Double = minStep_mm / 1000
    'Resize curves arrays:
    ReDim h(0 To max_index)
    ReDim w(0 To max_index)
    ReDim s(0 To max_index)
    ReDim p(0 To max_index)
    ReDim r(0 To max_index)

    'Fill all arrays by values:
    Dim hwspr As New structHWSPR
    ' Points run from depth 0 to max_index*step, so height 1.5 at 10 mm gives 151 points. Integer
    ' conversion rounds 1000*m_Height/minStep_mm, so the last depth can sit beside m_Height: 1.506
    ' gives 151 steps and a last depth of 1.51.
    For i As Integer = 0 To max_index
      ' Rounding to 3 decimals keeps each depth on a whole millimetre; i*step_frac alone can carry
      ' binary error.
      hwspr.H = Math.Round(i * step_frac, 3)
      GetHWSPR(hwspr)
      h(i) = hwspr.H
      w(i) = hwspr.W
      s(i) = hwspr.S
      p(i) = hwspr.P
      r(i) = hwspr.R

    Next i
  End Sub
#End Region 'GETS_ARRAY

#Region "GETS_INDEVIDUAL_VALUES"
  ''' <summary>
  ''' Always uses a fixed 10 mm step over 0..m_Height, with the same rounding and end-point
  ''' behaviour as the array version.
  ''' </summary>
  Private Sub GetHWSPR(ByRef hwspr_array() As structHWSPR)
    'Set height step:
    Dim minStep_mm As Integer = 10
    'Get all possible step indexes:
    Dim max_index As Integer = 1000 * m_Height / minStep_mm
    'Get step for fraction:
    Dim step_frac As Double = minStep_mm / 1000
    'Resize array:
    ReDim hwspr_array(0 To max_index)

    'Fill all arrays by values:
    For i As Integer = 0 To max_index
      hwspr_array(i).H = Math.Round(i * step_frac, 3)
      GetHWSPR(hwspr_array(i))
    Next i
  End Sub

  ''' <summary>
  ''' Fills W, S, P and R from hwspr.H; H itself is left as given.
  ''' </summary>
  Private Sub GetHWSPR(ByRef hwspr As structHWSPR)
    'Get top width:
    hwspr.W = m_Width + 2 * (hwspr.H * m_Slope)

    ' At zero depth the wetted perimeter is the bare bed width, and S and R are 0.
    If (hwspr.H = 0) Then

      hwspr.P = m_Width
      hwspr.S = 0
      hwspr.R = 0

    Else

      'Get wetted perimeter:
      hwspr.P = m_Width + 2 * System.Math.Sqrt(System.Math.Pow(hwspr.H, 2) + System.Math.Pow(hwspr.H * m_Slope, 2))
      'Get area:
      hwspr.S = ((m_Width + hwspr.W) / 2) * hwspr.H

      'Get hydraulic radius:
      If hwspr.P <> 0 Then
        hwspr.R = hwspr.S / hwspr.P
      Else
        hwspr.R = 0.0
      End If

    End If
  End Sub
#End Region 'GETS_INDEVIDUAL_VALUES

  'Get critical state values for defined flow:
  Private Function GetHWSPR_CriticalFlow(ByVal Qreal As Double) As structHWSPR
    Dim hwspr_array() As structHWSPR = Nothing
    GetHWSPR(hwspr_array)
    Return BisectionMethod_GetHWSPRByFlow_CriticalDepth(hwspr_array, Qreal)
  End Function

  'Bisection method: Get real flow depth from real flow:
  Private Function BisectionMethod_GetHrealFromQreal(ByVal slope As Double, ByVal Qreal As Double) As Double
    ' The search brackets depth between the bed and the full height.
    Dim a As Double = 0.0
    Dim b As Double = Me.Height
    'set a = first estimate, b = second estimate
    Dim fa As Double = BM_Function_GetHrealFromQreal(slope, Qreal, a)

    If System.Math.Abs(fa) < 0.0001 Then
      'a is a solution
      Return a
    End If

    Dim fb As Double = BM_Function_GetHrealFromQreal(slope, Qreal, b)

    If System.Math.Abs(fb) < 0.0001 Then
      'b is a solution
      Return b
    End If

    Dim p As Double = Double.Epsilon
    Dim delta_x As Double = 0.0
    Dim fp As Double = 0.0

    ' The same sign at both ends means no root in 0..Height, for example a flow above the
    ' full-section flow, and depth 0 is returned.
    If fa * fb > 0 Then
      'arbitrary p
      p = 0.0
    Else
      'bisection method
      Do
        ' The loop stops when the interval before halving is at most 0.1 mm or the residual is
        ' within 0.0001; from 1.5 m that takes about 15 passes.
        p = (b + a) / 2
        delta_x = b - a
        ' fa is evaluated again because a may have moved to p in the previous pass.
        fa = BM_Function_GetHrealFromQreal(slope, Qreal, a)

        If System.Math.Abs(fa) < 0.0001 Then
          'a is a solution
          Return a
        End If

        fp = BM_Function_GetHrealFromQreal(slope, Qreal, p)

        If System.Math.Abs(fp) < 0.0001 Then
          'p is a solution
          Return p
        End If

        ' A sign change between a and p keeps the root in the lower half; otherwise it lies in the
        ' upper half.
        If (fa * fp) < 0 Then
          b = p
        Else
          a = p
        End If

      Loop While (delta_x > 0.0001) AndAlso (System.Math.Abs(fp) > 0.0001)
    End If

    'p = proximate root
    Return p
  End Function
  ''' <summary>
  ''' Residual for the search: positive while depth H carries less than Qreal at this slope.
  ''' </summary>
  Private Function BM_Function_GetHrealFromQreal(ByVal slope As Double, ByVal Qreal As Double, ByVal H As Double) As Double
    'For bisection method, GetHrealFromQreal:
    Dim hwspr As New structHWSPR
    hwspr.H = H
    GetHWSPR(hwspr)
    'Get real velocitiy by bisection method:
    Dim Vreal As Double = GetVelocity(hwspr.R, slope)
    'Get real flow from real depth:
    Dim Q_from_H As Double = hwspr.S * Vreal

    Return Qreal - Q_from_H
  End Function
#End Region 'PRIVATE_METHODS

End Class
