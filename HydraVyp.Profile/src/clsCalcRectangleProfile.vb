''' <summary>
''' Rectangular section with independent Width and Height. Each depth is computed directly from H
''' with no step integration, so depths may come in any order.
''' </summary>
Public Class clsCalcRectangleProfile
    Implements HydraVyp.Profile.iCalcProfile

    Private m_Width As Double = 1
    Private m_Height As Double = 1.5

    ''' <summary>
    ''' šířka ateliéru (ve skutečné měřítku)
    ''' </summary>
    Public Property Width As Double
        Get
            Return Me.m_Width
        End Get
        Set(ByVal NewValue As Double)
            Me.m_Width = NewValue
        End Set
    End Property

    ''' <summary>
    ''' výška ateliéru (ve skutečné měřítku)
    ''' </summary>
    Public Property Height As Double
        Get
            Return Me.m_Height
        End Get
        Set(ByVal NewValue As Double)
            Me.m_Height = NewValue
        End Set
    End Property

    ''' <summary>
    ''' vrací maximální průtočnou plochu a smáčený obvod koryta (odvozené z tabulek) [m2, m]
    ''' </summary>
    ''' <param name="S">vrací průtočnou plochu při 100% zaplnění [m2]</param>
    ''' <param name="R">vrací hydraulický poloměr při 100% zaplnění [m]</param>
    Public Function ProfileCharacteristics_Capacity_GetValues(ByRef S As Double, ByRef R As Double) As Boolean Implements HydraVyp.Profile.iCalcProfile.ProfileCharacteristics_Capacity_GetValues
        Call Me.GetSR_Full(S, R)
        Return True
    End Function

    ''' <summary>
    ''' vrací pro zadané profilové charakteristiky pro výšky od 0 do H (menší posledně, větší nějakých 10mm) [m, m, m2, m(, m2)(, m)]
    ''' </summary>
    ''' <param name="H">[m]</param>
    ''' <param name="W">[m]</param>
    ''' <param name="S">[m2]</param>
    ''' <param name="P">[m] (vlhký obvod)</param>
    ''' <param name="R">[m] (hydraulický poloměr)</param>
    ''' <param name="MinStep"></param>
    Public Function ProfileCharacteristics_GetAllCurves(ByRef H() As Double, ByRef W() As Double, ByRef S() As Double, ByRef P() As Double, ByRef R() As Double, Optional ByVal MinStep As Double = -1) As Boolean Implements HydraVyp.Profile.iCalcProfile.ProfileCharacteristics_GetAllCurves
        Call Me.GetHWSPR(H, W, S, P, R, MinStep)
        Return True
    End Function

    ''' <summary>
    ''' vrací rychlostní a průtočnou křivku pro zadaný sklon a takovou H, R a S křivku, jaké umím 
    ''' </summary>
    ''' <param name="slope"></param>
    ''' <param name="H">[m]</param>
    ''' <param name="MinStep"></param>
    ''' <param name="V">vrací [m/s]</param>
    ''' <param name="Q">vrací [m3/s]</param>
    Public Function HydraulicCharacteristics_GetAllCurves(ByVal slope As Double, _
                                                ByRef H() As Double, ByRef V() As Double, ByRef Q() As Double, Optional ByVal MinStep As Double = -1) As Boolean Implements HydraVyp.Profile.iCalcProfile.HydraulicCharacteristics_GetAllCurves
        Dim Dummy As Double()
        Dim S() As Double, R() As Double
        ReDim Dummy(-1), S(-1), R(-1)

        Call Me.GetHWSPR(H, Dummy, S, Dummy, R, MinStep)

        Return ComputeFlowAndVelocityBySlope_FromSRCurve(slope, S, R, V, Q)
    End Function

    ''' <summary>
    ''' vrací rychlostní a průtočnou křivku pro zadaný sklon a zadané H
    ''' </summary>
    ''' <param name="H">[m]</param>
    ''' <param name="V">vrací [m/s]</param>
    ''' <param name="Q">vrací [m3/s]</param>
    Public Function HydraulicCharacteristics_GetAllCurves_ByWaterDepth(ByVal slope As Double, _
                                    ByVal H() As Double, ByRef V() As Double, ByRef Q() As Double) As Boolean Implements HydraVyp.Profile.iCalcProfile.HydraulicCharacteristics_GetAllCurves_ByWaterDepth
        Dim DataCount As Integer
        Dim hwspr As New structHWSPR

        ' Each depth is evaluated on its own, with no predecessor, so H need not be sorted.
        If Not (H Is Nothing) AndAlso H.Length > 0 Then
            DataCount = H.Length - 1
            ReDim V(DataCount), Q(DataCount)

            For i As Integer = 0 To DataCount
                hwspr.H = H(i)
                Me.GetHWSPR(hwspr)
                H(i) = hwspr.H
                V(i) = GetVelocity(hwspr.R, slope)
                Q(i) = hwspr.S * V(i)
            Next

            Return True

        Else
            ' When H is Nothing or empty, the method returns False and leaves V and Q untouched.
            Return False
        End If
    End Function

    ''' <summary>
    ''' vrací zadané Qcap
    ''' </summary>
    ''' <param name="slope"></param>
    ''' <param name="Qcap"></param>
    ''' <param name="Vcap"></param>
    Public Function Capacity_GetValues(
            ByVal slope As Double, ByRef Qcap As Double, ByRef Vcap As Double) As Boolean Implements HydraVyp.Profile.iCalcProfile.Capacity_GetValues
        Dim S As Double = 0, R As Double = 0

        ' This uses the closed-box full section from GetSR_Full, so Vcap and Qcap rest on a lower
        ' R than the open-channel value at H = Height.
        Call Me.GetSR_Full(S, R)
        Vcap = GetVelocity(R, slope)
        Qcap = S * Vcap

        Return True
    End Function

    ''' <summary>
    ''' vrací parametry kritického průtoku pro daný sklon a Qreal
    ''' </summary>
    ''' <param name="Qreal"></param>
    ''' <param name="Hcrit">vrací [m]</param>
    ''' <param name="Vcrit">vrací [m/s]</param>
    Public Function CriticalFlow_GetValues(ByVal Qreal As Double,
            ByRef Hcrit As Double, ByRef Vcrit As Double) As Boolean Implements HydraVyp.Profile.iCalcProfile.CriticalFlow_GetValues
        Dim hwspr As structHWSPR

        hwspr = GetHWSPR_CriticalFlow(Qreal)
        Hcrit = hwspr.H
        ' S is zero for zero flow or zero width, and Vcrit is then reported as 0 instead of
        ' dividing by zero.
        If hwspr.S <> 0 Then Vcrit = Qreal / hwspr.S Else Vcrit = 0


        Return True
    End Function

    ''' <summary>
    ''' vrací hodnoty relrvantní pro režim dno/voda pro daný sklon a Qreal [m, m/s, m]
    ''' </summary>
    ''' <param name="Qreal"></param>
    ''' <param name="slope"></param>
    ''' <param name="Hreal">vrací [m]</param>
    ''' <param name="Vreal">vrací [m/s]</param>
    ''' <param name="Wreal">vrací [m]</param>
    ''' <param name="Sreal">vrací [m2]</param>
    ''' <param name="Rreal">vrací [m]</param>
    Public Function UniformFlow_GetValuesByFlowAndSlope(ByVal slope As Double, ByVal Qreal As Double,
        ByRef Hreal As Double, ByRef Vreal As Double, ByRef Wreal As Double, ByRef Sreal As Double, ByRef Rreal As Double) As Boolean Implements HydraVyp.Profile.iCalcProfile.UniformFlow_GetValuesByFlowAndSlope
        Dim hwspr As structHWSPR

        ' Depth is found by bisection between 0 and Height. A flow with no root in that range
        ' yields 0.
        Hreal = BisectionMethod_GetHrealFromQreal(slope, Qreal)
        hwspr.H = Hreal
        Call Me.GetHWSPR(hwspr)
        Wreal = hwspr.W
        Sreal = hwspr.S
        Rreal = hwspr.R
        Vreal = GetVelocity(hwspr.R, slope)

        Return True
    End Function

    ''' <summary>
    ''' vrací hodnoty relrvantní pro režim dno/voda pro daný sklon a Hreal [m, m/s, m]
    ''' </summary>
    ''' <param name="Hreal"></param>
    ''' <param name="slope"></param>
    ''' <param name="Qreal">vrací [m3]</param>
    ''' <param name="Vreal">vrací [m/s]</param>
    ''' <param name="Wreal">vrací [m]</param>
    ''' <param name="Sreal">vrací [m2]</param>
    ''' <param name="Rreal">vrací [m]</param>
    Public Function UniformFlow_GetValuesByWaterDepthAndSlope(ByVal slope As Double, ByVal Hreal As Double,
        ByRef Qreal As Double, ByRef Vreal As Double, ByRef Wreal As Double, ByRef Sreal As Double, ByRef Rreal As Double) As Boolean Implements HydraVyp.Profile.iCalcProfile.UniformFlow_GetValuesByWaterDepthAndSlope
        Dim hwspr As structHWSPR

        hwspr.H = Hreal
        ' Hreal is not clamped to Height, so above the brim S and P keep growing linearly.
        GetHWSPR(hwspr)
        Wreal = hwspr.W
        Sreal = hwspr.S
        Rreal = hwspr.R
        Vreal = GetVelocity(hwspr.R, slope)
        Qreal = Sreal * Vreal

        Return True
    End Function

    ''' <summary>
    ''' vrací režimové hodnoty pro daný Qreal a Hreal [m/s, m]
    ''' </summary>
    ''' <param name="Qreal"></param>
    ''' <param name="Hreal"></param>
    ''' <param name="Vreal">vrací [m2]</param>
    ''' <param name="Wreal">vrací [m]</param>
    ''' <param name="Sreal">vrací [m]</param>
    ''' <param name="Rreal">vrací [m]</param>
    Public Function UniformFlow_GetValuesByFlowAndWaterDepth(ByVal Qreal As Double, ByVal Hreal As Double,
        ByRef Vreal As Double, ByRef Wreal As Double, ByRef Sreal As Double, ByRef Rreal As Double) As Boolean Implements HydraVyp.Profile.iCalcProfile.UniformFlow_GetValuesByFlowAndWaterDepth
        Dim hwspr As structHWSPR

        hwspr.H = Hreal
        GetHWSPR(hwspr)
        Wreal = hwspr.W
        Sreal = hwspr.S
        Rreal = hwspr.R
        ' Zero area, from zero depth or zero width, reports Vreal as 0 instead of dividing by
        ' zero.
        If Sreal <> 0 Then Vreal = Qreal / Sreal Else Vreal = 0

        Return True
    End Function

    ''' <summary>
    ''' vrací koeficinet drsnosti pro dané Qreal a Hreal a zadaný sklon [-]
    ''' </summary>
    ''' <param name="slope">sklon</param>
    ''' <param name="Qreal">[m3/s]</param>
    ''' <param name="Hreal">[m]</param>
    ''' <returns>koeficient drsnosti [-]</returns>
    Public Function UniformFlow_Calibration_GetRoughness(ByVal slope As Double, ByVal Qreal As Double, ByVal Hreal As Double,
        ByRef RoughCoeff As Double) As Boolean Implements HydraVyp.Profile.iCalcProfile.UniformFlow_Calibration_GetRoughness
        Dim hwspr As structHWSPR

        hwspr.H = Hreal
        Me.GetHWSPR(hwspr)

        RoughCoeff = GetRoughnessCoeff(slope, hwspr.R, hwspr.S, Qreal)
        Return True
    End Function

    ''' <summary>
    ''' vrací pole koeficientů drsnosti pro zadaná pole Qreal a Hreal a zadaný sklon [-]
    ''' </summary>
    ''' <param name="slope">sklon</param>
    ''' <param name="Qreal">[m3/s]</param>
    ''' <param name="Hreal">[m]</param>
    ''' <returns>koeficient drsnosti [-]</returns>
    Public Function UniformFlow_Calibration_GetRoughness(ByVal slope As Double, ByVal Qreal() As Double, ByVal Hreal() As Double,
        ByRef RoughCoeff() As Double) As Boolean Implements HydraVyp.Profile.iCalcProfile.UniformFlow_Calibration_GetRoughness
        Dim DataCount As Integer
        Dim hwspr As structHWSPR

        ' Hreal sets the item count, and Qreal must have at least as many items.
        DataCount = Hreal.Length
        If DataCount > 0 Then
            DataCount -= 1
            ReDim RoughCoeff(DataCount)

            For i As Integer = 0 To DataCount
                hwspr.H = Hreal(i)
                Me.GetHWSPR(hwspr)
                RoughCoeff(i) = GetRoughnessCoeff(slope, hwspr.R, hwspr.S, Qreal(i))
            Next

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    '''  vrací tlakový průtok pro daný daný Qreal    výstupy V_out, hf, hm  a vstupy S, R, V_in, length, Qreal 
    ''' </summary>
    ''' <param name="length">délka [m]</param>
    ''' <param name="Qreal">[m3/s]</param>
    ''' <param name="V_in">[m/s]</param>
    ''' <param name="hv_in">[m] - využito na vstupu do rovnice pro výpočet </param>
    ''' <param name="V_out">vrací [m/s]</param>
    ''' <param name="hv_out">vrací [m]</param>
    ''' <param name="hm">vrací ztráta místní</param>
    ''' <param name="hf">vrací [m]</param>
    Public Function PressureFlow_GetValuesByFlowAndLength(ByVal length As Double, ByVal Qreal As Double, ByVal V_in As Double,
        ByRef hv_in As Double, ByRef V_out As Double, ByRef hv_out As Double, ByRef hm As Double, ByRef hf As Double) As Boolean Implements HydraVyp.Profile.iCalcProfile.PressureFlow_GetValuesByFlowAndLength
        Dim S As Double = 0, R As Double = 0

        Call Me.GetSR_Full(S, R)

        Return modPressureFlow.GetValuesByFlowAndLength(R, S, length, Qreal, V_in, hv_in, V_out, hv_out, hm, hf)
    End Function

    ''' <summary>
    ''' vrací tlakový profil pro dané H_in, H_out, V_in, length, slope    výstupy Q, V_out, hv_out, hv_in a hm, hf
    ''' </summary>
    ''' <param name="slope">sklon dna</param>
    ''' <param name="length">délka [m]</param>
    ''' <param name="H_in">[m]</param>
    ''' <param name="H_out">[m]</param>
    ''' <param name="V_in">[m/s]</param>
    ''' <param name="hv_in">[m] - využito na vstupu do rovnice pro výpočet</param>
    ''' <param name="Q">vrací [m3/s]</param>
    ''' <param name="V_out">vrací [m/s]</param>
    ''' <param name="hv_out">vrací [m]</param>
    ''' <param name="hm">vrací [m] - ztráta místní</param>
    ''' <param name="hf">vrací [m]</param>
    Public Function GetValuesByWaterDepthAndSlopeAndLength(ByVal slope As Double, ByVal length As Double, ByVal H_in As Double, ByVal H_out As Double, ByVal V_in As Double,
        ByRef hv_in As Double, ByRef Q As Double, ByRef V_out As Double, ByRef hv_out As Double, ByRef hm As Double, ByRef hf As Double) As Boolean Implements HydraVyp.Profile.iCalcProfile.GetValuesByWaterDepthAndSlopeAndLength
        Dim S As Double = 0, R As Double = 0

        Call Me.GetSR_Full(S, R)

        Return modPressureFlow.GetValuesByWaterDepthAndSlopeAndLength(R, S, slope, length, H_in, H_out, V_in, hv_in, Q, V_out, hv_out, hm, hf)
    End Function

    ''' <summary>
    ''' vrací maximální průtočnou plochu a smáčený obvod koryta (odvozené z tabulek) [m2, m]
    ''' </summary>
    ''' <param name="S">vrací průtočnou plochu při 100% zaplnění [m2]</param>
    ''' <param name="R">vrací hydraulický poloměr při 100% zaplnění [m]</param>
    Private Sub GetSR_Full(ByRef S As Double, ByRef R As Double)
        Dim perimeter As Double

        S = Me.Width * Me.Height
        ' The full section is a closed box, so the top counts as well as the bottom. Example:
        ' Width 1 and Height 1.5 give S 1.5, perimeter 5 and R 0.3. Partial depths count only the
        ' bottom and walls, so R is 1.5 / 4 = 0.375 at the brim.
        perimeter = 2 * Me.Width + 2 * Me.Height
        If perimeter <> 0 Then R = S / perimeter Else R = 0
    End Sub

    ''' <summary>
    ''' plní pole H, W, S, P, R pro výšky od 0 do H (menší posledně, větší nějakých 10mm, no měly by 
    '''  tam být i stavy pro zlomy, ale ztrácí se informace o typu nebo zcela postrádá smysl)  [m, m, m2, m(, m2)(, m)]
    ''' </summary>
    ''' <param name="h">[m]</param>
    ''' <param name="w">[m]</param>
    ''' <param name="s">[m2]</param>
    ''' <param name="p">[m]</param>
    ''' <param name="r">[m]</param>
    Private Sub GetHWSPR(ByRef h() As Double, ByRef w() As Double,
                        ByRef s() As Double, ByRef p() As Double, ByRef r() As Double,
                        Optional ByVal MinStep As Double = -1)
        Dim dH As Double
        Dim h_step_default As Integer, i, h_i As Integer
        Dim HWSPR As New structHWSPR

        h_step_default = 10
        ' MinStep is in metres and becomes whole millimetres. The default step is 10 mm.
        If MinStep > 0 Then h_step_default = Math.Max(1, CInt(1000 * MinStep))

        ' Assigning to an Integer rounds, and no crown adjustment follows, so the last depth can
        ' sit up to half a step off Height. Example: Height 1.507 gives 150.7, which rounds to 151
        ' steps, so the last depth is 1.51.
        i = 1000 * Me.Height / h_step_default
        dH = h_step_default / 1000

        ReDim h(i), w(i), s(i), p(i), r(i)

        For h_i = 0 To i
            HWSPR.H = Math.Round(h_i * dH, 3)
            GetHWSPR(HWSPR)
            h(h_i) = HWSPR.H : w(h_i) = HWSPR.W : s(h_i) = HWSPR.S : p(h_i) = HWSPR.P : r(h_i) = HWSPR.R
        Next

    End Sub

    ''' <summary>
    ''' plní pole struktury hodnotami pro výšky od 0 do H (menší posledně, větší nějakých 10mm)
    ''' </summary>
    Private Sub GetHWSPR(ByRef hwspr_array() As structHWSPR)
        Dim dH As Double
        Dim h_step_default As Integer, i, h_i As Integer

        h_step_default = 10
        i = 1000 * Me.Height / h_step_default
        dH = h_step_default / 1000

        ReDim hwspr_array(i)

        For h_i = 0 To i
            hwspr_array(h_i).H = Math.Round(h_i * dH, 3)
            GetHWSPR(hwspr_array(h_i))
        Next

    End Sub

    Private Sub GetHWSPR(ByRef hwspr As structHWSPR)
        hwspr.W = Me.Width
        ' At zero depth the bare bottom counts as wetted perimeter, while S and R are 0.
        If hwspr.H = 0 Then
            hwspr.P = Me.Width : hwspr.S = 0 : hwspr.R = 0
        Else
            ' Open channel, counting the bottom plus two walls. Example: Width 1 and H 0.5 give P
            ' 2, S 0.5 and R 0.25.
            hwspr.P = Me.Width + 2 * hwspr.H : hwspr.S = Me.Width * (hwspr.H)
            If hwspr.P <> 0 Then hwspr.R = hwspr.S / hwspr.P Else hwspr.R = 0
        End If
    End Sub

    Private Function GetHWSPR_CriticalFlow(ByVal Qreal As Double) As structHWSPR
        Dim hwspr As structHWSPR

        ' This is the rectangular critical depth hc = (alpha * Q^2 / (g * b^2))^(1/3). Zero width
        ' gives 0 instead of dividing by zero. The result is not clamped to Height, so a large
        ' Qreal can return a depth above the section.
        If Me.Width <> 0 Then
            hwspr.H = (Calc.alpha * Qreal ^ 2 / (Calc.g * Me.Width ^ 2)) ^ (1 / 3)
        Else
            hwspr.H = 0
        End If
        GetHWSPR(hwspr)

        Return hwspr
    End Function

    ''' <summary>
    ''' Solves Qreal = S(H) * V(H) for H in [0, Height]. The tolerance applies to the flow residual
    ''' in m3/s, not to the depth. When f(0) and f(Height) have the same sign, 0 is returned. Qreal
    ''' 0 returns 0 through the f(0) check.
    ''' </summary>
    Private Function BisectionMethod_GetHrealFromQreal(ByVal slope As Double, ByVal Qreal As Double) As Double
        Dim tolerance As Double = 0.0001
        Dim interval_length, H_a, H_b, H_Interval_expected_solution_c, function_result_a, function_result_b, function_result_Interval_expected_solution_c As Double

        H_a = 0 : H_b = Me.Height
        function_result_a = BM_Function_GetHrealFromQreal(slope, Qreal, H_a)
        If Math.Abs(function_result_a) < tolerance Then Return H_a
        function_result_b = BM_Function_GetHrealFromQreal(slope, Qreal, H_b)
        If Math.Abs(function_result_b) < tolerance Then Return H_b
        H_Interval_expected_solution_c = Double.Epsilon
        If function_result_a * function_result_b > 0 Then
            H_Interval_expected_solution_c = 0
        Else
            interval_length = 0
            function_result_Interval_expected_solution_c = 0
            Do
                H_Interval_expected_solution_c = (H_b + H_a) / 2
                ' This is the width before this halving. The loop usually ends through the early
                ' Return once the residual at c drops below the tolerance.
                interval_length = H_b - H_a
                function_result_a = BM_Function_GetHrealFromQreal(slope, Qreal, H_a)
                If Math.Abs(function_result_a) < tolerance Then Return H_a
                function_result_Interval_expected_solution_c = BM_Function_GetHrealFromQreal(slope, Qreal, H_Interval_expected_solution_c)
                If Math.Abs(function_result_Interval_expected_solution_c) < tolerance Then Return H_Interval_expected_solution_c
                ' Opposite signs at a and c put the root inside [a, c].
                If function_result_a * function_result_Interval_expected_solution_c < 0 Then
                    H_b = H_Interval_expected_solution_c
                Else
                    H_a = H_Interval_expected_solution_c
                End If
            Loop Until interval_length <= 0.0001 AndAlso Math.Abs(function_result_Interval_expected_solution_c) <= 0.0001
        End If

        Return H_Interval_expected_solution_c

    End Function

    ''' <summary>
    ''' The residual in m3/s is zero when the flow at depth H equals Qreal. At H = 0 the residual
    ''' equals Qreal because S is 0.
    ''' </summary>
    Private Function BM_Function_GetHrealFromQreal(ByVal slope As Double, ByVal Qreal As Double, ByVal H As Double) As Double
        Dim hwspr As New structHWSPR
        Dim v As Double

        hwspr.H = H
        GetHWSPR(hwspr)
        v = GetVelocity(hwspr.R, slope)

        Return Qreal - hwspr.S * v
    End Function


End Class
