''' <summary>
''' Circular pipe fixed by Diameter alone. Each depth is computed in closed form from the central
''' angle under the water surface; the depth table runs from the invert to the crown.
''' </summary>
Public Class clsCalcCircleProfile
    Implements iCalcProfile

#Region " Declarations "

    ''' <summary>
    ''' Vnitřní průměr profilu [m]
    ''' </summary>
    Private m_Diameter As Double = 1.0

#End Region 'Declarations

#Region " Properties "

    Public Property Diameter() As Double
        Get
            Return m_Diameter
        End Get
        Set(ByVal value As Double)
            m_Diameter = value
        End Set
    End Property

#End Region 'Properties

#Region " Interface Implementations "

    Public Function ProfileCharacteristics_Capacity_GetValues(ByRef S As Double, ByRef R As Double) As Boolean Implements iCalcProfile.ProfileCharacteristics_Capacity_GetValues
        GetSR_Full(S, R)

        Return True
    End Function

    Public Function ProfileCharacteristics_GetAllCurves(ByRef H As Double(), ByRef W As Double(), ByRef S As Double(), ByRef P As Double(), ByRef R As Double(), Optional ByVal MinStep As Double = (-1.0)) As Boolean Implements iCalcProfile.ProfileCharacteristics_GetAllCurves
        GetHWSPR(H, W, S, P, R, MinStep)

        Return True
    End Function

    Public Function HydraulicCharacteristics_GetAllCurves(ByVal slope As Double, ByRef H() As Double, ByRef V() As Double, ByRef Q() As Double, Optional ByVal MinStep As Double = (-1.0)) As Boolean Implements iCalcProfile.HydraulicCharacteristics_GetAllCurves
        Dim W() As Double = Nothing, S() As Double = Nothing
        Dim P() As Double = Nothing, R() As Double = Nothing

        GetHWSPR(H, W, S, P, R, MinStep)

        Return modUniformFlow.ComputeFlowAndVelocityBySlope_FromSRCurve(slope, S, R, V, Q)
    End Function

    Public Function HydraulicCharacteristics_GetAllCurves_ByWaterDepth(ByVal slope As Double, ByVal H() As Double, ByRef V() As Double, ByRef Q() As Double) As Boolean Implements iCalcProfile.HydraulicCharacteristics_GetAllCurves_ByWaterDepth
        Dim hwspr As modMain.structHWSPR

        ' Each depth is computed on its own, so H need not be sorted.
        If H IsNot Nothing AndAlso H.Length > 0 Then
            ReDim V(H.Length - 1)
            ReDim Q(H.Length - 1)

            For i As Integer = 0 To H.Length - 1
                hwspr.H = H(i)
                GetHWSPR(hwspr)
                V(i) = modUniformFlow.GetVelocity(hwspr.R, slope)
                Q(i) = hwspr.S * V(i)
            Next

            Return True
        End If

        Return False
    End Function

    Public Function Capacity_GetValues(ByVal slope As Double, ByRef Qcap As Double, ByRef Vcap As Double) As Boolean Implements iCalcProfile.Capacity_GetValues
        Dim S As Double, R As Double

        GetSR_Full(S, R)
        Vcap = modUniformFlow.GetVelocity(R, slope)
        Qcap = S * Vcap

        Return True
    End Function

    Public Function CriticalFlow_GetValues(ByVal Qreal As Double, ByRef Hcrit As Double, ByRef Vcrit As Double) As Boolean Implements iCalcProfile.CriticalFlow_GetValues
        Dim hwspr_array As modMain.structHWSPR() = Nothing
        GetHWSPR(hwspr_array)

        Dim hwspr As modMain.structHWSPR = modUniformFlow.BisectionMethod_GetHWSPRByFlow_CriticalDepth(hwspr_array, Qreal)
        Hcrit = hwspr.H
        If hwspr.S <> 0 Then Vcrit = Qreal / hwspr.S Else Vcrit = 0

        Return True
    End Function

    Public Function UniformFlow_GetValuesByFlowAndSlope(ByVal slope As Double, ByVal Qreal As Double, ByRef Hreal As Double, ByRef Vreal As Double, ByRef Wreal As Double, ByRef Sreal As Double, ByRef Rreal As Double) As Boolean Implements iCalcProfile.UniformFlow_GetValuesByFlowAndSlope
        ' The table is searched upward, so of the two depths that carry a flow above the full-pipe
        ' capacity none is found and the full pipe is returned.
        Dim hwspr_array As modMain.structHWSPR() = Nothing
        GetHWSPR(hwspr_array)

        Return modUniformFlow.ComputeSingleValuesByFlowAndSlope_FromHWSPR_AnyProfile(hwspr_array, slope, Qreal, Hreal, Vreal, Wreal, Sreal, Rreal)
    End Function

    Public Function UniformFlow_GetValuesByWaterDepthAndSlope(ByVal slope As Double, ByVal Hreal As Double, ByRef Qreal As Double, ByRef Vreal As Double, ByRef Wreal As Double, ByRef Sreal As Double, ByRef Rreal As Double) As Boolean Implements iCalcProfile.UniformFlow_GetValuesByWaterDepthAndSlope
        Dim hwspr_array As modMain.structHWSPR() = Nothing
        GetHWSPR(hwspr_array)

        Return modUniformFlow.ComputeSingleValuesByWaterDepthAndSlope_FromHWSPR_AnyProfile(hwspr_array, slope, Hreal, Qreal, Vreal, Wreal, Sreal, Rreal)
    End Function

    Public Function UniformFlow_GetValuesByFlowAndWaterDepth(ByVal Qreal As Double, ByVal Hreal As Double, ByRef Vreal As Double, ByRef Wreal As Double, ByRef Sreal As Double, ByRef Rreal As Double) As Boolean Implements iCalcProfile.UniformFlow_GetValuesByFlowAndWaterDepth
        Dim hwspr_array As modMain.structHWSPR() = Nothing
        GetHWSPR(hwspr_array)

        Return modUniformFlow.ComputeSingleValuesByFlowAndWaterDepth_FromHWSPR_AnyProfile(hwspr_array, Qreal, Hreal, Vreal, Wreal, Sreal, Rreal)
    End Function

    Public Function UniformFlow_Calibration_GetRoughness(ByVal slope As Double, ByVal Qreal As Double, ByVal Hreal As Double, ByRef RoughCoeff As Double) As Boolean Implements iCalcProfile.UniformFlow_Calibration_GetRoughness
        Dim hwspr As modMain.structHWSPR
        hwspr.H = Hreal
        GetHWSPR(hwspr)

        RoughCoeff = modUniformFlow.GetRoughnessCoeff(slope, hwspr.R, hwspr.S, Qreal)

        Return True
    End Function

    ''' <summary>
    ''' Qreal is read at the same indexes as Hreal, so it needs at least Hreal.Length entries.
    ''' </summary>
    Public Function UniformFlow_Calibration_GetRoughness(ByVal slope As Double, ByVal Qreal() As Double, ByVal Hreal() As Double, ByRef RoughCoeff() As Double) As Boolean Implements iCalcProfile.UniformFlow_Calibration_GetRoughness
        If Hreal.Length > 0 Then
            ReDim RoughCoeff(Hreal.Length - 1)

            For i As Integer = 0 To Hreal.Length - 1
                UniformFlow_Calibration_GetRoughness(slope, Qreal(i), Hreal(i), RoughCoeff(i))
            Next

            Return True
        End If

        Return False
    End Function

    Public Function PressureFlow_GetValuesByFlowAndLength(ByVal length As Double, ByVal Qreal As Double, ByVal V_in As Double, ByRef hv_in As Double, ByRef V_out As Double, ByRef hv_out As Double, ByRef hm As Double, ByRef hf As Double) As Boolean Implements iCalcProfile.PressureFlow_GetValuesByFlowAndLength
        Dim S As Double, R As Double
        GetSR_Full(S, R)

        Return modPressureFlow.GetValuesByFlowAndLength(R, S, length, Qreal, V_in, hv_in, V_out, hv_out, hm, hf)
    End Function

    Public Function GetValuesByWaterDepthAndSlopeAndLength(ByVal slope As Double, ByVal length As Double, ByVal H_in As Double, ByVal H_out As Double, ByVal V_in As Double, ByRef hv_in As Double, ByRef Q As Double, ByRef V_out As Double, ByRef hv_out As Double, ByRef hm As Double, ByRef hf As Double) As Boolean Implements iCalcProfile.GetValuesByWaterDepthAndSlopeAndLength
        Dim S As Double, R As Double
        GetSR_Full(S, R)

        Return modPressureFlow.GetValuesByWaterDepthAndSlopeAndLength(R, S, slope, length, H_in, H_out, V_in, hv_in, Q, V_out, hv_out, hm, hf)
    End Function

