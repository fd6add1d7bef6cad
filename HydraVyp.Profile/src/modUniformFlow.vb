' Computes uniform-flow quantities for a profile given either as paired S/R arrays or as a table
' of structHWSPR rows sorted by ascending H. Velocity, slope and roughness each go through a
' dispatcher that picks the Manning, Colebrook-type or Pavlovski formula from Calc.Author and
' reads Calc.Roughness and other constants from the shared Calc. The table routines look up a row
' by H with linear interpolation, scan rows for a target Q, or bisect row indices for the
' critical-flow condition. Inversions without a closed form use bisection with fixed brackets and
' tolerances.
Imports System.Math

Module modUniformFlow

    ''' <summary>
    ''' Returns 0 when Calc.Author holds none of the three enumerated values.
    ''' </summary>
    Friend Function GetVelocity(ByVal R As Double, ByVal slope As Double) As Double
        Dim v As Double = 0
        If Calc.Author = CalcAuthor.Manning Then
            v = GetVelocity_Manning(R, slope)
        ElseIf Calc.Author = CalcAuthor.Colebrook Then
            v = GetVelocity_Colebrook(R, slope)
        ElseIf Calc.Author = CalcAuthor.Pavlovski Then
            v = GetVelocity_Pavlovski(R, slope)
        End If

        GetVelocity = v
    End Function

    ''' <summary>
    ''' Back-calculates the roughness that reproduces a measured flow. Velocity is Q/S (0 when S is
    ''' 0), and the inverse of the selected velocity formula is then applied; an unknown Author
    ''' gives 0.
    ''' </summary>
    Friend Function GetRoughnessCoeff(ByVal slope As Double, ByVal R As Double, ByVal S As Double, ByVal Q As Double) As Double
        Dim v_real As Double = 0
        If S <> 0 Then v_real = Q / S

        Dim rc As Double = 0
        If Calc.Author = CalcAuthor.Manning Then
            rc = GetRoughnessCoeff_Manning(slope, R, v_real)
        ElseIf Calc.Author = CalcAuthor.Colebrook Then
            rc = GetRoughnessCoeff_Colebrook(slope, R, v_real)
        ElseIf Calc.Author = CalcAuthor.Pavlovski Then
            rc = GetRoughnessCoeff_Pavlovski(slope, R, v_real)
        End If

        GetRoughnessCoeff = rc
    End Function

    ''' <summary>
    ''' Inverse of GetVelocity: the slope at which the selected formula gives velocity V for radius
    ''' R; an unknown Author gives 0.
    ''' </summary>
    Friend Function GetSlope(ByVal R As Double, ByVal V As Double) As Double
        Dim sl As Double = 0
        If Calc.Author = CalcAuthor.Manning Then
            sl = GetSlope_Manning(R, V)
        ElseIf Calc.Author = CalcAuthor.Colebrook Then
            sl = GetSlope_Colebrook(R, V)
        ElseIf Calc.Author = CalcAuthor.Pavlovski Then
            sl = GetSlope_Pavlovski(R, V)
        End If

        GetSlope = sl
    End Function

    ''' <summary>
    ''' Sets Q(i) = S(i)·V(i) point by point. Both inputs must be non-empty and equally long;
    ''' otherwise it returns False and leaves V and Q untouched. On success both arrays are
    ''' reallocated to the input length.
    ''' </summary>
    Friend Function ComputeFlowAndVelocityBySlope_FromSRCurve(ByVal slope As Double,
                                                              ByVal S() As Double, ByVal R() As Double,
                                                              ByRef V() As Double, ByRef Q() As Double) As Boolean
        If S IsNot Nothing AndAlso S.Length > 0 AndAlso R IsNot Nothing AndAlso R.Length > 0 AndAlso S.Length = R.Length Then
            Dim lastIndex As Integer = S.Length - 1

            ReDim Q(lastIndex)
            ReDim V(lastIndex)

            For i As Integer = 0 To lastIndex
                V(i) = GetVelocity(R(i), slope)

                Q(i) = S(i) * V(i)
            Next
            ComputeFlowAndVelocityBySlope_FromSRCurve = True
        Else
            ComputeFlowAndVelocityBySlope_FromSRCurve = False
        End If
    End Function

    ''' <summary>
    ''' Scans the table for the row state at a given flow, taking the per-row Q as rising with
    ''' index. Qreal ≤ 0 returns True with zeros. A flow above the last row's capacity returns the
    ''' last row. A match within 0.001 returns that row. Otherwise the first row whose Q exceeds
    ''' Qreal is interpolated against the previous row. False means no row bracketed Qreal.
    ''' </summary>
    Friend Function ComputeSingleValuesByFlowAndSlope_FromHWSPR_AnyProfile(ByVal hwspr_array() As structHWSPR, ByVal slope As Double, ByVal Qreal As Double,
                                                                           ByRef Hreal As Double, ByRef Vreal As Double, ByRef Wreal As Double,
                                                                           ByRef Sreal As Double, ByRef Rreal As Double) As Boolean

        Hreal = 0
        Wreal = 0
        Sreal = 0
        Rreal = 0
        Vreal = 0

        If Qreal <= 0 Then
            ComputeSingleValuesByFlowAndSlope_FromHWSPR_AnyProfile = True
            Exit Function
        End If

        Dim locQ As Double ' private promenna pro praci s radky
        Dim locV As Double ' private promenna pro praci s radky

        Dim Q_1 As Double = 0

        ' Absolute tolerance, in flow units, for treating a row's Q as equal to Qreal.
        Dim EPS__Q As Double = 0.001

        ' zjisteni odpovidajiciho radky
        Dim lastIndex As Integer = hwspr_array.Length - 1

        ' preteceni
        locV = GetVelocity(hwspr_array(lastIndex).R, slope)
        ' Capacity of the fullest row. A larger request is clamped to that row and still reported
        ' as True.
        locQ = hwspr_array(lastIndex).S * locV

        If Qreal > locQ Then ' max. mozne <S, R> je mensi nez pozadovane
            Wreal = hwspr_array(lastIndex).W
            Hreal = hwspr_array(lastIndex).H
            Sreal = hwspr_array(lastIndex).S
            Rreal = hwspr_array(lastIndex).R
            Vreal = locV

            ComputeSingleValuesByFlowAndSlope_FromHWSPR_AnyProfile = True
            Exit Function
        End If

        ' cyklus (= cteni jednotlivych radek)
        For i As Integer = 0 To lastIndex

            ' Q_1 holds the previous row's Q and starts at 0, so the first row brackets any Qreal
            ' between 0 and its own Q.
            locV = GetVelocity(hwspr_array(i).R, slope)
            locQ = hwspr_array(i).S * locV

            If Abs(Qreal - locQ) < EPS__Q Then ' nalezen odpovidajici radek => presne Q
                Hreal = hwspr_array(i).H
                Wreal = hwspr_array(i).W
                Sreal = hwspr_array(i).S
                Rreal = hwspr_array(i).R
                Vreal = locV

                ComputeSingleValuesByFlowAndSlope_FromHWSPR_AnyProfile = True
                Exit Function
            Else

                ' When the first row already exceeds Qreal, that row is returned as it stands
                ' rather than interpolated from zero.
                If Q_1 < Qreal AndAlso Qreal < locQ Then   ' interpolace
                    If i = 0 Then
                        Hreal = hwspr_array(i).H
                        Wreal = hwspr_array(i).W
                        Sreal = hwspr_array(i).S
                        Rreal = hwspr_array(i).R
                        Vreal = locV
                    Else
                        If i = 0 Then
                            ' 1. radek
                            Hreal = GetInterpolatedValue(0, 0, hwspr_array(i).H, locQ, Qreal)
                            Wreal = GetInterpolatedValue(0, 0, hwspr_array(i).W, locQ, Qreal)
                            Sreal = GetInterpolatedValue(0, 0, hwspr_array(i).S, locQ, Qreal)
                            Rreal = GetInterpolatedValue(0, 0, hwspr_array(i).R, locQ, Qreal)
                        Else
                            ' Each column is interpolated linearly against Q; e.g. H 0.10 at Q
                            ' 0.020 and H 0.12 at Q 0.030 with Qreal 0.025 give Hreal 0.11.
                            Hreal = GetInterpolatedValue(hwspr_array(i - 1).H, Q_1, hwspr_array(i).H, locQ, Qreal)
                            Wreal = GetInterpolatedValue(hwspr_array(i - 1).W, Q_1, hwspr_array(i).W, locQ, Qreal)
                            Sreal = GetInterpolatedValue(hwspr_array(i - 1).S, Q_1, hwspr_array(i).S, locQ, Qreal)
                            Rreal = GetInterpolatedValue(hwspr_array(i - 1).R, Q_1, hwspr_array(i).R, locQ, Qreal)
                        End If
                        ' Velocity comes from the interpolated R through the selected formula, so
                        ' Sreal·Vreal need not equal Qreal exactly.
                        Vreal = GetVelocity(Rreal, slope)
                    End If

                    ComputeSingleValuesByFlowAndSlope_FromHWSPR_AnyProfile = True
                    Exit Function
                End If
            End If

            ' Keeps this row's Q for the next bracket test.
            Q_1 = locQ
        Next

        ' Reached only when no row matched or bracketed Qreal.
        ComputeSingleValuesByFlowAndSlope_FromHWSPR_AnyProfile = False
    End Function

    ''' <summary>
    ''' Looks up the row at Hreal, takes velocity from its R, and sets Q = S·V; always returns True.
    ''' Below the first row every looked-up column is 0, which with the Manning and Colebrook-type
    ''' formulas gives zero velocity and flow.
    ''' </summary>
    Friend Function ComputeSingleValuesByWaterDepthAndSlope_FromHWSPR_AnyProfile(ByVal hwspr_array() As structHWSPR, ByVal slope As Double, ByVal Hreal As Double,
                                                                                 ByRef Qreal As Double, ByRef Vreal As Double, ByRef Wreal As Double,
                                                                                 ByRef Sreal As Double, ByRef Rreal As Double) As Boolean
        Dim hwspr As structHWSPR
        hwspr = GetHWSPRStruct_FromHWSPRArray_ByWaterDepth(hwspr_array, Hreal)

        Wreal = hwspr.W
        Sreal = hwspr.S
        Rreal = hwspr.R

        Vreal = GetVelocity(Rreal, slope)

        Qreal = Sreal * Vreal

        ComputeSingleValuesByWaterDepthAndSlope_FromHWSPR_AnyProfile = True
    End Function

    ''' <summary>
    ''' Depth and flow are both given, so no friction formula is used: velocity is Qreal over the
    ''' looked-up S. Always returns True.
    ''' </summary>
    Friend Function ComputeSingleValuesByFlowAndWaterDepth_FromHWSPR_AnyProfile(ByVal hwspr_array() As structHWSPR, ByVal Qreal As Double, ByVal Hreal As Double,
                                                                                ByRef Vreal As Double, ByRef Wreal As Double, ByRef Sreal As Double,
                                                                                ByRef Rreal As Double) As Boolean
        Dim hwspr As structHWSPR
        hwspr = GetHWSPRStruct_FromHWSPRArray_ByWaterDepth(hwspr_array, Hreal)

        Wreal = hwspr.W
        Sreal = hwspr.S
        Rreal = hwspr.R

        Vreal = Qreal / Sreal

        ComputeSingleValuesByFlowAndWaterDepth_FromHWSPR_AnyProfile = True
    End Function

    ''' <summary>
    ''' Bisects row indices on the residual α·Q²/g − S³/W. Once the indices are adjacent, it
    ''' interpolates every column linearly to where the residual is zero. A row whose residual is
    ''' exactly 0 is returned directly. The residual is expected to change sign within the table.
    ''' </summary>
    Friend Function BisectionMethod_GetHWSPRByFlow_CriticalDepth(ByVal hwspr_array() As structHWSPR, ByVal Qreal As Double) As structHWSPR
        Dim x0 As Integer = 0
        Dim x1 As Integer = hwspr_array.Count - 1
        Dim xr As Integer = 0

        Dim f0 As Double = 0
        Dim fr As Double = 0

        ' 2 - bisekce - reseni rovnice E(H) = 0
        Do
            ' The division yields a Double that VB converts to Integer with banker's rounding:
            ' (0+5)/2 = 2.5 becomes 2, but (0+7)/2 = 3.5 becomes 4.
            xr = (x1 + x0) / 2

            f0 = BM_Function_CriticalDepth_HWSORArray(hwspr_array, Qreal, x0)

            If f0 = 0 Then
                BisectionMethod_GetHWSPRByFlow_CriticalDepth = hwspr_array(x0)
                Exit Function
            End If

            fr = BM_Function_CriticalDepth_HWSORArray(hwspr_array, Qreal, xr)

            If fr = 0 Then
                BisectionMethod_GetHWSPRByFlow_CriticalDepth = hwspr_array(xr)
                Exit Function
            End If

            ' A sign change between x0 and xr keeps the left half, otherwise the right half; the
            ' loop stops once the indices differ by less than 2.
            If f0 * fr < 0 Then
                ' koren ve <x0, xr>
                x1 = xr
            Else
                x0 = xr
            End If
        Loop While Math.Abs(x1 - x0) >= 2

        ' --- srovnani neocekavaneho chovani pri cyklu (kdyz 'a_' = 0 nebo 1 tak)
        If x0 = x1 Then
            BisectionMethod_GetHWSPRByFlow_CriticalDepth = hwspr_array(xr)

            Exit Function
        End If

        ' The last step may have moved x0 to xr, so the residuals are taken again at x0 and x1.
        f0 = BM_Function_CriticalDepth_HWSORArray(hwspr_array, Qreal, x0)
        fr = BM_Function_CriticalDepth_HWSORArray(hwspr_array, Qreal, x1)

        Dim Xx0 As structHWSPR = hwspr_array(x0)
        Dim Xx1 As structHWSPR = hwspr_array(x1)

        Dim hwspr As structHWSPR

        ' Each column is interpolated against the residual with a target of 0; e.g. H 0.30 at
        ' −0.004 and H 0.32 at 0.006 give 0.30 + 0.004·0.02/0.01 = 0.308.
        hwspr.H = GetInterpolatedValue(Xx0.H, f0, Xx1.H, fr, 0)
        hwspr.W = GetInterpolatedValue(Xx0.W, f0, Xx1.W, fr, 0)
        hwspr.S = GetInterpolatedValue(Xx0.S, f0, Xx1.S, fr, 0)
        hwspr.P = GetInterpolatedValue(Xx0.P, f0, Xx1.P, fr, 0)
        hwspr.R = GetInterpolatedValue(Xx0.R, f0, Xx1.R, fr, 0)

        BisectionMethod_GetHWSPRByFlow_CriticalDepth = hwspr
    End Function

    ''' <summary>
    ''' Zero at the critical condition α·Q²/g = S³/W for the row at index. A zero g drops the left
    ''' term, and a zero-width row drops the right term.
    ''' </summary>
    Private Function BM_Function_CriticalDepth_HWSORArray(ByVal hwspr_array() As structHWSPR, ByVal Qreal As Double, ByVal index As Integer) As Double
        Dim left_member As Double = 0
        Dim right_member As Double = 0

        If Calc.g <> 0 Then left_member = Calc.alpha * Qreal ^ 2 / Calc.g
        If hwspr_array(index).W <> 0 Then right_member = hwspr_array(index).S ^ 3 / hwspr_array(index).W

        Return left_member - right_member
    End Function

    ''' <summary>
    ''' Chezy form v = C·√(R·slope); the Manning and Pavlovski velocities build on it, each with its
    ''' own C.
    ''' </summary>
    Private Function GetVelocity_Chezy(ByVal C As Double, ByVal R As Double, ByVal slope As Double) As Double
        Return C * Math.Sqrt(R * slope)
    End Function
    ''' <summary>
    ''' C = V/√(R·slope), or 0 when R or slope is 0.
    ''' </summary>
    Private Function GetVelocityCoeff_Chezy(ByVal slope As Double, ByVal R As Double, ByVal V As Double) As Double
        Dim cc As Double = 0 ' Chezyho coeff.
        If R <> 0 AndAlso slope <> 0 Then cc = V / Math.Sqrt(R * slope)

        Return cc
    End Function
    ''' <summary>
    ''' slope = V²/(C²·R), or 0 when C or R is 0; e.g. V 2, C 50 and R 0.2 give 4/(2500·0.2) =
    ''' 0.008.
    ''' </summary>
    Private Function GetSlope_Chezy(ByVal C As Double, ByVal R As Double, ByVal V As Double) As Double
        Dim alp As Double = 0
        If C <> 0 AndAlso R <> 0 Then alp = Math.Pow(V, 2) / (Math.Pow(C, 2) * R)

        Return alp
    End Function


    ''' <summary>
    ''' C = R^(1/6)/Roughness; e.g. Roughness 0.013, R 0.25 and slope 0.01 give C ≈ 61.05 and v ≈
    ''' 61.05·0.05 ≈ 3.05.
    ''' </summary>
    Private Function GetVelocity_Manning(ByVal R As Double, ByVal slope As Double) As Double
        Return GetVelocity_Chezy(GetChezyCoefficient_Manning(R), R, slope)
    End Function
    ''' <summary>
    ''' Uses the Chezy coefficient implied by the measured V, then n = R^(1/6)/C; a zero coefficient
    ''' gives 0.
    ''' </summary>
    Private Function GetRoughnessCoeff_Manning(ByVal slope As Double, ByVal R As Double, ByVal V As Double) As Double
        Dim cc As Double = GetVelocityCoeff_Chezy(slope, R, V) ' Chezyho coeff.

        Dim rc As Double = 0 ' roughness coeff.
        If cc <> 0 Then rc = R ^ (1 / 6) / cc

        Return rc
    End Function
    Private Function GetSlope_Manning(ByVal R As Double, ByVal V As Double) As Double
        Return GetSlope_Chezy(GetChezyCoefficient_Manning(R), R, V)
    End Function

    ''' <summary>
    ''' A zero Roughness gives C = 0, which makes both the velocity and the slope 0.
    ''' </summary>
    Private Function GetChezyCoefficient_Manning(ByVal R As Double) As Double
        Dim cc As Double = 0 ' Chezyho coeff.
        If Calc.Roughness <> 0 Then cc = 1 / Calc.Roughness * R ^ (1 / 6)

        Return cc
    End Function

    ''' <summary>
    ''' v = −4·c·log10(2.51·ny/(8·R·c) + Roughness/(14.8·R)) with c = √(2g·R·slope). v is positive
    ''' only while the log argument stays below 1. A zero R or slope gives 0.
    ''' </summary>
    Private Function GetVelocity_Colebrook(ByVal R As Double, ByVal slope As Double) As Double
        GetVelocity_Colebrook = 0

        If R = 0 OrElse slope = 0 Then Exit Function

        Dim c As Double = Math.Sqrt(2 * Calc.g * R * slope) ' Chezyho coeff.

        Dim arg1 As Double = 2.51 * Calc.ny / (8 * R * c)
        Dim arg2 As Double = Calc.Roughness / (14.8 * R)

        GetVelocity_Colebrook = -4 * c * Math.Log10(arg1 + arg2)
    End Function
    ''' <summary>
    ''' Closed-form inverse of GetVelocity_Colebrook. Solving log10(ak + Roughness/(14.8R)) =
    ''' −V/(4c) gives Roughness = 14.8R·(10^(−V/(4c)) − ak), with 10^x written as Exp(x·ln 10). With
    ''' R or slope at 0, both terms stay 0 and the result is 14.8·R.
    ''' </summary>
    Private Function GetRoughnessCoeff_Colebrook(ByVal slope As Double, ByVal R As Double, ByVal V As Double) As Double
        Dim ar As Double = 0
        Dim ak As Double = 0

        If R <> 0 AndAlso slope <> 0 Then
            ar = -(V * Math.Log(10)) / (4 * Math.Sqrt(2 * Calc.g * R * slope))
            ak = 2.51 * Calc.ny / (8 * R * Math.Sqrt(2 * Calc.g * R * slope))
        End If

        GetRoughnessCoeff_Colebrook = 14.8 * R * (Math.Exp(ar) - ak)
    End Function
    ''' <summary>
    ''' Darcy–Weisbach with diameter 4R: λ/(4R)·V²/(2g), where λ is solved from Re = 4·V·R/ny. R = 0
    ''' returns 0, but only after the λ search has run.
    ''' </summary>
    Private Function GetSlope_Colebrook(ByVal R As Double, ByVal V As Double) As Double
        Dim Re As Double = V * 4 * R / Calc.ny
        Dim lambda As Double = BisectionMethod_GetLambdaByReynoldsNumber_Colebrook(R, Re)

        GetSlope_Colebrook = 0
        If R = 0 Then Exit Function

        GetSlope_Colebrook = lambda * (1 / (4 * R)) * (V ^ 2 / (2 * Calc.g))
    End Function

    ''' <summary>
    ''' Bisection on [1e-6, 0.1]. An end or a midpoint is accepted as soon as its |residual| is
    ''' below 0.001, and 0 is returned when the ends share a sign.
    ''' </summary>
    Private Function BisectionMethod_GetLambdaByReynoldsNumber_Colebrook(ByVal R As Double, ByVal Re As Double) As Double
        ' 1 - pocatecni body pro bisekci
        Dim lambda_1 As Double = 10 ^ -6
        Dim lambda_2 As Double = 0.1

        Dim f_lambda_1 As Double = BM_Function_GetLambdaByReynoldsNumber_Colebrook(R, Re, lambda_1)

        If Math.Abs(f_lambda_1) < 10 ^ -3 Then
            BisectionMethod_GetLambdaByReynoldsNumber_Colebrook = lambda_1
            Exit Function
        End If

        Dim f_lambda_2 As Double = BM_Function_GetLambdaByReynoldsNumber_Colebrook(R, Re, lambda_2)

        If Math.Abs(f_lambda_2) < 10 ^ -3 Then
            BisectionMethod_GetLambdaByReynoldsNumber_Colebrook = lambda_2
            Exit Function
        End If

        Dim lambda As Double = Double.Epsilon

        If f_lambda_1 * f_lambda_2 > 0 Then ' existuje koren rovnice?
            BisectionMethod_GetLambdaByReynoldsNumber_Colebrook = 0
            Exit Function
        End If

        ' 2 - bisekce - reseni 1. rovnice
        Dim eps As Double = 0
        Dim f As Double = 0

        ' Continues while the bracket is wider than 0.001 or the midpoint residual exceeds it; the
        ' left-end residual is recomputed on each pass.
        Do
            lambda = (lambda_2 + lambda_1) / 2 ' prumer
            eps = lambda_2 - lambda_1 ' vypocet presnosti

            f_lambda_1 = BM_Function_GetLambdaByReynoldsNumber_Colebrook(R, Re, lambda_1)

            If Math.Abs(f_lambda_1) < 10 ^ -3 Then
                BisectionMethod_GetLambdaByReynoldsNumber_Colebrook = lambda_1
                Exit Function
            End If

            f = BM_Function_GetLambdaByReynoldsNumber_Colebrook(R, Re, lambda)

            If Math.Abs(f) < 10 ^ -3 Then
                BisectionMethod_GetLambdaByReynoldsNumber_Colebrook = lambda
                Exit Function
            End If

            If f_lambda_1 * f < 0 Then
                lambda_2 = lambda
            Else
                lambda_1 = lambda
            End If
        Loop While eps > 10 ^ -3 OrElse Math.Abs(f) > 10 ^ -3

        BisectionMethod_GetLambdaByReynoldsNumber_Colebrook = lambda
    End Function
    ''' <summary>
    ''' Residual 1/√λ + 2·log10(2.51/(Re·√λ) + Roughness/(14.84·R)). A zero λ, Re or R sets its term
    ''' to 0 instead of dividing.
    ''' </summary>
    Private Function BM_Function_GetLambdaByReynoldsNumber_Colebrook(ByVal R As Double, ByVal Re As Double, ByVal lambda As Double) As Double
        Dim arg1 As Double = 0
        Dim arg2 As Double = 0
        Dim arg3 As Double = 0

        If lambda <> 0 Then
            arg1 = 1 / Math.Sqrt(lambda)
            If Re <> 0 Then arg2 = 2.51 / (Re * Math.Sqrt(lambda))
        End If

        If R <> 0 Then arg3 = Calc.Roughness / (14.84 * R)

        Return arg1 + 2 * Math.Log10(arg2 + arg3)
    End Function


    ''' <summary>
    ''' Same Chezy path as Manning; only the coefficient differs.
    ''' </summary>
    Private Function GetVelocity_Pavlovski(ByVal R As Double, ByVal slope As Double) As Double
        Return GetVelocity_Chezy(GetChezyCoefficient_Pavlovski(R), R, slope)
    End Function
    ''' <summary>
    ''' n appears in both the divisor and the exponent, so there is no closed form. It is found by
    ''' bisection against the Chezy coefficient implied by V.
    ''' </summary>
    Private Function GetRoughnessCoeff_Pavlovski(ByVal slope As Double, ByVal R As Double, ByVal V As Double) As Double
        Dim cc As Double = GetVelocityCoeff_Chezy(slope, R, V) ' Chezyho coeff.

        Return BisectionMethod_GetRoughnessCoeffByChezyCoeff_Pavlovski(R, cc)
    End Function
    Private Function GetSlope_Pavlovski(ByVal R As Double, ByVal V As Double) As Double
        Return GetSlope_Chezy(GetChezyCoefficient_Pavlovski(R), R, V)
    End Function

    ''' <summary>
    ''' Exponent depends on both Roughness and R; e.g. Roughness 0.013 and R 0.25 give an exponent
    ''' of about 0.150 and C ≈ 0.8125/0.013 ≈ 62.5.
    ''' </summary>
    Private Function GetChezyCoefficient_Pavlovski(ByVal R As Double) As Double
        Dim exp As Double = 2.5 * Math.Sqrt(Calc.Roughness) - 0.13 - 0.75 * Math.Sqrt(R) * (Math.Sqrt(Calc.Roughness) - 0.1)

        Dim cc As Double = 0 ' Chezyho coeff.
        If Calc.Roughness <> 0 Then cc = 1 / Calc.Roughness * R ^ exp

        Return cc
    End Function
    ''' <summary>
    ''' Searches n on (1e-7, 1 − 1e-7) with a 1e-4 tolerance on both bracket width and residual.
    ''' Early exits match the λ search, and 0 means the ends share a sign.
    ''' </summary>
    Private Function BisectionMethod_GetRoughnessCoeffByChezyCoeff_Pavlovski(ByVal R As Double, ByVal C As Double) As Double
        ' 1 - pocatecni body pro bisekci
        Dim n_1 As Double = 10 ^ -7
        Dim n_2 As Double = 1 - 10 ^ -7

        Dim f_n_1 As Double = BM_Function_GetRoughnessCoeffByChezyCoeff_Pavlovski(R, C, n_1)

        If Math.Abs(f_n_1) < 10 ^ -4 Then
            BisectionMethod_GetRoughnessCoeffByChezyCoeff_Pavlovski = n_1
            Exit Function
        End If

        Dim f_n_2 As Double = BM_Function_GetRoughnessCoeffByChezyCoeff_Pavlovski(R, C, n_2)

        If Math.Abs(f_n_2) < 10 ^ -4 Then
            BisectionMethod_GetRoughnessCoeffByChezyCoeff_Pavlovski = n_2
            Exit Function
        End If

        Dim n As Double = Double.Epsilon

        If f_n_1 * f_n_2 > 0 Then ' existuje koren rovnice?
            BisectionMethod_GetRoughnessCoeffByChezyCoeff_Pavlovski = 0
            Exit Function
        End If

        ' 2 - bisekce - reseni 1. rovnice
        Dim eps As Double = 0
        Dim f As Double = 0

        Do
            n = (n_2 + n_1) / 2 ' prumer
            eps = n_2 - n_1 ' vypocet presnosti

            f_n_1 = BM_Function_GetRoughnessCoeffByChezyCoeff_Pavlovski(R, C, n_1)

            If Math.Abs(f_n_1) < 10 ^ -4 Then
                BisectionMethod_GetRoughnessCoeffByChezyCoeff_Pavlovski = n_1
                Exit Function
            End If

            f = BM_Function_GetRoughnessCoeffByChezyCoeff_Pavlovski(R, C, n)

            If Math.Abs(f) < 10 ^ -4 Then
                BisectionMethod_GetRoughnessCoeffByChezyCoeff_Pavlovski = n
                Exit Function
            End If

            If f_n_1 * f < 0 Then
                n_2 = n
            Else
                n_1 = n
            End If
        Loop While eps > 10 ^ -4 OrElse Math.Abs(f) > 10 ^ -4

        BisectionMethod_GetRoughnessCoeffByChezyCoeff_Pavlovski = n
    End Function
    ''' <summary>
    ''' Residual C − R^y/n, with exponent y recomputed for the trial n; n = 0 leaves the coefficient
    ''' at 0.
    ''' </summary>
    Private Function BM_Function_GetRoughnessCoeffByChezyCoeff_Pavlovski(ByVal R As Double, ByVal C As Double, ByVal n As Double) As Double
        Dim exp As Double = 2.5 * Math.Sqrt(n) - 0.13 - 0.75 * Math.Sqrt(R) * (Math.Sqrt(n) - 0.1)

        Dim cc As Double = 0 ' Chezyho coeff.
        If n <> 0 Then cc = 1 / n * R ^ exp

        Return C - cc
    End Function

    ''' <summary>
    ''' Looks up a row by depth; the table must be non-empty and sorted by ascending H. Below the
    ''' first row it returns the requested H with every other column 0. Above the last row it
    ''' returns the last row as is, H included. Otherwise it returns an exact match, or a linear
    ''' interpolation between the bracketing rows with H set to the request.
    ''' </summary>
    Friend Function GetHWSPRStruct_FromHWSPRArray_ByWaterDepth(ByVal hwspr_array() As structHWSPR, ByVal H As Double) As structHWSPR
        ' mensi nez prvni radek
        If H < hwspr_array(0).H Then
            Dim hwspr As structHWSPR

            hwspr.H = H
            hwspr.W = 0
            hwspr.S = 0
            hwspr.P = 0
            hwspr.R = 0

            GetHWSPRStruct_FromHWSPRArray_ByWaterDepth = hwspr

            Exit Function
        End If

        Dim iLast As Integer = hwspr_array.Length - 1

        If H > hwspr_array(iLast).H Then
            GetHWSPRStruct_FromHWSPRArray_ByWaterDepth = hwspr_array(iLast)
        Else
            ' H is at least the first row's H here, so the first row can never take the
            ' greater-than branch and i − 1 is always a valid index.
            For i As Integer = 0 To iLast
                If hwspr_array(i).H = H Then
                    GetHWSPRStruct_FromHWSPRArray_ByWaterDepth = hwspr_array(i)
                    Exit For
                ElseIf hwspr_array(i).H > H Then
                    Dim hwspr As structHWSPR

                    hwspr.H = H

                    ' e.g. rows H 0.10 with S 0.020 and H 0.20 with S 0.050, at H 0.15, give S =
                    ' 0.020 + 0.05·0.030/0.10 = 0.035.
                    hwspr.W = GetInterpolatedValue(hwspr_array(i - 1).W, hwspr_array(i - 1).H, hwspr_array(i).W, hwspr_array(i).H, H)
                    hwspr.S = GetInterpolatedValue(hwspr_array(i - 1).S, hwspr_array(i - 1).H, hwspr_array(i).S, hwspr_array(i).H, H)
                    hwspr.P = GetInterpolatedValue(hwspr_array(i - 1).P, hwspr_array(i - 1).H, hwspr_array(i).P, hwspr_array(i).H, H)
                    hwspr.R = GetInterpolatedValue(hwspr_array(i - 1).R, hwspr_array(i - 1).H, hwspr_array(i).R, hwspr_array(i).H, H)

                    GetHWSPRStruct_FromHWSPRArray_ByWaterDepth = hwspr

                    Exit For
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Returns the x value at y_interp on the line through (y0, x0) and (y1, x1). Callers pass the
    ''' tabulated column as x and the search variable as y.
    ''' </summary>
    Private Function GetInterpolatedValue(ByVal x0 As Double, ByVal y0 As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal y_interp As Double) As Double
        Dim x_interp As Double = 0

        Dim tempValue As Double = y_interp - y0

        ' With equal y values the division is skipped and x_interp becomes x1 − x0, so the result
        ' is x1.
        If y1 - y0 = 0 Then
            x_interp = x1 - x0
        Else
            x_interp = tempValue * (x1 - x0) / (y1 - y0)
        End If

        Return x0 + x_interp
    End Function

End Module
