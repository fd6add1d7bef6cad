Imports HydraVyp.Profile

Namespace HydraVypProfile

    ''' <summary>
    ''' The profile calculations as the sewer plug-in calls them: New Profile, then Profile.Calculation.(shape).
    ''' Expected values are worked out here from the geometry, with Manning n = 0.013.
    ''' </summary>
    Public Class ProfileFlowTests

        Private Const n As Double = 0.013
        Private Const i As Double = 0.005

        Private Shared Function NewCalculation() As clsCalc
            Dim oProfile As New Profile
            oProfile.Calculation.Author = CalcAuthor.Manning
            oProfile.Calculation.Roughness = n
            Return oProfile.Calculation
        End Function

        Private Shared Function Manning(A As Double, P As Double) As Double
            Return A / n * (A / P) ^ (2 / 3) * Math.Sqrt(i)
        End Function

        <Fact>
        Public Sub Circle_UniformFlow_FullAndHalfFull_MatchManning()
            Dim calc As clsCalc = NewCalculation()
            Const D As Double = 0.5
            calc.Circle.Diameter = D
            Dim Qfull As Double = Manning(Math.PI * D ^ 2 / 4, Math.PI * D)
            Dim Q, V, W, S, R, H As Double

            Assert.True(calc.Circle.Capacity_GetValues(i, Q, V))
            Assert.Equal(Qfull, Q, 6)

            ' Half full: half the area at the same R = D/4, so half the discharge.
            Assert.True(calc.Circle.UniformFlow_GetValuesByWaterDepthAndSlope(i, D / 2, Q, V, W, S, R))
            Assert.Equal(Qfull / 2, Q, 6)
            Assert.Equal(D, W, 6)

            Assert.True(calc.Circle.UniformFlow_GetValuesByFlowAndSlope(i, Qfull / 2, H, V, W, S, R))
            Assert.InRange(H, D / 2 - 0.002, D / 2 + 0.002)
        End Sub

        <Fact>
        Public Sub Egg_UniformFlow_AtCrown_MatchesManningOfStandardEgg()
            Dim calc As clsCalc = NewCalculation()
            calc.Egg.Width = 1.0
            ' Standard egg section of width B: A = 1.1485·B², wetted perimeter 3.9650·B.
            Dim Qfull As Double = Manning(1.1485, 3.965)
            Dim Q, V, W, S, R As Double

            Assert.True(calc.Egg.UniformFlow_GetValuesByWaterDepthAndSlope(i, 1.5, Q, V, W, S, R))
            Assert.InRange(Q, 0.99 * Qfull, 1.01 * Qfull)
        End Sub

        <Fact>
        Public Sub Circle_CriticalDepth_GivesFroudeNumberOne()
            Dim calc As clsCalc = NewCalculation()
            calc.Circle.Diameter = 1.0
            Dim Hc, Vc As Double

            Assert.True(calc.Circle.CriticalFlow_GetValues(0.5, Hc, Vc))
            Dim theta As Double = 2 * Math.Acos(1 - 2 * Hc)
            Dim A As Double = (theta - Math.Sin(theta)) / 8
            Dim B As Double = Math.Sin(theta / 2)
            Assert.InRange(Vc / Math.Sqrt(calc.g * A / B), 0.98, 1.02)
            Assert.Equal(0.5 / A, Vc, 2)
        End Sub

        ''' <summary>
        ''' Energy balance i·L + H_in = H_out + (alpha + Kf + lambda·L/4R)·V²/2g, with Manning
        ''' lambda = 8·g·n²/R^(1/3), gives V; then Q = S·V over the full section.
        ''' </summary>
        <Theory>
        <InlineData("Egg")>
        <InlineData("Mouth")>
        <InlineData("Rectangle")>
        Public Sub PressureFlow_ByWaterDepthAndSlope_ClosesEnergyBalance(shape As String)
            Dim calc As clsCalc = NewCalculation()
            calc.Kf = 0.5
            Dim profile As Object = CallByName(calc, shape, Microsoft.VisualBasic.CallType.Get)
            Dim S, R, hv_in, Q, V_out, hv_out, hm, hf As Double
            profile.ProfileCharacteristics_Capacity_GetValues(S, R)

            Const L As Double = 50, H_in As Double = 1.0, H_out As Double = 0.8
            Dim lambda As Double = 8 * calc.g * n ^ 2 / R ^ (1 / 3)
            Dim V As Double = Math.Sqrt(2 * calc.g * (i * L + H_in - H_out) / (calc.alpha + calc.Kf + lambda * L / (4 * R)))

            Assert.True(profile.GetValuesByWaterDepthAndSlopeAndLength(i, L, H_in, H_out, 0.0, hv_in, Q, V_out, hv_out, hm, hf))
            Assert.InRange(V_out, 0.99 * V, 1.01 * V)
            Assert.InRange(Q, 0.99 * S * V, 1.01 * S * V)
        End Sub

        ''' <summary>
        ''' The curves at the 0.05 m step that the sewer plug-in asks for end at the crown, with zero width
        ''' there, also where the height is not a whole number of steps.
        ''' </summary>
        <Theory>
        <InlineData("Egg", 0.25, 0.375)>
        <InlineData("Mouth", 1.0, 0.634)>
        Public Sub Curves_EndAtTheCrown(shape As String, width As Double, height As Double)
            Dim profile As Object = CallByName(NewCalculation(), shape, Microsoft.VisualBasic.CallType.Get)
            profile.Width = width
            Dim H, W, S, P, R As Double()

            Assert.True(profile.ProfileCharacteristics_GetAllCurves(H, W, S, P, R, 0.05))
            Assert.Equal(height, H.Last(), 9)
            Assert.Equal(0.0, W.Last())
            Assert.True(H.Zip(H.Skip(1), Function(a, b) a < b).All(Function(rising) rising))
        End Sub

        ''' <summary>
        ''' A user outline, a box 1 m wide and 1 m high, set as the sewer plug-in sets it before a pressure or
        ''' uniform flow query.
        ''' </summary>
        Private Shared Function NewUserBox() As clsCalcUserProfile
            Dim user As clsCalcUserProfile = NewCalculation().User
            user.SetProfileDefinition({-0.5, 0.5, 0.5, -0.5}, {0.0, 0.0, 1.0, 1.0})
            Return user
        End Function

        <Fact>
        Public Sub User_PressureFlow_RightAfterTheOutlineIsSet_UsesTheFullSection()
            Dim hv_in, V_out, hv_out, hm, hf As Double
            Assert.True(NewUserBox().PressureFlow_GetValuesByFlowAndLength(50, 0.5, 0, hv_in, V_out, hv_out, hm, hf))
            Assert.Equal(0.5, V_out, 6)
        End Sub

        <Fact>
        Public Sub User_UniformFlow_FlowAboveCapacity_GivesTheFullSection()
            Dim user As clsCalcUserProfile = NewUserBox()
            Dim Qcap, Vcap, H, V, W, S, R As Double
            Assert.True(user.Capacity_GetValues(i, Qcap, Vcap))

            Assert.True(user.UniformFlow_GetValuesByFlowAndSlope(i, 2 * Qcap, H, V, W, S, R))
            Assert.Equal(1.0, H, 6)
            Assert.Equal(Vcap, V, 6)
        End Sub

        <Fact>
        Public Sub Egg_DepthOutsideProfile_AboveCrownIsFull_BelowInvertIsDry()
            Dim calc As clsCalc = NewCalculation()
            calc.Egg.Width = 1.0
            Dim Qcrown, Q, V, W, S, R As Double
            calc.Egg.UniformFlow_GetValuesByWaterDepthAndSlope(i, 1.5, Qcrown, V, W, S, R)

            Assert.True(calc.Egg.UniformFlow_GetValuesByWaterDepthAndSlope(i, 2.0, Q, V, W, S, R))
            Assert.Equal(Qcrown, Q, 9)

            Assert.True(calc.Egg.UniformFlow_GetValuesByWaterDepthAndSlope(i, -0.1, Q, V, W, S, R))
            Assert.Equal(0.0, Q)
            Assert.Equal(0.0, S)
        End Sub

    End Class

End Namespace