#End Region 'Interface Implementations

#Region " Private Methods "

    ''' <summary>
    ''' Full pipe: S = π·D²/4 and R = D/4.
    ''' </summary>
    Private Sub GetSR_Full(ByRef S As Double, ByRef R As Double)
        S = Math.PI * m_Diameter ^ 2 / 4
        R = m_Diameter / 4
    End Sub

    ''' <summary>
    ''' Depth table as arrays, with a step of MinStep in whole millimetres (10 mm when MinStep is not
    ''' positive).
    ''' </summary>
    Private Sub GetHWSPR(ByRef h() As Double, ByRef w() As Double, ByRef s() As Double, ByRef p() As Double, ByRef r() As Double, Optional ByVal MinStep As Double = (-1.0))
        Dim hwspr_array As modMain.structHWSPR() = Nothing
        GetHWSPR(hwspr_array, MinStep)

        Dim h_last_i As Integer = hwspr_array.Length - 1
        ReDim h(h_last_i)
        ReDim w(h_last_i)
        ReDim s(h_last_i)
        ReDim p(h_last_i)
        ReDim r(h_last_i)

        For H_i As Integer = 0 To h_last_i
            h(H_i) = hwspr_array(H_i).H
            w(H_i) = hwspr_array(H_i).W
            s(H_i) = hwspr_array(H_i).S
            p(H_i) = hwspr_array(H_i).P
            r(H_i) = hwspr_array(H_i).R
        Next
    End Sub

    ''' <summary>
    ''' Depth table from 0 to the crown. The step count is rounded with CInt, and the last depth is
    ''' always the crown itself, so the last row is the full pipe.
    ''' </summary>
    Private Sub GetHWSPR(ByRef hwspr_array() As modMain.structHWSPR, Optional ByVal MinStep As Double = (-1.0))
        Dim h_step_default As Integer = 10 'milimetry
        If MinStep > 0 Then h_step_default = Math.Max(1, CInt(MinStep * 1000))

        Dim h_last_i As Integer = CInt(1000 * m_Diameter / h_step_default)
        Dim h_step As Double = h_step_default / 1000

        ReDim hwspr_array(h_last_i)

        For H_i As Integer = 0 To h_last_i
            hwspr_array(H_i).H = Math.Round(H_i * h_step, 3)
            If H_i = h_last_i Then hwspr_array(H_i).H = m_Diameter

            GetHWSPR(hwspr_array(H_i))
        Next
    End Sub

    ''' <summary>
    ''' W, S, P and R at the depth hwspr.H, which is left as given. A depth at or below the invert
    ''' gives zeros, one at or above the crown the full pipe with W = 0.
    ''' </summary>
    Private Sub GetHWSPR(ByRef hwspr As modMain.structHWSPR)
        If hwspr.H <= 0 Then
            hwspr.W = 0 : hwspr.S = 0 : hwspr.P = 0 : hwspr.R = 0
        ElseIf hwspr.H >= m_Diameter Then
            hwspr.W = 0 : hwspr.P = Math.PI * m_Diameter
            GetSR_Full(hwspr.S, hwspr.R)
        Else
            ' theta is the central angle of the wetted arc: theta = 2·acos(1 − 2H/D).
            Dim theta As Double = 2 * Math.Acos(1 - 2 * hwspr.H / m_Diameter)

            hwspr.W = m_Diameter * Math.Sin(theta / 2)
            hwspr.S = m_Diameter ^ 2 / 8 * (theta - Math.Sin(theta))
            hwspr.P = m_Diameter * theta / 2
            hwspr.R = hwspr.S / hwspr.P
        End If
    End Sub

#End Region 'Private Methods

End Class
