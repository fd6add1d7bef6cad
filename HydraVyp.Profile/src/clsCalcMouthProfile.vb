''' <summary>
''' Mouth-shaped section fixed by Width alone. Height is always 0.634 * Width, and all depth curves
''' are built by integrating the width upward from the invert in steps.
''' </summary>
Public Class clsCalcMouthProfile
    Implements HydraVyp.Profile.iCalcProfile

    Private m_Width As Double = 2.366
    ''' <summary>
    ''' The defaults keep the setter's ratio: 0.634 * 2.366 = 1.500044.
    ''' </summary>
    Private m_Height As Double = 1.5000440000000002

    ''' <summary>
    ''' šířka ateliéru (ve skutečné měřítku)
    ''' </summary>
    Public Property Width As Double
        Get
            Return Me.m_Width
        End Get
        Set(ByVal NewValue As Double)
            Me.m_Width = NewValue
            ' Height follows Width and has no setter, so the 0.634 ratio cannot drift. Example:
            ' Width 2.0 gives Height 1.268.
            Me.m_Height = 0.634 * Me.m_Width
        End Set
    End Property

    ''' <summary>
    ''' výška ateliéru (ve skutečné měřítku)
    ''' </summary>
    Public ReadOnly Property Height As Double
        Get
            Return Me.m_Height
        End Get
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
    ''' vrací pro zadané profilové charakteristiky pro výšky od 0 do H (menší posledně, větší nějakých 10mm) [m, m, m2, m(, m2)(, m)]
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
        ' These are empty arrays, not Nothing. GetHWSPR re-dimensions them anyway. W and P are not
        ' needed, so one Dummy array receives both and is discarded.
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
        Dim hwspr As New structHWSPR, hwspr_prev As structHWSPR
        Dim dH As Double

        ' S and P accumulate from one depth to the next, so H must be ascending and not negative.
        ' The first depth is integrated from the invert in a single trapezoid of height H(0), so
        ' sparse depths give a coarser S and P than the 10 mm table.
        If Not (H Is Nothing) AndAlso H.Length > 0 Then
            DataCount = H.Length - 1
            ReDim V(DataCount), Q(DataCount)

            For i As Integer = 0 To DataCount
                hwspr.H = H(i)
                ' dH is the gap to the previous depth. For the first depth, hwspr_prev is still
                ' the all-zero invert state.
                If i = 0 Then dH = H(i) Else dH = H(i) - H(i - 1)
                Me.GetHWSPR(hwspr, hwspr_prev, dH)
                H(i) = hwspr.H
                V(i) = GetVelocity(hwspr.R, slope)
                Q(i) = hwspr.S * V(i)

                ' The next step integrates from this depth, so this depth must become its
                ' predecessor.
                hwspr_prev = hwspr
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

        ' Full-section S and R come from the fixed coefficients in GetSR_Full, not from the
        ' integrated curve, so Qcap need not equal the top point of the Q curve.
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
        Dim ary() As structHWSPR = Nothing

        ' Every call rebuilds the whole 10 mm table from Width, and MinStep plays no part here.
        Call Me.GetHWSPR(ary)

        Return ComputeSingleValuesByFlowAndSlope_FromHWSPR_AnyProfile(ary, slope, Qreal, Hreal, Vreal, Wreal, Sreal, Rreal)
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
        Dim ary() As structHWSPR = Nothing

        Call Me.GetHWSPR(ary)

        Return ComputeSingleValuesByWaterDepthAndSlope_FromHWSPR_AnyProfile(ary, slope, Hreal, Qreal, Vreal, Wreal, Sreal, Rreal)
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
        Dim ary() As structHWSPR = Nothing

        Call Me.GetHWSPR(ary)

        Return ComputeSingleValuesByFlowAndWaterDepth_FromHWSPR_AnyProfile(ary, Qreal, Hreal, Vreal, Wreal, Sreal, Rreal)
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
        Dim ary() As structHWSPR = Nothing
        Dim hwspr As structHWSPR

        ' The measured depth is looked up in that 10 mm table, so calibration follows the table's
        ' resolution.
        Call Me.GetHWSPR(ary)
        hwspr = GetHWSPRStruct_FromHWSPRArray_ByWaterDepth(ary, Hreal)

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
        Dim ary() As structHWSPR = Nothing
        Dim hwspr As structHWSPR

        ' Hreal sets the item count, and Qreal must have at least as many items. The table depends
        ' only on Width, so it is built once before the loop.
        DataCount = Hreal.Length
        If DataCount > 0 Then
            DataCount -= 1
            ReDim RoughCoeff(DataCount)
            Call Me.GetHWSPR(ary)
            For i As Integer = 0 To DataCount
                hwspr = GetHWSPRStruct_FromHWSPRArray_ByWaterDepth(ary, Hreal(i))
                RoughCoeff(i) = GetRoughnessCoeff(slope, hwspr.R, hwspr.S, Qreal(i))
            Next

            Return True
        Else
            ' An empty Hreal returns False and leaves RoughCoeff unchanged.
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

        ' Pressure flow treats the section as running full, so only the full-section S and R are
        ' passed on.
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
        Dim r1, perimeter As Double

        ' S and the perimeter are fixed multiples of r1, so R is about 0.369 * r1. Example: Width
        ' 2.366 gives r1 1.183, S about 2.705 m2, perimeter about 6.194 m and R about 0.437 m.
        ' Zero Width gives R 0.
        r1 = Me.Width / 2
        S = 1.9331 * r1 ^ 2
        perimeter = 5.236 * r1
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
        Dim h_max, dH As Double
        Dim h_step_default As Integer, i, h_i As Integer
        Dim HWSPR_next As New structHWSPR, HWSPR_prev As structHWSPR

        ' 1.268 * r1 equals 0.634 * Width, so h_max is the crown and the same as Height.
        h_max = Me.Width / 2 * (1.268)
        h_step_default = 10
        ' MinStep is in metres and becomes whole millimetres. The default step is 10 mm.
        If MinStep > 0 Then h_step_default = Math.Max(1, CInt(1000 * MinStep))

        ' The step count is rounded down, so the last depth can fall a little below h_max but never
        ' above it. Example: Width 2.366 gives 1500.044 / 10, which rounds down to 150 steps, so
        ' the last depth is 1.500 against h_max 1.500044.
        i = CInt(System.Math.Floor(1000 * h_max / h_step_default))
        dH = h_step_default / 1000

        ReDim h(i), w(i), s(i), p(i), r(i)

        For h_i = 0 To i
            ' Depth is rounded to whole millimetres so the listed heights carry no binary noise
            ' from h_i * dH.
            HWSPR_next.H = System.Math.Round(h_i * dH, 3)
            Me.GetHWSPR(HWSPR_next, HWSPR_prev, dH)
            h(h_i) = HWSPR_next.H : w(h_i) = HWSPR_next.W : s(h_i) = HWSPR_next.S : p(h_i) = HWSPR_next.P : r(h_i) = HWSPR_next.R

            ' S and P are cumulative, so the next step must receive this depth as its predecessor.
            HWSPR_prev = HWSPR_next
        Next

        ' jen pro jistotu, aby se odladil drobný rozdíl (namísto např. 42,939 může být obejnou i těsně pod tou hodnotou, což pak vede k tomu, že v přehledu je ten "zlom od půlkruhu ke stěnám" schovaný v numerickém rozdílu - je drobně po něm namísto že to jde na tu hodnotu už v přechozí mezerše)
        If h(i) < h_max Then
            ' Only H and W are replaced here. S, P and R keep the values integrated up to the last
            ' regular step.
            h(i) = h_max : w(i) = 0
        End If

    End Sub

    ''' <summary>
    ''' plní pole struktury hodnotami pro výšky od 0 do H (menší posledně, větší nějakých 10mm)
    ''' </summary>
    Private Sub GetHWSPR(ByRef hwspr_array() As structHWSPR)
        Dim h_max, dH As Double
        Dim h_step_default As Integer, i, h_i As Integer

        h_max = Me.Width / 2 * (1.268)
        h_step_default = 10
        ' This table always uses 10 mm steps and has no MinStep.
        i = CInt(System.Math.Floor(1000 * h_max / h_step_default))
        dH = h_step_default / 1000

        ReDim hwspr_array(i)

        For h_i = 0 To i
            hwspr_array(h_i).H = System.Math.Round(h_i * dH, 3)
            If h_i = 0 Then ' zde jen tak pustit do sebe nejde, protože coby H-prev je vzato totéž pro H, a je to vyhodnoceno tak, že h_prev je = 0 a vrátí se původní stav => S i R nula a bylo by jedno, kterou z těch metod to vůbec vyplňuje, ergo i %, které jsou navázany na tom, že S = 0 nastane jen prvně, pro první položku
                hwspr_array(h_i).W = 0
                hwspr_array(h_i).S = 0
                hwspr_array(h_i).P = 0
                hwspr_array(h_i).R = 0
            Else
                ' Each element is integrated from the element below it, so the array must be
                ' filled in ascending order.
                Me.GetHWSPR(hwspr_array(h_i), hwspr_array(h_i - 1), dH)
            End If
        Next

        ' jen pro jistotu, aby se odladil drobný rozdíl (namísto např. 42,939 může být obejnou i těsně pod tou hodnotou, což pak vede k tomu, že v přehledu je ten "zlom od půlkruhu ke stěnám" schovaný v numerickém rozdílu - je drobně po něm namísto že to jde na tu hodnotu už v přechozí mezerše)
        If hwspr_array(i).H < h_max Then
            hwspr_array(i).H = h_max : hwspr_array(i).W = 0
        End If

    End Sub

    ''' <summary>
    ''' Integrates one step. W is the width at hwspr.H, S adds a trapezoid of height dH, and P adds
    ''' both sides as straight slants between the previous and current width. Results are correct
    ''' only when hwspr_prev is the depth dH below.
    ''' </summary>
    Private Sub GetHWSPR(ByRef hwspr As structHWSPR, ByRef hwspr_prev As structHWSPR, ByVal dH As Double)
        Dim r1 As Double

        If hwspr.H = 0 Then
            hwspr.W = 0 : hwspr.S = 0 : hwspr.P = 0 : hwspr.R = 0
        Else
            r1 = Me.Width / 2

            ' Up to 0.268 * r1 the width comes from the invert arc of radius 2 * r1. Above that it
            ' comes from the upper arc of radius r1, measured down from the crown. At 0.268 * r1
            ' both give about 2 * r1, so the width is continuous where the arcs meet.
            If hwspr.H <= 0.268 * r1 Then
                hwspr.W = GetCircleSegmentWidth(2 * r1, hwspr.H)
            Else
                hwspr.W = GetCircleSegmentWidth(r1, Me.Height - hwspr.H)
            End If

            ' There is no flat bottom at zero depth, so P starts at 0. Example: Width 2.366 and a
            ' first step to H 0.01 give W about 0.4346, P = 2 * Sqrt(0.2173^2 + 0.01^2), about
            ' 0.435, S about 0.00217 and R about 0.005.
            hwspr.P = 2 * System.Math.Sqrt((System.Math.Abs((hwspr.W - hwspr_prev.W) / 2)) ^ 2 + dH ^ 2) : hwspr.P += hwspr_prev.P
            hwspr.S = dH * (hwspr.W + hwspr_prev.W) / 2 : hwspr.S += hwspr_prev.S
            If hwspr.P <> 0 Then hwspr.R = hwspr.S / hwspr.P Else hwspr.R = 0
        End If
    End Sub

    Private Function GetHWSPR_CriticalFlow(ByVal Qreal As Double) As structHWSPR
        Dim ary() As structHWSPR = Nothing

        Call Me.GetHWSPR(ary)
        ' Critical depth is searched in the 10 mm table, not solved in closed form.
        Return BisectionMethod_GetHWSPRByFlow_CriticalDepth(ary, Qreal)
    End Function

    ''' <summary>
    ''' Gives the chord width at distance height inward from the circle's edge, with a half-chord of
    ''' Sqrt(radius^2 - (distance from centre)^2). Example: radius 2.366 and height 0.01 give a
    ''' width of about 0.4346.
    ''' </summary>
    Private Function GetCircleSegmentWidth(ByVal radius As Double, ByVal height As Double) As Double
        Dim center_height, w2 As Double

        If radius > height Then
            center_height = radius - height
            w2 = Math.Sqrt(Math.Abs(radius ^ 2 - center_height ^ 2))
        ElseIf radius = height Then
            ' Here the chord passes through the centre and equals the diameter.
            w2 = radius
        Else
            center_height = height - radius
            w2 = Math.Sqrt(radius ^ 2 - center_height ^ 2)
        End If

        Return 2 * w2
    End Function

End Class
