''' <summary>
''' Computes the head terms for a conduit running full: inlet and outlet velocity heads, a local
''' loss from Calc.Kf, and a friction loss in Darcy–Weisbach form with 4·R as the diameter.
''' GetValuesByFlowAndLength works forward from a given Q. GetValuesByWaterDepthAndSlopeAndLength
''' bisects on outlet velocity until the energy balance between inlet and outlet closes, then
''' derives Q from it. Both go through GetValuesByVelocityAndLength, which also writes m_Re and
''' m_Lambda into the shared Calc, so those fields reflect the last velocity evaluated.
''' </summary>
Module modPressureFlow

    ''' <summary>
    ''' Returns False with all outputs zeroed when Q or length is zero; otherwise it returns the
    ''' velocity-level result. The outlet velocity is Q/S, e.g. Q 0.05 over S 0.0314 gives about
    ''' 1.59.
    ''' </summary>
    Friend Function GetValuesByFlowAndLength(ByVal R As Double, ByVal S As Double, ByVal length As Double, ByVal Q As Double,
                                             ByVal V_in As Double,
                                             ByRef hv_in As Double, ByRef V_out As Double, ByRef hv_out As Double, ByRef hm As Double, ByRef hf As Double) As Boolean

        If Q = 0 OrElse length = 0 Then
            hv_in = 0
            V_out = 0
            hv_out = 0
            hm = 0
            hf = 0
            GetValuesByFlowAndLength = False
            Exit Function
        End If

        ' hv_in depends only on the caller's V_in, not on Q or S.
        hv_in = Calc.alpha * V_in ^ 2 / (2 * Calc.g) ' vstupni rychlostni vyska

        V_out = Q / S ' vystupni rychlost

        GetValuesByFlowAndLength = GetValuesByVelocityAndLength(R, length, V_out, hv_out, hm, hf)
    End Function

    ''' <summary>
    ''' A zero velocity zeroes hv_out, hm and hf and returns False; the depth-and-slope search
    ''' relies on this to report no flow.
    ''' </summary>
    Private Function GetValuesByVelocityAndLength(ByVal R As Double, ByVal length As Double, ByVal V_out As Double,
                                                  ByRef hv_out As Double, ByRef hm As Double, ByRef hf As Double) As Boolean
        If V_out = 0 Then
            hv_out = 0
            hm = 0
            hf = 0
            GetValuesByVelocityAndLength = False
            Exit Function
        End If

        hv_out = Calc.alpha * V_out ^ 2 / (2 * Calc.g) ' vystupni rychlostni vyska

        hm = Calc.Kf * V_out ^ 2 / (2 * Calc.g) ' min. ztrata

        ' For a full circle R is a quarter of the diameter, so DH restores it; e.g. R 0.05 gives
        ' DH 0.2.
        Dim DH As Double = 4 * R

        Calc.m_Re = Math.Abs(V_out * DH / Calc.ny)

        ' Manning and Pavlovski both use the Manning-based friction relation. An Author outside
        ' the enum leaves m_Lambda at its previous value.
        If Calc.Author = CalcAuthor.Manning OrElse Calc.Author = CalcAuthor.Pavlovski Then
            Calc.m_Lambda = BisectionMethodForGettingLambda_Manning(R)
        ElseIf Calc.Author = CalcAuthor.Colebrook Then
            Calc.m_Lambda = BisectionMethodForGettingLambda_Colebrook(R)
        End If

        ' hf = λ·(L/DH)·V²/(2g); e.g. λ 0.02, L 100 and DH 0.2 make hf ten times the velocity-head
        ' term.
        hf = Calc.m_Lambda * (length / DH) * (V_out ^ 2 / (2 * Calc.g)) ' tlaková ztráta délkovým odporem

        GetValuesByVelocityAndLength = True
    End Function

    ''' <summary>
    ''' Solves slope·length + H_in + hv_in = H_out + hv_out + hm + hf for V_out, then sets Q =
    ''' S·V_out. Only length = 0 returns False; an unbracketed root still returns True with V_out
    ''' and Q at 0.
    ''' </summary>
    Friend Function GetValuesByWaterDepthAndSlopeAndLength(ByVal R As Double, ByVal S As Double, ByVal slope As Double, ByVal length As Double,
                                                           ByVal H_in As Double, ByVal H_out As Double,
                                                           ByVal V_in As Double,
                                                           ByRef hv_in As Double, ByRef Q As Double, ByRef V_out As Double, ByRef hv_out As Double, ByRef hm As Double, ByRef hf As Double) As Boolean

        If length = 0 Then
            hv_in = 0
            Q = 0
            V_out = 0
            hv_out = 0
            hm = 0
            hf = 0
            GetValuesByWaterDepthAndSlopeAndLength = False
            Exit Function
        End If

        hv_in = Calc.alpha * V_in ^ 2 / (2 * Calc.g) ' vstupni rychlostni vyska

        ' Left side of the energy balance, fixed for the whole search; e.g. slope 0.01, length 50,
        ' H_in 1.2 and hv_in 0.05 give 1.75.
        Dim Hout_add_hv_out_add_hm_add_hf_init As Double = slope * length + H_in + hv_in ' pocatecni rovnice - zavedeni podminky omezujici max. moznou vystupni rychlostni vysku
        '                                                                                - tedy max. moznos vystupni rychlosti (podle vyminky H_pressurF)

        Dim V_out_root_bm As Double = Double.Epsilon

        ' 1 - pocatecni body pro bisekci
        Dim V_out_1 As Double = 0.02
        Dim V_out_2 As Double = 100

        GetValuesByVelocityAndLength(R, length, V_out_1, hv_out, hm, hf)
        Dim f_V_out_1 As Double = Hout_add_hv_out_add_hm_add_hf_init - (H_out + hv_out + hm + hf) ' levy limit

        GetValuesByVelocityAndLength(R, length, V_out_2, hv_out, hm, hf)
        Dim f_V_out_2 As Double = Hout_add_hv_out_add_hm_add_hf_init - (H_out + hv_out + hm + hf) ' pravy limit

        ' Equal signs at 0.02 and 100 mean no root is bracketed, so V_out is set to 0.
        If f_V_out_1 * f_V_out_2 > 0 Then ' existuje koren rovnice?
            V_out_root_bm = 0
        Else
            ' 2 - bisekce - reseni 1. rovnice
            Dim eps As Double = 0.0
            Dim f As Double = 0.0

            ' Each pass re-evaluates the residual at the left end and at the midpoint and keeps
            ' the half where the sign changes. The loop runs until both the bracket width and |f|
            ' are at most 0.001. Every evaluation overwrites hv_out, hm, hf and Calc's fields.
            Do
                V_out_root_bm = (V_out_2 + V_out_1) / 2
                eps = V_out_2 - V_out_1 ' vypocet presnosti

                GetValuesByVelocityAndLength(R, length, V_out_1, hv_out, hm, hf)
                Dim tempValue As Double = Hout_add_hv_out_add_hm_add_hf_init - (H_out + hv_out + hm + hf)

                GetValuesByVelocityAndLength(R, length, V_out_root_bm, hv_out, hm, hf)
                f = Hout_add_hv_out_add_hm_add_hf_init - (H_out + hv_out + hm + hf)

                If tempValue * f < 0 Then
                    V_out_2 = V_out_root_bm
                Else
                    V_out_1 = V_out_root_bm
                End If
            Loop While eps > 10 ^ -3 OrElse Math.Abs(f) > 10 ^ -3
        End If

        V_out = V_out_root_bm

        ' In the no-root case the last evaluation was at 100, so this call with V_out 0 resets
        ' hv_out, hm and hf to zero.
        GetValuesByVelocityAndLength(R, length, V_out, hv_out, hm, hf)

        ' pocitani Q
        Q = S * V_out

        GetValuesByWaterDepthAndSlopeAndLength = True
    End Function

    ''' <summary>
    ''' Bisection on [1e-6, 0.1] for 1/√λ = R^(1/6)/(Roughness·√(8g)), whose exact solution is
    ''' 8g·Roughness²/R^(1/3). It returns 0 when the ends share a sign, which makes hf zero.
    ''' </summary>
    Private Function BisectionMethodForGettingLambda_Manning(ByVal R As Double) As Double
        Dim lambda As Double = Double.Epsilon

        ' 1 - pocatecni body pro bisekci
        Dim lambda_1 As Double = 10 ^ -6
        Dim lambda_2 As Double = 0.1

        Dim f_lambda_1 As Double = LambdaFunction_Manning(R, lambda_1)
        Dim f_lambda_2 As Double = LambdaFunction_Manning(R, lambda_2)
        If f_lambda_1 * f_lambda_2 > 0 Then ' existuj koren rovnice?
            lambda = 0
        Else

            ' 2 - bisekce - reseni 1. rovnice
            Dim eps As Double = 0
            Dim f As Double = 0

            Do
                lambda = (lambda_2 + lambda_1) / 2 ' prumer
                eps = lambda_2 - lambda_1 ' vypocet presnosti

                Dim tempValue As Double = LambdaFunction_Manning(R, lambda_1)

                f = LambdaFunction_Manning(R, lambda)

                If tempValue * f < 0 Then
                    lambda_2 = lambda
                Else
                    lambda_1 = lambda
                End If
            Loop While eps > 10 ^ -3 OrElse Math.Abs(f) > 10 ^ -3
        End If

        BisectionMethodForGettingLambda_Manning = lambda
    End Function

    Private Function LambdaFunction_Manning(ByVal R As Double, ByVal lambda As Double) As Double
        Dim arg1 As Double = 1 / Math.Sqrt(lambda)
        Dim arg2 As Double = R ^ (1 / 6)
        Dim arg3 As Double = Calc.Roughness * Math.Sqrt(8 * Calc.g)

        Return arg1 - arg2 / arg3
    End Function

    Private Function BisectionMethodForGettingLambda_Colebrook(ByVal R As Double) As Double
        Dim lambda As Double = Double.Epsilon

        ' 1 - pocatecni body pro bisekci
        Dim lambda_1 As Double = 10 ^ -6
        Dim lambda_2 As Double = 0.1

        Dim f_lambda_1 As Double = LambdaFunction_Colebrook(R, lambda_1)
        Dim f_lambda_2 As Double = LambdaFunction_Colebrook(R, lambda_2)
        If f_lambda_1 * f_lambda_2 > 0 Then ' existuje koren rovnice?
            lambda = 0
        Else

            ' 2 - bisekce - reseni 1. rovnice
            Dim eps As Double = 0
            Dim f As Double = 0

            Do
                lambda = (lambda_2 + lambda_1) / 2 ' prumer
                eps = lambda_2 - lambda_1 ' vypocet presnosti

                Dim tempValue As Double = LambdaFunction_Colebrook(R, lambda_1)

                f = LambdaFunction_Colebrook(R, lambda)

                If tempValue * f < 0 Then
                    lambda_2 = lambda
                Else
                    lambda_1 = lambda
                End If
            Loop While eps > 10 ^ -3 OrElse Math.Abs(f) > 10 ^ -3
        End If

        BisectionMethodForGettingLambda_Colebrook = lambda
    End Function

    ''' <summary>
    ''' Zero at the root of 1/(2√λ) + log10(Roughness/(14.8R) + 2.51/(Re·√λ)), that is, 1/√λ =
    ''' −2·log10(…).
    ''' </summary>
    Private Function LambdaFunction_Colebrook(ByVal R As Double, ByVal lambda As Double) As Double
        Dim arg1 As Double = 1 / (2 * Math.Sqrt(lambda))
        Dim arg2 As Double = Calc.Roughness / (14.8 * R)
        Dim arg3 As Double = 2.51 / (Calc.Re * Math.Sqrt(lambda))

        Return arg1 + Math.Log10(arg2 + arg3)
    End Function

End Module
