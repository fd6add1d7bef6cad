''' <summary>
''' Each CreateShape_* routine fills profile_x and profile_y with one cross-section, sampled every
''' modMain.Fact.HeightStep metres upward from the invert at y = 0. The right half is stored first
''' at x = +width/2, followed by its mirror at x = −width/2. The arrays passed in are replaced
''' through ReDim. If the height is not a whole multiple of the step, the last sample is moved to
''' the exact height with width 0.
''' </summary>
Module modCreateProfileShape

    ' All formulas are from Canalisation hydraulique, ENPC Paris

    ''' <summary>
    ''' Creates the x,y profile of circle tunnel shape
    ''' </summary>
    ''' <param name="profile_x">x profile of the circle in m (diameter) </param>
    ''' <param name="profile_y">y profile of the circle in m (height)</param>
    ''' <remarks>Step in height and profile has to be already set</remarks>
    Friend Sub CreateShape_Circle(ByVal Height As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        Dim H As Double = Height
        Dim CurrentHeight As Double = 0.0
        Dim CurrentWidth As Double = 0.0
        Dim Radius As Double = Height / 2

        ' CInt rounds to nearest with ties to even, and the next line turns that into a ceiling:
        ' 10.3 → 10 → 11, 10.7 → 11, 10.0 stays 10. HeightStep must be positive. A zero step gives
        ' Infinity, and CInt throws OverflowException for that or for any quotient beyond the
        ' Integer range.
        Dim MaxIndex As Integer = CInt(H / modMain.Fact.HeightStep)
        If H / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1
        ' One entry per sampled height, indices 0 to MaxIndex: r_ holds the height and w_ the full
        ' chord width.
        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double

        ' ReDim replaces the caller's arrays. There are 2·MaxIndex + 1 slots: the right half at 0
        ' to MaxIndex, then the mirrored half, with the top point shared.
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        For i = 0 To MaxIndex
            CurrentHeight = i * Fact.HeightStep
            If CurrentHeight < Radius Then
                ' Below the centre the chord is measured from the invert, and above it from the
                ' crown (Height − CurrentHeight). A sample past the crown gets width 0.
                CurrentWidth = GetWidthOfCircleCurveSegment(Radius, CurrentHeight)
            ElseIf CurrentHeight = Radius Then
                CurrentWidth = Height
            Else
                CurrentWidth = GetWidthOfCircleCurveSegment(Radius, Height - CurrentHeight)
            End If
            'profiles
            r_(i) = CurrentHeight
            w_(i) = CurrentWidth
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If CurrentHeight <> H Then
            ' CurrentHeight ends at MaxIndex × HeightStep, which is at least H apart from
            ' rounding. When it overshoots, the last sample becomes the apex (0, H): with H = 1.03
            ' and step 0.1, the sample at 1.1 becomes 1.03. The comparison is exact on Doubles (3
            ' × 0.1 is 0.30000000000000004), so an apparent whole multiple can still take this
            ' branch.
            r_(MaxIndex) = H
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        Dim Hstep As Integer

        'add other side
        Hstep = 0
        ' Mirrors indices MaxIndex − 1 down to 0 with x negated. Index 2·MaxIndex takes
        ' r_(MaxIndex − 1) and index MaxIndex + 1 takes r_(0), so this half also rises in height
        ' and the top point is not repeated. Example with MaxIndex = 3: indices 4, 5 and 6 get
        ' r_(0), r_(1) and r_(2).
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - Hstep - 1)) / 2
            profile_y(i) = r_(MaxIndex - Hstep - 1)
            Hstep = Hstep + 1
        Next

    End Sub

    ''' <summary>
    ''' Creates the x,y profile of circle tunnel shape. Circle is at least partially cut by a plain (e.g.river bed)
    ''' </summary>
    ''' <param name="HeightOfPlane">Height at which the circle is being cut</param>
    ''' <param name="profile_x">x profile of the circle in m (diameter) </param>
    ''' <param name="profile_y">y profile of the circle in m (height)</param>
    ''' <remarks>Step in height and profile has to be already set</remarks>
    Friend Sub CreateShape_Circle_SegmentCutByPlane(ByVal Height As Double, ByVal HeightOfPlane As Double, ByRef profile_x() As Double, ByRef profile_y() As Double, Optional ByVal LowerPart As Boolean = True)

        Dim H As Double = Height
        Dim CurrentHeight As Double = 0.0
        Dim CurrentWidth As Double = 0.0
        Dim Radius As Double = Height / 2

        ' This changes only the local copy (ByVal). The cap above the plane is built as a lower
        ' cap of the same height, Height − HeightOfPlane, and flipped at the end. For example,
        ' Height 2 with plane 1.5 gives a cap of 0.5.
        If Not LowerPart Then HeightOfPlane = Height - HeightOfPlane


        Dim MaxIndex As Integer = CInt(HeightOfPlane / modMain.Fact.HeightStep)
        If H / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1
        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double

        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        For i = 0 To MaxIndex
            CurrentHeight = i * Fact.HeightStep
            If CurrentHeight < Radius Then
                CurrentWidth = GetWidthOfCircleCurveSegment(Radius, CurrentHeight)
            ElseIf CurrentHeight = Radius Then
                CurrentWidth = Height
            Else
                CurrentWidth = GetWidthOfCircleCurveSegment(Radius, Height - CurrentHeight)
            End If
            'profiles
            r_(i) = CurrentHeight
            w_(i) = CurrentWidth
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If CurrentHeight <> HeightOfPlane Then
            r_(MaxIndex) = HeightOfPlane
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        Dim Hstep As Integer

        'add other side
        Hstep = 0
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - Hstep - 1)) / 2
            profile_y(i) = r_(MaxIndex - Hstep - 1)
            Hstep = Hstep + 1
        Next

        If Not LowerPart Then
            ' The flip maps each y to |y − MaxHeight| = MaxHeight − y: the highest sampled point
            ' goes to 0 and the bottom point goes to MaxHeight. MaxIndex is reused to cover the
            ' whole array.
            Dim MaxHeight As Double = profile_y.Max
            MaxIndex = profile_y.Count - 1
            For i = 0 To MaxIndex
                profile_y(i) = profile_y(i) - MaxHeight
            Next
            'To get positive numbers
            For i = 0 To MaxIndex
                profile_y(i) = Math.Abs(profile_y(i))
            Next
        End If

    End Sub

    ''' <summary>
    ''' Creates the x,y profile of circleoid tunnel shape with cunette at the bottom
    ''' </summary>
    ''' <param name="Width">Widest width of the circleoid in m (diameter) </param>
    ''' <param name="Height">Height of the circleoid in m </param>
    ''' <param name="WidthOfCunette">Diameter of the cunette (circle) at the bottom of the tunnel in m </param>
    ''' <param name="HeightOfCircleAboveCunette">Height of the cunette (circle) at the bottom of the tunnel in m </param>
    ''' <param name="WidthOfCircleAboveCunette">Diameter of the cunette (circle) at the top tunnel in m </param>
    ''' <param name="profile_x">x profile of the circleoid/cunette in m (diameter) </param>
    ''' <param name="profile_y">y profile of the circleoid/cunette in m (height)</param>
    ''' <remarks>Step in height and profile has to be already set</remarks>
    Friend Sub CreateShape_Circle_CircleCunette(ByVal Width As Double, ByVal Height As Double, ByVal WidthOfCunette As Double, ByVal HeightOfCircleAboveCunette As Double, ByVal WidthOfCircleAboveCunette As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        'The profile is anticlockwise  
        Dim CurrentHeight As Double
        Dim CurrentWidth As Double

        Dim CircleRadius As Double = Width / 2

        Dim MaxIndex As Integer = CInt(Height / modMain.Fact.HeightStep)
        If Height / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1

        ' Keeps the straight section from narrowing upward. WidthOfCircleAboveCunette is ByVal, so
        ' the clamp affects only this call.
        If WidthOfCircleAboveCunette < WidthOfCunette Then WidthOfCircleAboveCunette = WidthOfCunette
        ' For now this holds the cap height of the upper circle (radius Width/2) below a chord of
        ' WidthOfCircleAboveCunette. It is reassigned two lines further down.
        Dim ScndPoint As Double = GetHeightOfCircleCurveSegment(CircleRadius, WidthOfCircleAboveCunette)

        ' Top of the cunette arc. The upper circle's lowest point is at Height − Width, so its
        ' chord WidthOfCircleAboveCunette sits at Height − Width + cap, and the straight section
        ' of HeightOfCircleAboveCunette ends there. Example: Width 2, Height 2.2, chord 1.6 (cap
        ' 0.4) and HeightOfCircleAboveCunette 0.3 give Firstpoint 0.3 and ScndPoint 0.6.
        Dim Firstpoint As Double = Height - Width + ScndPoint - HeightOfCircleAboveCunette

        ScndPoint = Firstpoint + HeightOfCircleAboveCunette
        ' Radius of the invert arc whose cap of height Firstpoint spans WidthOfCunette, so the arc
        ' reaches WidthOfCunette at Firstpoint. With the numbers above it is (0.25 + 0.09)/0.6 ≈
        ' 0.567.
        Dim CunetteRadius As Double = GetCircleRadius(WidthOfCunette, Firstpoint)

        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        For i = 0 To MaxIndex
            CurrentHeight = i * Fact.HeightStep

            If CurrentHeight <= Firstpoint Then
                CurrentWidth = GetWidthOfCircleCurveSegment(CunetteRadius, CurrentHeight)
            ElseIf CurrentHeight < ScndPoint Then
                ' Linear taper from WidthOfCunette at Firstpoint to WidthOfCircleAboveCunette at
                ' ScndPoint. When HeightOfCircleAboveCunette is 0 the two points coincide and this
                ' branch cannot be reached, so its division never runs.
                CurrentWidth = WidthOfCunette + (CurrentHeight - Firstpoint) * ((WidthOfCircleAboveCunette - WidthOfCunette) / (ScndPoint - Firstpoint))
            Else
                ' Depth from the crown. At ScndPoint it is Width − cap, whose chord equals
                ' WidthOfCircleAboveCunette (1.6 at depth 1.6 for radius 1), so the taper meets
                ' the upper circle.
                CurrentWidth = GetWidthOfCircleCurveSegment(CircleRadius, Height - CurrentHeight)
            End If
            'profiles
            r_(i) = CurrentHeight
            w_(i) = CurrentWidth
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If CurrentHeight <> Height Then
            r_(MaxIndex) = Height
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        'add other side of the circle
        Dim HStep As Integer = 0
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - HStep - 1)) / 2
            profile_y(i) = r_(MaxIndex - HStep - 1)
            HStep = HStep + 1
        Next

    End Sub

    ''' <summary>
    ''' Creates the x,y profile of circle tunnel shape with trapezoid cunette at the bottom
    ''' </summary>
    ''' <param name="Width">Widest width of the circleoid in m (diameter) </param>
    ''' <param name="Height">Height of the circleoid in m </param>
    ''' <param name="WidthOfCunetteBottom">Diameter of the cunette (circle) at the bottom of the cunette (bottom of tunnel)</param>
    ''' <param name="WidthOfCunetteTop">Diameter of the cunette (circle) at the top of the cunette (top tunnel)</param>
    ''' <param name="profile_x">x profile of the circleoid/cunette in m (diameter) </param>
    ''' <param name="profile_y">y profile of the circleoid/cunette in m (height)</param>
    ''' <remarks>Step in height and profile has to be already set</remarks>
    Friend Sub CreateShape_Circle_TrapezoidCunette(ByVal Width As Double, ByVal Height As Double, ByVal WidthOfCunetteBottom As Double, ByVal WidthOfCunetteTop As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        'The profile is anticlockwise  
        Dim CurrentHeight As Double
        Dim CurrentWidth As Double

        Dim CircleRadius As Double = Width / 2

        Dim MaxIndex As Integer = CInt(Height / modMain.Fact.HeightStep)
        If Height / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1

        If WidthOfCunetteTop < WidthOfCunetteBottom Then WidthOfCunetteTop = WidthOfCunetteBottom

        ' Cap height of the upper circle below the chord WidthOfCunetteTop. It is 0 when that
        ' chord is wider than Width.
        Dim HeightOfCircleBelowTrapezoid As Double = GetHeightOfCircleCurveSegment(CircleRadius, WidthOfCunetteTop)
        ' The circle's lowest point is at Height − Width, so the chord WidthOfCunetteTop lies this
        ' far above the invert. Example: Width 2, Height 2.3 and WidthOfCunetteTop 1.6 give cap
        ' 0.4 and HeightOfTrapezoid 0.7.
        Dim HeightOfTrapezoid As Double = Height - Width + HeightOfCircleBelowTrapezoid

        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        For i = 0 To MaxIndex
            CurrentHeight = i * Fact.HeightStep

            If CurrentHeight <= HeightOfTrapezoid Then
                ' Straight sides running from WidthOfCunetteBottom at 0 to WidthOfCunetteTop at
                ' HeightOfTrapezoid. With a bottom width of 1.0 and the numbers above, 0.35 m up
                ' gives 1.0 + 0.35 × 0.6/0.7 = 1.3.
                CurrentWidth = WidthOfCunetteBottom + CurrentHeight * ((WidthOfCunetteTop - WidthOfCunetteBottom) / (HeightOfTrapezoid))
            Else
                ' Depth above the circle's lowest point, which is at HeightOfTrapezoid − cap. At
                ' HeightOfTrapezoid the chord is WidthOfCunetteTop (1.6 at depth 0.4), and at
                ' Height the depth is 2 × radius, so the width is 0.
                CurrentWidth = GetWidthOfCircleCurveSegment(CircleRadius, CurrentHeight - HeightOfTrapezoid + HeightOfCircleBelowTrapezoid)
            End If
            'profiles
            r_(i) = CurrentHeight
            w_(i) = CurrentWidth
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If CurrentHeight <> Height Then
            r_(MaxIndex) = Height
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        'add other side of the circle
        Dim HStep As Integer = 0
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - HStep - 1)) / 2
            profile_y(i) = r_(MaxIndex - HStep - 1)
            HStep = HStep + 1
        Next

    End Sub

    ''' <summary>
    ''' Creates the x,y profile of ellipse shape
    ''' </summary>
    ''' <param name="Width">Widest width of the circleoid in m (diameter) </param>
    ''' <param name="Height">Height of the circleoid in m </param>
    ''' <param name="profile_x">x profile of the circleoid/cunette in m (diameter) </param>
    ''' <param name="profile_y">y profile of the circleoid/cunette in m (height)</param>
    ''' <remarks>Step in height and profile has to be already set</remarks>
    Friend Sub CreateShape_Ellipse(ByVal Width As Double, ByVal Height As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        Dim RadiusX As Double = Width / 2
        Dim RadiusY As Double = Height / 2
        Dim H As Double
        Dim W As Double


        Dim MaxIndex As Integer = CInt(Height / modMain.Fact.HeightStep)
        If Height / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1

        'The profile is anticlockwise  
        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        For i = 0 To MaxIndex
            H = i * Fact.HeightStep
            ' Below RadiusY the depth is taken from the invert, and above it from the crown. The
            ' chord formula is symmetric, so both agree at RadiusY.
            If H <= RadiusY Then
                W = GetWidthOfEllipseCurveSegment(RadiusX, RadiusY, H)
            Else
                W = GetWidthOfEllipseCurveSegment(RadiusX, RadiusY, Height - H)
            End If
            'profiles
            r_(i) = H
            w_(i) = W
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If H <> Height Then
            r_(MaxIndex) = Height
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        'add other half
        Dim i_ As Integer = 0
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - i_ - 1)) / 2
            profile_y(i) = r_(MaxIndex - i_ - 1)
            i_ = i_ + 1
        Next

    End Sub

    ''' <summary>
    ''' Creates the x,y profile of oval tunnel shape (half circle at the top, half circle at the bottom and rectangle between them)
    ''' </summary>
    ''' <param name="Width">Widest width of the oval  in m</param>
    ''' <param name="Height">Height of the oval in m</param>
    ''' <param name="profile_x">x profile of the circleoid/cunette in m (diameter)</param>
    ''' <param name="profile_y">y profile of the circleoid/cunette in m (height)</param>
    ''' <remarks>Step in height and profile has to be already set</remarks>
    Friend Sub CreateShape_Oval(ByVal Width As Double, ByVal Height As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        Dim CurrentHeight As Double
        Dim CurrentWidth As Double

        Dim Radius As Double = Width / 2

        Dim MaxIndex As Integer = CInt(Height / modMain.Fact.HeightStep)
        If Height / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1
        'The profile is anticlockwise  
        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        For i = 0 To MaxIndex
            CurrentHeight = i * Fact.HeightStep
            ' Bottom semicircle up to Radius, constant Width up to Height − Radius, then the top
            ' semicircle. When Height < Width the straight band is empty and the width passes from
            ' the bottom arc to the top arc at H = Radius.
            If CurrentHeight < Radius Then
                CurrentWidth = GetWidthOfCircleCurveSegment(Radius, CurrentHeight)
            ElseIf Radius <= CurrentHeight AndAlso CurrentHeight <= Height - Radius Then
                CurrentWidth = Width
            Else
                CurrentWidth = GetWidthOfCircleCurveSegment(Radius, Height - CurrentHeight)
            End If
            'profiles
            r_(i) = CurrentHeight
            w_(i) = CurrentWidth
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If CurrentHeight <> Height Then
            r_(MaxIndex) = Height
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        Dim C_VIndex As Integer = 0
        'add other half
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - C_VIndex - 1)) / 2
            profile_y(i) = r_(MaxIndex - C_VIndex - 1)
            C_VIndex = C_VIndex + 1
        Next

    End Sub

#Region "Rectangle "

    ''' <summary>
    ''' Creates the x,y profile of regular rectangle tunnel shape (inc. top)
    ''' </summary>
    ''' <param name="Width">Width of the rectangle in m</param>
    ''' <param name="Height">Height of the rectangle in m</param>
    ''' <param name="profile_x">x profile of the circleoid/cunette in m (diameter)</param>
    ''' <param name="profile_y">y profile of the circleoid/cunette in m (height)</param>
    ''' <remarks>Step in height and profile has to be already set</remarks>
    Friend Sub CreateShape_Rectangle(ByVal Width As Double, ByVal Height As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        Dim H As Double
        Dim W As Double
        Dim MaxIndex As Integer = CInt(Height / modMain.Fact.HeightStep)
        If Height / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1
        ' Two extra slots per half. Index 0 holds the floor centre (0, 0), and the slot after the
        ' last sample holds the roof centre, so floor and roof become horizontal edges. Example
        ' with Height 1 and step 0.5: the right half is (0,0), (W/2,0), (W/2,0.5), (W/2,1), (0,1),
        ' and indices 5–8 mirror r_(0) to r_(3).
        MaxIndex = MaxIndex + 2

        'The profile is anticlockwise  
        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        ' Back to the index of the last height sample. The roof-centre slot is filled after the
        ' loop.
        MaxIndex = MaxIndex - 1
        r_(0) = 0
        w_(0) = 0
        profile_x(0) = 0
        profile_y(0) = 0

        W = Width
        For i = 1 To MaxIndex
            ' Uses i − 1 because index 0 is the floor centre, so index 1 is the floor corner at
            ' height 0.
            H = (i - 1) * Fact.HeightStep
            r_(i) = H
            w_(i) = W
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If H <> Height Then
            r_(MaxIndex) = Height
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        ' Roof centre at the height of the last sample, closing the top edge before the mirror.
        MaxIndex = MaxIndex + 1
        profile_x(MaxIndex) = 0
        profile_y(MaxIndex) = r_(MaxIndex - 1)

        Dim i_ As Integer = 0

        'add other half
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - i_ - 1)) / 2
            profile_y(i) = r_(MaxIndex - i_ - 1)
            i_ = i_ + 1
        Next

    End Sub

    ''' <summary>
    ''' Creates the x,y profile of rectangle tunnel shape with circle segment cut at the bottom
    ''' </summary>
    ''' <param name="Width">Width of the rectangle in m</param>
    ''' <param name="Height">Height of the rectangle in m</param>
    ''' <param name="HeightOfCircle">Height of the circle cutting the rectangle at the bottom</param>
    ''' <param name="profile_x">x profile of the circleoid/cunette in m (diameter)</param>
    ''' <param name="profile_y">y profile of the circleoid/cunette in m (height)</param>
    ''' <remarks>Step in height and profile has to be already set</remarks>
    Friend Sub CreateShape_Rectangle_CircleSegmentBottom(ByVal Width As Double, ByVal Height As Double, ByVal HeightOfCircle As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        Dim H As Double
        Dim W As Double
        ' Radius of the bottom arc whose cap of height HeightOfCircle spans Width, so the arc
        ' meets the walls at HeightOfCircle.
        Dim CunetteRadius As Double = GetCircleRadius(Width, HeightOfCircle)
        Dim MaxIndex As Integer = CInt(Height / modMain.Fact.HeightStep)
        If Height / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1

        MaxIndex = MaxIndex + 2

        'The profile is anticlockwise  
        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        MaxIndex = MaxIndex - 1
        r_(0) = 0
        w_(0) = 0
        profile_x(0) = 0
        profile_y(0) = 0

        For i = 1 To MaxIndex
            ' Index 0 already holds the floor centre, where the bottom arc has width 0, so
            ' sampling starts one step up.
            H = i * Fact.HeightStep
            If H < HeightOfCircle Then
                W = GetWidthOfCircleCurveSegment(CunetteRadius, H)
            Else
                W = Width
            End If
            'profiles
            r_(i) = H
            w_(i) = W
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If H <> Height Then
            r_(MaxIndex) = Height
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        MaxIndex = MaxIndex + 1
        profile_x(MaxIndex) = 0
        profile_y(MaxIndex) = r_(MaxIndex - 1)

        Dim C_VIndex As Integer = 0
        'add other half
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - C_VIndex - 1)) / 2
            profile_y(i) = r_(MaxIndex - C_VIndex - 1)
            C_VIndex = C_VIndex + 1
        Next

    End Sub

    ''' <summary>
    ''' Creates the x,y profile of rectangle tunnel shape with circle segment cut at the top
    ''' </summary>
    ''' <param name="Width">Width of the rectangle in m</param>
    ''' <param name="Height">Height of the rectangle in m</param>
    ''' <param name="HeightOfCircle">Height of the circle cutting the rectangle at the top</param>
    ''' <param name="profile_x">x profile of the circleoid/cunette in m (diameter)</param>
    ''' <param name="profile_y">y profile of the circleoid/cunette in m (height)</param>
    ''' <remarks>Step in height and profile has to be already set</remarks>
    Friend Sub CreateShape_Rectangle_CircleSegmentTop(ByVal Width As Double, ByVal Height As Double, ByVal HeightOfCircle As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        Dim H As Double
        Dim W As Double
        ' Radius chosen so the arc's chord is Width at depth HeightOfCircle. For example, Width 2
        ' and HeightOfCircle 0.4 give (1 + 0.16)/0.8 = 1.45.
        Dim CunetteRadius As Double = GetCircleRadius(Width, HeightOfCircle)
        Dim MaxIndex As Integer = CInt(Height / modMain.Fact.HeightStep)
        If Height / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1

        MaxIndex = MaxIndex + 2

        'The profile is anticlockwise  
        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        MaxIndex = MaxIndex - 1
        r_(0) = 0
        w_(0) = 0
        profile_x(0) = 0
        profile_y(0) = 0

        For i = 1 To MaxIndex
            H = (i - 1) * Fact.HeightStep
            If H > Height - HeightOfCircle Then
                ' Depth below the crown. Where the walls end it equals HeightOfCircle, which gives
                ' chord Width.
                W = GetWidthOfCircleCurveSegment(CunetteRadius, Height - H)
            Else
                W = Width
            End If
            'profiles
            r_(i) = H
            w_(i) = W
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If H <> Height Then
            r_(MaxIndex) = Height
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        MaxIndex = MaxIndex + 1
        profile_x(MaxIndex) = 0
        profile_y(MaxIndex) = r_(MaxIndex - 1)

        Dim C_VIndex As Integer = 0
        'add other half
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - C_VIndex - 1)) / 2
            profile_y(i) = r_(MaxIndex - C_VIndex - 1)
            C_VIndex = C_VIndex + 1
        Next

    End Sub

    ''' <summary>
    ''' Creates the x,y profile of rectangle tunnel shape with circle segment cut at the top and bottom
    ''' </summary>
    ''' <param name="Width">Width of the rectangle in m</param>
    ''' <param name="Height">Height of the rectangle in m</param>
    ''' <param name="HeightOfTopCircle">Height of the circle cutting the rectangle at the top</param>
    ''' <param name="HeightOfBottomCircle">Height of the circle cutting the rectangle at the top</param>
    ''' <param name="profile_x">x profile of the circleoid/cunette in m (diameter)</param>
    ''' <param name="profile_y">y profile of the circleoid/cunette in m (height)</param>
    ''' <remarks>Step in height and profile has to be already set</remarks>
    Friend Sub CreateShape_Rectangle_CircleSegmentTopAndBottom(ByVal Width As Double, ByVal Height As Double, ByVal HeightOfTopCircle As Double, ByVal HeightOfBottomCircle As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        Dim H As Double
        Dim W As Double
        ' Both arcs span the full Width, at their own cap heights.
        Dim BottomRadius As Double = GetCircleRadius(Width, HeightOfBottomCircle)
        Dim TopRadius As Double = GetCircleRadius(Width, HeightOfTopCircle)
        Dim MaxIndex As Integer = CInt(Height / modMain.Fact.HeightStep)
        If Height / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1

        'The profile is anticlockwise  
        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        r_(0) = 0
        w_(0) = 0
        profile_x(0) = 0
        profile_y(0) = 0

        For i = 1 To MaxIndex
            H = i * Fact.HeightStep
            If H < HeightOfBottomCircle Then
                W = GetWidthOfCircleCurveSegment(BottomRadius, H)
            ElseIf H > Height - HeightOfTopCircle Then
                W = GetWidthOfCircleCurveSegment(TopRadius, Height - H)
            Else
                W = Width
            End If
            'profiles
            r_(i) = H
            w_(i) = W
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If H <> Height Then
            r_(MaxIndex) = Height
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        Dim C_VIndex As Integer = 0
        'add other half
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - C_VIndex - 1)) / 2
            profile_y(i) = r_(MaxIndex - C_VIndex - 1)
            C_VIndex = C_VIndex + 1
        Next

    End Sub

    ''' <summary>
    ''' Creates the x,y profile of rectangle tunnel shape with ellipse segment cut at the top
    ''' </summary>
    ''' <param name="Width">Width of the rectangle in m</param>
    ''' <param name="Height">Height of the rectangle in m</param>
    ''' <param name="TopRadius">Radius of the ellipse (circle) cutting the rectangle at the top in m</param>
    ''' <param name="profile_x">x profile of the circleoid/cunette in m (diameter)</param>
    ''' <param name="profile_y">y profile of the circleoid/cunette in m (height)</param>
    ''' <remarks>Step in height and profile has to be already set</remarks>
    Friend Sub CreateShape_Rectangle_EllipticSegmentTop(ByVal Width As Double, ByVal Height As Double, ByVal TopRadius As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        Dim H As Double
        Dim W As Double

        Dim MaxIndex As Integer = CInt(Height / modMain.Fact.HeightStep)
        If Height / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1

        MaxIndex = MaxIndex + 2

        'The profile is anticlockwise  
        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        MaxIndex = MaxIndex - 1
        r_(0) = 0
        w_(0) = 0
        profile_x(0) = 0
        profile_y(0) = 0

        For i = 1 To MaxIndex
            H = (i - 1) * Fact.HeightStep
            If H > Height - TopRadius Then
                ' Half-ellipse with semi-axes Width/2 and TopRadius. At H = Height − TopRadius the
                ' depth equals TopRadius, which gives the full Width, so the walls meet it without
                ' a step.
                W = GetWidthOfEllipseCurveSegment(Width / 2, TopRadius, Height - H)
            Else
                W = Width
            End If
            'profiles
            r_(i) = H
            w_(i) = W
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If H <> Height Then
            r_(MaxIndex) = Height
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        MaxIndex = MaxIndex + 1
        profile_x(MaxIndex) = 0
        profile_y(MaxIndex) = r_(MaxIndex - 1)

        Dim C_VIndex As Integer = 0
        'add other half
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - C_VIndex - 1)) / 2
            profile_y(i) = r_(MaxIndex - C_VIndex - 1)
            C_VIndex = C_VIndex + 1
        Next

    End Sub
#End Region

    ''' <summary>
    ''' Creates the x,y profile of regular trapezoid tunnel shape (inc. top)
    ''' </summary>
    ''' <param name="Width">Width of the rectangle in m</param>
    ''' <param name="Height">Height of the rectangle in m</param>
    ''' <param name="BedWidth">Width of the trapezoid at the bottom in m</param>
    ''' <param name="profile_x">x profile of the circleoid/cunette in m (diameter)</param>
    ''' <param name="profile_y">y profile of the circleoid/cunette in m (height)</param>
    ''' <remarks>Step in height and profile has to be already set</remarks>
    Friend Sub CreateShape_Trapezoid(ByVal Width As Double, ByVal Height As Double, ByVal BedWidth As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        Dim H As Double
        Dim W As Double
        Dim MaxIndex As Integer = CInt(Height / modMain.Fact.HeightStep)
        If Height / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1
        MaxIndex = MaxIndex + 2

        'The profile is anticlockwise  
        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        MaxIndex = MaxIndex - 1
        ' kp is the horizontal run of one side per metre of height. Width 3, BedWidth 1 and Height
        ' 2 give 0.5, so 1 m up the width is 1 + 2 × 0.5 = 2.
        Dim kp As Double = (Width - BedWidth) / (2 * Height)

        r_(0) = 0
        w_(0) = 0
        profile_x(0) = 0
        profile_y(0) = 0

        For i = 1 To MaxIndex
            H = (i - 1) * Fact.HeightStep
            W = BedWidth + 2 * (H * kp)
            'profiles
            r_(i) = H
            w_(i) = W
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If H <> Height Then
            r_(MaxIndex) = Height
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        MaxIndex = MaxIndex + 1
        profile_x(MaxIndex) = 0
        profile_y(MaxIndex) = r_(MaxIndex - 1)

        Dim C_VIndex As Integer = 0
        'add other half
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - C_VIndex - 1)) / 2
            profile_y(i) = r_(MaxIndex - C_VIndex - 1)
            C_VIndex = C_VIndex + 1
        Next

    End Sub

    ''' <summary>
    ''' Creates the x,y profile of trapezoid tunnel shape with circle segment cut at the top
    ''' </summary>
    ''' <param name="Width">Width of the rectangle in m</param>
    ''' <param name="Height">Height of the rectangle in m</param>
    ''' <param name="BedWidth">Width of the trapezoid at the bottom in m</param>
    ''' <param name="HeightOfCircle">Height of the circle cutting the rectangle at the top in m</param>
    ''' <param name="profile_x">x profile of the circleoid/cunette in m (diameter)</param>
    ''' <param name="profile_y">y profile of the circleoid/cunette in m (height)</param>
    ''' <remarks>Step in height and profile has to be already set</remarks>
    Friend Sub CreateShape_Trapezoid_CircleSegmentTop(ByVal Width As Double, ByVal Height As Double, ByVal BedWidth As Double,
                                                          ByVal HeightOfCircle As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        Dim H As Double
        Dim W As Double
        Dim TopRadius As Double = GetCircleRadius(Width, HeightOfCircle)
        Dim MaxIndex As Integer = CInt(Height / modMain.Fact.HeightStep)
        If Height / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1
        MaxIndex = MaxIndex + 2
        'The profile is anticlockwise  
        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)
        MaxIndex = MaxIndex - 1
        ' The sides slope only over Height − HeightOfCircle, so they reach Width exactly where the
        ' top arc starts. That arc's radius gives chord Width at depth HeightOfCircle.
        Dim kp As Double = (Width - BedWidth) / (2 * (Height - HeightOfCircle))

        'add first point
        r_(0) = 0
        w_(0) = 0
        profile_x(0) = 0
        profile_y(0) = 0
        'others
        For i = 1 To MaxIndex
            H = (i - 1) * Fact.HeightStep
            'Each point
            If H > Height - HeightOfCircle Then
                W = GetWidthOfCircleCurveSegment(TopRadius, Height - H)
            Else
                W = BedWidth + 2 * (H * kp)
            End If
            'profiles
            r_(i) = H
            w_(i) = W
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If H <> Height Then
            r_(MaxIndex) = Height
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        MaxIndex = MaxIndex + 1
        profile_x(MaxIndex) = 0
        profile_y(MaxIndex) = r_(MaxIndex - 1)

        Dim C_VIndex As Integer = 0
        'add other half
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - C_VIndex - 1)) / 2
            profile_y(i) = r_(MaxIndex - C_VIndex - 1)
            C_VIndex = C_VIndex + 1
        Next

    End Sub

    ''' <summary>
    ''' Creates the x,y profile of trapezoid tunnel shape with circle segment cut at the bottom
    ''' </summary>
    ''' <param name="Width">Width of the rectangle in m</param>
    ''' <param name="Height">Height of the rectangle in m</param>
    ''' <param name="BedWidth">Width of the trapezoid at the bottom in m</param>
    ''' <param name="HeightOfCircle">Height of the circle cutting the trapezoid at the bottom in m</param>
    ''' <param name="profile_x">x profile of the circleoid/cunette in m (diameter)</param>
    ''' <param name="profile_y">y profile of the circleoid/cunette in m (height)</param>
    ''' <remarks>Step in height and profile has to be already set</remarks>
    Friend Sub CreateShape_Trapezoid_CircleSegmentBottom(ByVal Width As Double, ByVal Height As Double, ByVal BedWidth As Double,
                                                             ByVal HeightOfCircle As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        Dim H As Double
        Dim W As Double
        ' The arc under the bed spans BedWidth at cap height HeightOfCircle. The sides start from
        ' BedWidth there and reach Width at Height.
        Dim CunetteRadius As Double = GetCircleRadius(BedWidth, HeightOfCircle)
        Dim MaxIndex As Integer = CInt(Height / modMain.Fact.HeightStep)
        If Height / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1
        MaxIndex = MaxIndex + 2

        'The profile is anticlockwise  
        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        MaxIndex = MaxIndex - 1
        Dim kp As Double = (Width - BedWidth) / (2 * (Height - HeightOfCircle))

        'add first point
        r_(0) = 0
        w_(0) = 0
        profile_x(0) = 0
        profile_y(0) = 0

        For i = 1 To MaxIndex
            H = i * Fact.HeightStep
            If H < HeightOfCircle Then
                W = GetWidthOfCircleCurveSegment(CunetteRadius, H)
            Else
                W = BedWidth + 2 * ((H - HeightOfCircle) * kp)
            End If
            'profiles
            r_(i) = H
            w_(i) = W
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If H <> Height Then
            r_(MaxIndex) = Height
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        MaxIndex = MaxIndex + 1
        profile_x(MaxIndex) = 0
        profile_y(MaxIndex) = r_(MaxIndex - 1)

        Dim C_VIndex As Integer = 0
        'add other half
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - C_VIndex - 1)) / 2
            profile_y(i) = r_(MaxIndex - C_VIndex - 1)
            C_VIndex = C_VIndex + 1
        Next

    End Sub

    ''' <summary>
    ''' Creates the x,y profile of trapezoid tunnel shape with circle segment cut at the top and bottom
    ''' </summary>
    ''' <param name="Width">Width of the rectangle in m</param>
    ''' <param name="Height">Height of the rectangle in m</param>
    ''' <param name="BedWidth">Width of the trapezoid at the bottom in m</param>
    ''' <param name="HeightOfTopCircle">Height of the circle cutting the trapezoid at the top in m</param>
    ''' <param name="HeightOfBottomCircle">Height of the circle cutting the trapezoid at the bottom in m</param>
    ''' <param name="profile_x">x profile of the circleoid/cunette in m (diameter)</param>
    ''' <param name="profile_y">y profile of the circleoid/cunette in m (height)</param>
    ''' <remarks>Step in height and profile has to be already set</remarks>
    Friend Sub CreateShape_Trapezoid_CircleSegmentTopAndBottom(ByVal Width As Double, ByVal Height As Double, ByVal BedWidth As Double,
                                                                   ByVal HeightOfTopCircle As Double, ByVal HeightOfBottomCircle As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        Dim H As Double
        Dim W As Double
        ' The bottom arc spans BedWidth and the top arc spans Width.
        Dim BottomRadius As Double = GetCircleRadius(BedWidth, HeightOfBottomCircle)
        Dim TopRadius As Double = GetCircleRadius(Width, HeightOfTopCircle)
        Dim MaxIndex As Integer = CInt(Height / modMain.Fact.HeightStep)
        If Height / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1
        'The profile is anticlockwise  
        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)
        ' The sloped band runs from HeightOfBottomCircle to Height − HeightOfTopCircle, with
        ' BedWidth at its foot and Width at its head, matching the chords of both arcs.
        Dim kp As Double = (Width - BedWidth) / (2 * (Height - HeightOfTopCircle - HeightOfBottomCircle))

        r_(0) = 0
        w_(0) = 0
        profile_x(0) = 0
        profile_y(0) = 0

        For i = 1 To MaxIndex
            H = i * Fact.HeightStep
            If H < HeightOfBottomCircle Then
                W = GetWidthOfCircleCurveSegment(BottomRadius, H)
            ElseIf H > Height - HeightOfTopCircle Then
                W = GetWidthOfCircleCurveSegment(TopRadius, Height - H)
            Else
                W = BedWidth + 2 * ((H - HeightOfBottomCircle) * kp)
            End If
            'profiles
            r_(i) = H
            w_(i) = W
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If H <> Height Then
            r_(MaxIndex) = Height
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        Dim C_VIndex As Integer = 0
        'add other half
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - C_VIndex - 1)) / 2
            profile_y(i) = r_(MaxIndex - C_VIndex - 1)
            C_VIndex = C_VIndex + 1
        Next

    End Sub

    ''' <summary>
    ''' Creates the x,y profile of trapezoid tunnel shape with ellipse segment cut at the top
    ''' </summary>
    ''' <param name="Width">Width of the rectangle in m</param>
    ''' <param name="Height">Height of the rectangle in m</param>
    ''' <param name="BedWidth">Width of the trapezoid at the bottom in m</param>
    ''' <param name="TopRadius">Radius of the ellipse segment at the top of the circle cutting the trapezoid at the bottom in m</param>
    ''' <param name="profile_x">x profile of the circleoid/cunette in m (diameter)</param>
    ''' <param name="profile_y">y profile of the circleoid/cunette in m (height)</param>
    ''' <remarks>Step in height and profile has to be already set</remarks>
    Friend Sub CreateShape_Trapezoid_EllipticSegmentTop(ByVal Width As Double, ByVal Height As Double, ByVal BedWidth As Double,
                                                            ByVal TopRadius As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        Dim H As Double
        Dim W As Double
        Dim MaxIndex As Integer = CInt(Height / modMain.Fact.HeightStep)
        If Height / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1
        MaxIndex = MaxIndex + 2
        'The profile is anticlockwise  
        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        MaxIndex = MaxIndex - 1
        ' Slope over Height − TopRadius. Above it, a half-ellipse with semi-axes Width/2 and
        ' TopRadius starts at the full Width.
        Dim kp As Double = (Width - BedWidth) / (2 * (Height - TopRadius))

        'add first point
        r_(0) = 0
        w_(0) = 0
        profile_x(0) = 0
        profile_y(0) = 0
        For i = 1 To MaxIndex
            H = (i - 1) * Fact.HeightStep
            'Each point
            If H > Height - TopRadius Then
                W = GetWidthOfEllipseCurveSegment(Width / 2, TopRadius, Height - H)
            Else
                W = BedWidth + 2 * (H * kp)
            End If
            'profiles
            r_(i) = H
            w_(i) = W
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If H <> Height Then
            r_(MaxIndex) = Height
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        MaxIndex = MaxIndex + 1
        profile_x(MaxIndex) = 0
        profile_y(MaxIndex) = r_(MaxIndex - 1)

        Dim C_VIndex As Integer = 0
        'add other half
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - C_VIndex - 1)) / 2
            profile_y(i) = r_(MaxIndex - C_VIndex - 1)
            C_VIndex = C_VIndex + 1
        Next

    End Sub

#Region " Egg shaped profiles"

    ''' <summary>
    ''' Creates the x,y profile of Egg tunnel shape (inc. top)
    ''' </summary>
    ''' <param name="Width">Max width of the egg in m</param>
    ''' <param name="Height">TotalHeight of the egg in m</param>
    ''' <param name="profile_x">x profile of the circleoid/cunette in m (diameter)</param>
    ''' <param name="profile_y">y profile of the circleoid/cunette in m (height)</param>
    ''' <remarks>Step in height and profile has to be already set</remarks>
    Friend Sub CreateShape_Egg(ByVal Width As Double, ByRef Height As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        ' Height is ByRef and is always overwritten with 3 × Width/2 = 1.5 × Width, so the value
        ' passed in is ignored. For example, Width 1.2 gives Height 1.8.
        Dim RadiusOnTheSideS As Double = Width / 2
        Dim RadiusOnTheTop_Bottom As Double = 0.2 * RadiusOnTheSideS

        'Egg-shape is always 3x RadiusOnTheSideS
        Height = 3 * RadiusOnTheSideS

        Dim H As Double
        Dim W As Double

        'The profile is anticlockwise  
        Dim MaxIndex As Integer = CInt(Height / modMain.Fact.HeightStep)
        If Height / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1
        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        For i = 0 To MaxIndex
            H = i * Fact.HeightStep
            ' R here is RadiusOnTheSideS. The invert arc has radius 0.5R, and at H = 0.2R its
            ' chord is 2·sqrt(0.2 × 0.8)R = 0.8R. The side arcs give the same 0.8R at that height,
            ' so the outline has no step.
            If H <= RadiusOnTheTop_Bottom Then
                W = GetWidthOfCircleCurveSegment(0.5 * RadiusOnTheSideS, H)
            ElseIf RadiusOnTheTop_Bottom < H AndAlso H <= 2 * RadiusOnTheSideS Then
                ' A circle of radius 3R has chord 2·sqrt(9R² − (2R − H)²) at depth R + H.
                ' Subtracting 4R leaves a half-width of sqrt(9R² − (2R − H)²) − 2R. These are side
                ' arcs of radius 3R, centred at height 2R and 2R across the axis. They give 0.8R
                ' at H = 0.2R and 2R, the full Width, at H = 2R.
                W = GetWidthOfCircleCurveSegment(3 * RadiusOnTheSideS, RadiusOnTheSideS + H)
                W = W - 4 * RadiusOnTheSideS
            Else
                ' Crown semicircle of radius R centred at height 2R. The depth from the crown, 3R
                ' − H, equals R at H = 2R, where the chord is the full Width.
                W = GetWidthOfCircleCurveSegment(RadiusOnTheSideS, Height - H)
            End If
            'profiles
            r_(i) = H
            w_(i) = W
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If H <> Height Then
            r_(MaxIndex) = Height
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        Dim C_VIndex As Integer = 0
        'add other half
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - C_VIndex - 1)) / 2
            profile_y(i) = r_(MaxIndex - C_VIndex - 1)
            C_VIndex = C_VIndex + 1
        Next

    End Sub

    ''' <summary>
    ''' Creates the x,y profile of Egg tunnel shape (oversized at its top) 
    ''' </summary>
    ''' <param name="Width">Max width of the egg in m</param>
    ''' <param name="Height">TotalHeight of the egg in m</param>
    ''' <param name="profile_x">x profile of the circleoid/cunette in m (diameter)</param>
    ''' <param name="profile_y">y profile of the circleoid/cunette in m (height)</param>
    ''' <remarks>Step in height and profile has to be already set</remarks>
    Friend Sub CreateShape_Egg_OverSized(ByVal Width As Double, ByRef Height As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        Dim RadiusOnTheSideS As Double = Width / 2
        Dim RadiusOnTheTop_Bottom As Double = 0.2 * RadiusOnTheSideS
        ' Height is ByRef and is always overwritten with 3.5 × Width/2 = 1.75 × Width.
        Height = 3.5 * RadiusOnTheSideS
        Dim H As Double
        Dim W As Double
        'The profile is anticlockwise  
        Dim MaxIndex As Integer = CInt(Height / modMain.Fact.HeightStep)
        If Height / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1
        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        For i = 0 To MaxIndex
            H = i * Fact.HeightStep
            If H <= RadiusOnTheTop_Bottom Then
                W = GetWidthOfCircleCurveSegment(0.5 * RadiusOnTheSideS, H)
            ElseIf RadiusOnTheTop_Bottom < H AndAlso H <= 2.8 * RadiusOnTheSideS Then
                W = GetWidthOfCircleCurveSegment(3 * RadiusOnTheSideS, RadiusOnTheSideS + H)
                W = W - 4 * RadiusOnTheSideS
            Else
                W = GetWidthOfCircleCurveSegment(0.917 * RadiusOnTheSideS, Height - H)
            End If
            'profiles
            r_(i) = H
            w_(i) = W
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If H <> Height Then
            r_(MaxIndex) = Height
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        Dim C_VIndex As Integer = 0
        'add other half
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - C_VIndex - 1)) / 2
            profile_y(i) = r_(MaxIndex - C_VIndex - 1)
            C_VIndex = C_VIndex + 1
        Next

    End Sub

    ''' <summary>
    ''' Creates the x,y profile of Egg tunnel shape (oversized at its top)  
    ''' </summary>
    ''' <param name="Width">Max width of the egg in m</param>
    ''' <param name="Height">TotalHeight of the egg in m</param>
    ''' <param name="profile_x">x profile of the circleoid/cunette in m (diameter)</param>
    ''' <param name="profile_y">y profile of the circleoid/cunette in m (height)</param>
    ''' <remarks>Step in height and profile has to be already set</remarks>
    Friend Sub CreateShape_Egg_Universal(ByVal Width As Double, ByVal Height As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        Dim H As Double
        Dim W As Double
        Dim TopTurtleBackStart As Double
        Dim UpperRadius As Double
        Dim RadiusOnTheSideS As Double = Width / 2
        Dim RadiusOnTheTop_Bottom As Double = 0.2 * RadiusOnTheSideS

        Dim MaxIndex As Integer = CInt(Height / modMain.Fact.HeightStep)
        If Height / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1

        'Egg-shape is always 3x RadiusOnTheSideS
        'Find solution of egg over sizing (sides of the circles in the top portion (1)r1(bottom,top) ,(2)r2(on the sides)
        If Height <> 3 * RadiusOnTheSideS Then
            ' For any height other than 3R, the side arcs continue TopTurtleBackStart above 2R and
            ' the crown uses UpperRadius. At exactly 3R the solver would return 0 and R, and the
            ' else branch sets those values directly. Height is ByVal here.
            FindSolutionOfEggOverSizing(RadiusOnTheSideS, Height, TopTurtleBackStart, UpperRadius)
        Else
            TopTurtleBackStart = 0
            UpperRadius = RadiusOnTheSideS
        End If

        'The profile is anticlockwise  
        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        For i = 0 To MaxIndex
            H = i * Fact.HeightStep
            If H <= RadiusOnTheTop_Bottom Then
                W = GetWidthOfCircleCurveSegment(0.5 * RadiusOnTheSideS, H)
            ElseIf RadiusOnTheTop_Bottom < H AndAlso H <= 2 * RadiusOnTheSideS + TopTurtleBackStart Then
                W = GetWidthOfCircleCurveSegment(3 * RadiusOnTheSideS, RadiusOnTheSideS + H)
                W = W - 4 * RadiusOnTheSideS
            Else
                ' Crown arc of UpperRadius, measured down from Height.
                W = GetWidthOfCircleCurveSegment(UpperRadius, Height - H)
            End If
            'profiles
            r_(i) = H
            w_(i) = W
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If H <> Height Then
            r_(MaxIndex) = Height
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        Dim C_VIndex As Integer = 0
        'add other half
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - C_VIndex - 1)) / 2
            profile_y(i) = r_(MaxIndex - C_VIndex - 1)
            C_VIndex = C_VIndex + 1
        Next

    End Sub

#End Region

#Region "Mouth"

    Friend Sub CreateShape_Mouth(ByVal Width As Double, ByRef Height As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        Dim H As Double
        Dim W As Double
        ' Height is ByRef and is always overwritten with 1.268 × Width/2 = 0.634 × Width, so the
        ' value passed in is ignored.
        Dim R As Double = Width / 2
        'Mouth-shape is always 1.268x R
        Height = 1.268 * R
        Dim Elliptic_H As Double = 0.268 * R


        'x = 1.0*cos(a); y = cos(a) + sin(a) ====>>  x^2 + (y -1)^2 = 1
        'yy = y - 0.268; x = 1.0*cos(a); yy = sin(a) ====>>  x^2 + yy^2 = 1.0
        'x = 1.0*cos(a); y = sin(a);         a = acos(x) ya = asin(y) =acos(1-sin(y))


        'The profile is anticlockwise  
        Dim MaxIndex As Integer
        MaxIndex = CInt(Height / modMain.Fact.HeightStep)
        If Height / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1

        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        For i = 0 To MaxIndex
            H = i * Fact.HeightStep
            ' Invert arc of radius Width (2R) up to Elliptic_H, then a crown semicircle of radius
            ' R measured down from Height. At H = 0.268R the crown depth is R (chord 2R), and the
            ' invert chord is 2·sqrt(0.268 × 3.732)R ≈ 2.000R. The two meet at the full Width.
            If H <= Elliptic_H Then
                W = GetWidthOfCircleCurveSegment(Width, H)
            Else
                W = GetWidthOfCircleCurveSegment(R, Height - H)
            End If
            'profiles
            r_(i) = H
            w_(i) = W
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If H <> Height Then
            r_(MaxIndex) = Height
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        Dim C_VIndex As Integer = 0
        'add other half
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - C_VIndex - 1)) / 2
            profile_y(i) = r_(MaxIndex - C_VIndex - 1)
            C_VIndex = C_VIndex + 1
        Next

    End Sub

    Friend Sub CreateShape_Mouth_Oversized_WithVerticalSides(ByVal Width As Double, ByVal Height As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        Dim Radius As Double = Width / 2
        ' Cap height of a circle of radius Width below a chord of Width: Width − sqrt(Width² −
        ' Width²/4) ≈ 0.134 × Width. The invert arc reaches the full Width there, and vertical
        ' walls continue it up to Height − Radius.
        Dim MinHeight As Double = GetHeightOfCircleCurveSegment(Width, Width)
        Dim MaxIndex As Integer = CInt(Height / modMain.Fact.HeightStep)
        If Height / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1
        'The profile is anticlockwise  
        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        Dim H As Double
        Dim W As Double
        For i = 0 To MaxIndex
            H = i * Fact.HeightStep
            If H <= MinHeight Then
                W = GetWidthOfCircleCurveSegment(Width, H)
            ElseIf H <= (Height - Radius) Then
                W = Width
            Else
                W = GetWidthOfCircleCurveSegment(Radius, Height - H)
            End If
            'profiles
            r_(i) = H
            w_(i) = W
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If H <> Height Then
            r_(MaxIndex) = Height
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        Dim C_VIndex As Integer = 0
        'add other half
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - C_VIndex - 1)) / 2
            profile_y(i) = r_(MaxIndex - C_VIndex - 1)
            C_VIndex = C_VIndex + 1
        Next

    End Sub

    Friend Sub CreateShapeMouth_Universal_WithElipticBottom(ByVal Width As Double, ByVal Height As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        Dim Radius As Double = Width / 2
        Dim RadiusX As Double = Width / 2
        ' The bottom half-ellipse has height Height − Radius and reaches the full Width at its
        ' centre line, where the crown semicircle starts. If Height ≤ Radius, RadiusY is not
        ' positive and every sample above 0 uses the crown branch.
        Dim RadiusY As Double = Height - Radius
        Dim H As Double
        Dim W As Double
        Dim MaxIndex As Integer = CInt(Height / modMain.Fact.HeightStep)
        If Height / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1
        'The profile is anticlockwise  
        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        For i = 0 To MaxIndex
            H = i * Fact.HeightStep
            If H <= RadiusY Then
                W = GetWidthOfEllipseCurveSegment(RadiusX, RadiusY, H)
            Else
                W = GetWidthOfCircleCurveSegment(Radius, Height - H)
            End If
            'profiles
            r_(i) = H
            w_(i) = W
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If H <> Height Then
            r_(MaxIndex) = Height
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        Dim C_VIndex As Integer = 0
        'add other half
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - C_VIndex - 1)) / 2
            profile_y(i) = r_(MaxIndex - C_VIndex - 1)
            C_VIndex = C_VIndex + 1
        Next

    End Sub

    ''' <summary>
    ''' Creates the x,y profile of mouth tunnel shape where the bottom half is creeated 
    ''' by circle and top half by ellipse
    ''' </summary>
    ''' <param name="Width">Widest width of the circleoid in m (diameter) </param>
    ''' <param name="Height">Height of the mout until the apparent crossing with the circle portion </param>
    ''' <param name="profile_x">x profile of the circleoid/cunette in m (diameter)</param>
    ''' <param name="profile_y">y profile of the circleoid/cunette in m (height)</param>
    ''' <remarks>Step in height and profile has to be already set</remarks>
    Friend Sub CreateShape_Mouth_Universal_ByCircleSegments(ByVal Width As Double, ByVal Height As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        Dim CurrentHeight As Double
        Dim CurrentWidth As Double

        Dim RadiusOnTheSideS As Double = Width / 2
        Dim Elliptic_H As Double = 0.268 * RadiusOnTheSideS
        ' Chord of the crown circle at depth Height − Elliptic_H, which is its width at H =
        ' Elliptic_H where the invert arc takes over.
        Dim RadiusOnTheSideM As Double = GetWidthOfCircleCurveSegment(RadiusOnTheSideS, (Height - Elliptic_H))
        ' Invert radius whose cap of height Elliptic_H spans that chord, so both arcs have the
        ' same width at the joint. With Height = 1.268R the chord is 2R and the radius is (R² +
        ' 0.072R²)/(0.536R) ≈ 2R, matching CreateShape_Mouth.
        Dim RadiusOnTheBottom As Double = GetCircleRadius(RadiusOnTheSideM, Elliptic_H)

        Dim MaxIndex As Integer = CInt(Height / modMain.Fact.HeightStep)
        If Height / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1
        'The profile is anticlockwise  
        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        For i = 0 To MaxIndex
            CurrentHeight = i * Fact.HeightStep
            If CurrentHeight <= Elliptic_H Then
                CurrentWidth = GetWidthOfCircleCurveSegment(RadiusOnTheBottom, CurrentHeight)
            Else
                CurrentWidth = GetWidthOfCircleCurveSegment(RadiusOnTheSideS, Height - CurrentHeight)
            End If
            'profiles
            r_(i) = CurrentHeight
            w_(i) = CurrentWidth
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If CurrentHeight <> Height Then
            r_(MaxIndex) = Height
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        Dim HeightStep As Integer
        HeightStep = 0
        'add other side
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - HeightStep - 1)) / 2
            profile_y(i) = r_(MaxIndex - HeightStep - 1)
            HeightStep = HeightStep + 1
        Next

    End Sub


    ''' <summary>
    ''' Creates the x,y profile of mouth tunnel shape
    ''' </summary>
    ''' <param name="Width">Widest width of the circleoid in m (diameter) </param>
    ''' <param name="Height">Height of the mout until the apparent crossing with the circle portion </param>
    ''' <param name="profile_x">x profile of the circleoid/cunette in m (diameter)</param>
    ''' <param name="profile_y">y profile of the circleoid/cunette in m (height)</param>
    ''' <remarks>Step in height and profile has to be already set</remarks>
    Friend Sub CreateShape_Mouth_Universal_ByEllipseSegments(ByVal Width As Double, ByVal Height As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        Dim CurrentHeight As Double
        Dim CurrentWidth As Double

        Dim MaxIndex As Integer = CInt(Height / modMain.Fact.HeightStep)
        If Height / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1

        Dim RadiusX As Double = Width / 2
        Dim Elliptic_H As Double = 0.268 * RadiusX
        Dim RadiusY As Double = RadiusX
        ' Height of the upper half-ellipse, from Elliptic_H to Height. Both half-ellipses have a
        ' horizontal semi-axis of Width/2 and reach it at Elliptic_H, so the outline is widest
        ' there.
        Dim H As Double = Height - Elliptic_H

        'The profile is anticlockwise  

        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        For i = 0 To MaxIndex
            CurrentHeight = i * Fact.HeightStep
            If CurrentHeight <= Elliptic_H Then
                CurrentWidth = GetWidthOfEllipseCurveSegment(RadiusX, Elliptic_H, CurrentHeight)
            Else
                ' Depth below the crown. It equals H at CurrentHeight = Elliptic_H, the widest
                ' point.
                CurrentWidth = GetWidthOfEllipseCurveSegment(RadiusY, H, Height - CurrentHeight)
            End If
            'profiles
            r_(i) = CurrentHeight
            w_(i) = CurrentWidth
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If CurrentHeight <> Height Then
            r_(MaxIndex) = Height
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        Dim HeightStep As Integer
        HeightStep = 0
        'add other side
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - HeightStep - 1)) / 2
            profile_y(i) = r_(MaxIndex - HeightStep - 1)
            HeightStep = HeightStep + 1
        Next

    End Sub

#End Region

#Region "Horseshoe shapes "

    ''' <summary>
    ''' Creates the x,y profile of Horseshoe tunnel shape. Standard shape is completness
    ''' </summary>
    ''' <param name="Width">Widest width of the Horseshoe in m</param>
    ''' <param name="profile_x">x profile of the Horseshoe in m (diameter)</param>
    ''' <param name="profile_y">y profile of the Horseshoe in m (height)</param>
    ''' <remarks>Step in height and profile has to be already set</remarks>
    Friend Sub CreateShape_Horseshoe_Standard(ByVal Width As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        Dim CurrentWidth As Double
        Dim CurrentHeight As Double
        ' R is the full Width, not half of it. The outline is Width high and Width wide, and
        ' MaxIndex is based on R.
        Dim R As Double = Width

        Dim MaxIndex As Integer = CInt(R / modMain.Fact.HeightStep)
        If R / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1
        'The profile is anticlockwise  
        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        ' Joint between the invert arc and the side arcs, at R·(1 − (1 + √7)/4) ≈ 0.0886R. Both
        ' formulas give about 0.823R there.
        Dim H As Double = R * (1 - (1 + Math.Sqrt(7)) / 4)

        r_(0) = 0
        w_(0) = 0
        profile_x(0) = 0
        profile_y(0) = 0

        For i = 1 To MaxIndex
            CurrentHeight = i * Fact.HeightStep
            If CurrentHeight < H Then
                CurrentWidth = Math.Sqrt(4 * CurrentHeight * (2 * R - CurrentHeight))
                ' Invert arc of radius R (= Width), giving width 2·sqrt(R² − (R − h)²).
                CurrentWidth = 2 * R * Math.Sqrt(1 - Math.Pow(1 - CurrentHeight / R, 2))
            ElseIf H < CurrentHeight AndAlso CurrentHeight < R / 2 Then
                ' Side arcs of radius R centred at height R/2, R/2 across the axis. At h = R/2 the
                ' width is 2R − R = R, the full Width.
                CurrentWidth = 2 * Math.Sqrt(Math.Pow(R, 2) - (Math.Pow((CurrentHeight - R / 2), 2))) - R
            Else
                ' Crown semicircle of radius R/2 centred at R/2: width 2·sqrt((R/2)² − (h −
                ' R/2)²). This is R at h = R/2 and 0 at h = R.
                CurrentWidth = R * Math.Sqrt(1 - Math.Pow((1 - 2 * CurrentHeight / R), 2))
            End If
            'profiles
            r_(i) = CurrentHeight
            w_(i) = CurrentWidth
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If CurrentHeight <> R Then
            r_(MaxIndex) = R
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        Dim HStep As Integer = 0
        'add other side
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - HStep - 1)) / 2
            profile_y(i) = r_(MaxIndex - HStep - 1)
            HStep = HStep + 1
        Next
    End Sub

    ''' <summary>
    ''' Creates the x,y profile of Horseshoe tunnel shape - Arch Standard
    ''' </summary>
    ''' <param name="Width">Widest width of the Horseshoe in m</param>
    ''' <param name="profile_x">x profile of the Horseshoe in m (diameter)</param>
    ''' <param name="profile_y">y profile of the Horseshoe in m (height)</param>
    ''' <remarks>Step in height and profile has to be already set</remarks>
    Friend Sub CreateShape_Arch_Standard(ByVal Width As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        Dim H As Double = 0
        Dim W As Double = 0
        Dim Radius As Double = Width / 2
        ' Height is fixed at 0.75 × Width. There is no height input.
        Dim Height As Double = Radius * 1.5

        Dim MaxIndex As Integer = CInt(Height / modMain.Fact.HeightStep)
        If Height / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1
        'The profile is anticlockwise  
        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        ' Both values are used as section heights: the invert arc lies below R/8, the corner arcs
        ' run up to R/2, and the crown semicircle sits above that.
        Dim upperCircleRadius As Double = Radius / 8
        Dim BottomBoxCircleRadius As Double = Radius / 2

        r_(0) = 0
        w_(0) = 0
        profile_x(0) = 0
        profile_y(0) = 0
        For i = 1 To MaxIndex
            H = i * Fact.HeightStep
            If H < upperCircleRadius Then
                W = GetWidthOfCircleCurveSegment(2 * Radius, H)
            ElseIf (upperCircleRadius < H AndAlso H < BottomBoxCircleRadius) Then
                ' Corner arcs of radius 0.375R starting at R/8, with centres 1.25R apart. At H =
                ' R/2 the depth equals the radius, so the width is 0.75R + 1.25R = 2R = Width.
                W = GetWidthOfCircleCurveSegment(0.375 * Radius, H - upperCircleRadius)
                W = W + Radius * 1.25
            ElseIf H = BottomBoxCircleRadius Then
                W = Width
            Else
                ' Crown semicircle of radius R centred at R/2, closing at 1.5R = Height.
                W = GetWidthOfCircleCurveSegment(Radius, Radius + (H - BottomBoxCircleRadius))
            End If
            'profiles
            r_(i) = H
            w_(i) = W
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If H <> Height Then
            r_(MaxIndex) = Height
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        Dim HStep As Integer = 0
        'add other side
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - HStep - 1)) / 2
            profile_y(i) = r_(MaxIndex - HStep - 1)
            HStep = HStep + 1
        Next

    End Sub

    ''' <summary>
    ''' Creates the x,y profile of Horseshoe tunnel shape - Arch Extended
    ''' </summary>
    ''' <param name="Width">Widest width of the Horseshoe in m</param>
    ''' <param name="profile_x">x profile of the Horseshoe in m (diameter)</param>
    ''' <param name="profile_y">y profile of the Horseshoe in m (height)</param>
    ''' <remarks>Step in height and profile has to be already set</remarks>
    Friend Sub CreateShape_Arch_Extended(ByVal Width As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        Dim H As Double = 0
        Dim W As Double = 0
        Dim Radius As Double = Width / 2
        ' Height equals Width. Vertical walls run from R/2 to R, with a semicircle of radius R
        ' centred at R above them.
        Dim Height As Double = Width

        Dim MaxIndex As Integer = CInt(Height / modMain.Fact.HeightStep)
        If Height / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1
        'The profile is anticlockwise  
        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        Dim upperCircleRadius As Double = Radius / 8
        Dim BottomBoxCircleRadius As Double = Radius / 2
        Dim TopBoxCircleRadius As Double = Radius

        r_(0) = 0
        w_(0) = 0
        profile_x(0) = 0
        profile_y(0) = 0
        For i = 1 To MaxIndex
            H = i * Fact.HeightStep
            If H < upperCircleRadius Then
                W = GetWidthOfCircleCurveSegment(2 * Radius, H)
            ElseIf (upperCircleRadius < H AndAlso H < BottomBoxCircleRadius) Then
                W = GetWidthOfCircleCurveSegment(0.375 * Radius, H - upperCircleRadius)
                W = W + Radius * 1.25
            ElseIf (BottomBoxCircleRadius <= H AndAlso H <= TopBoxCircleRadius) Then
                W = Width
            Else
                ' For H between R and 2R, the chord at depth H from the circle's lowest point is
                ' 2·sqrt(R² − (H − R)²). That is the semicircle centred at height R, closing at
                ' 2R.
                W = GetWidthOfCircleCurveSegment(Radius, H)
            End If
            'profiles
            r_(i) = H
            w_(i) = W
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If H <> Height Then
            r_(MaxIndex) = Height
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        'add other side
        Dim HStep As Integer = 0
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - HStep - 1)) / 2
            profile_y(i) = r_(MaxIndex - HStep - 1)
            HStep = HStep + 1
        Next

    End Sub

    ''' <summary>
    ''' Creates the x,y profile of Horseshoe tunnel shape - Arch with vertical sides (square enclosed 
    ''' </summary>
    ''' <param name="Width">Widest width of the Horseshoe in m</param>
    ''' <param name="Height">Height of the Horseshoe in m</param>
    ''' <param name="profile_x">x profile of the Horseshoe in m (diameter)</param>
    ''' <param name="profile_y">y profile of the Horseshoe in m (height)</param>
    ''' <remarks>Step in height and profile has to be already set</remarks>
    Friend Sub CreateShape_Arch_Universal(ByVal Width As Double, ByVal Height As Double, ByRef profile_x() As Double, ByRef profile_y() As Double)

        Dim H As Double = 0
        Dim W As Double = 0
        Dim Radius As Double = Width / 2
        ' Heights below Radius are raised to Radius before MaxIndex is computed, so the arrays
        ' match the clamped height. Height is ByVal.
        If Height < Radius Then Height = Radius

        Dim MaxIndex As Integer = CInt(Height / modMain.Fact.HeightStep)
        If Height / modMain.Fact.HeightStep > MaxIndex Then MaxIndex = MaxIndex + 1
        'The profile is anticlockwise  
        Dim r_(MaxIndex) As Double
        Dim w_(MaxIndex) As Double
        ReDim profile_x(2 * MaxIndex)
        ReDim profile_y(2 * MaxIndex)

        Dim upperCircleRadius As Double = Radius / 8
        Dim BottomBoxCircleRadius As Double = Radius / 2
        ' Top of the vertical walls. The crown semicircle of radius Radius sits above it.
        Dim TopBoxCircleRadius As Double = Height - Radius
        Dim OptionForHightesArch As Integer = 0
        ' Option 0 (Height > 1.5R): walls from R/2 to Height − R, plus a semicircle. Option 1
        ' (exactly 1.5R): no walls, as in CreateShape_Arch_Standard. Option 2 (< 1.5R): a
        ' half-ellipse with semi-axes R and Height − R/2 replaces the semicircle. The equality
        ' test on Doubles is exact.
        If Height = Radius * 1.5 Then
            OptionForHightesArch = 1
        ElseIf Height < Radius * 1.5 Then
            OptionForHightesArch = 2
        End If

        r_(0) = 0
        w_(0) = 0
        profile_x(0) = 0
        profile_y(0) = 0
        For i = 1 To MaxIndex
            H = i * Fact.HeightStep
            If H < upperCircleRadius Then
                W = GetWidthOfCircleCurveSegment(2 * Radius, H)
            ElseIf (upperCircleRadius < H AndAlso H < BottomBoxCircleRadius) Then
                W = GetWidthOfCircleCurveSegment(0.375 * Radius, H - upperCircleRadius)
                W = W + Radius * 1.25
            ElseIf H = BottomBoxCircleRadius Then
                W = Width
            Else
                Select Case OptionForHightesArch
                    Case 0
                        If BottomBoxCircleRadius <= H AndAlso H <= TopBoxCircleRadius Then
                            W = Width
                        Else
                            W = GetWidthOfCircleCurveSegment(Radius, Radius + (H - TopBoxCircleRadius))
                        End If
                    Case 1
                        W = GetWidthOfCircleCurveSegment(Radius, Radius + (H - BottomBoxCircleRadius))
                    Case 2
                        ' The depth passed is Ry + (H − R/2), where Ry = Height − R/2. This puts
                        ' the ellipse centre at R/2, where the width is the full Width, and closes
                        ' the width to 0 at Height.
                        W = GetWidthOfEllipseCurveSegment(Radius, Height - BottomBoxCircleRadius, Height - BottomBoxCircleRadius + (H - BottomBoxCircleRadius))
                End Select
            End If

            'profiles
            r_(i) = H
            w_(i) = W
            profile_x(i) = w_(i) / 2
            profile_y(i) = r_(i)
        Next
        'If the circle's diameter is not whole multiple of Fact.HeightStep, the height of tunnel is different
        'than it may seem. Fix the problem by adding a point at the circle top
        If H <> Height Then
            r_(MaxIndex) = Height
            w_(MaxIndex) = 0
            profile_x(MaxIndex) = w_(MaxIndex) / 2
            profile_y(MaxIndex) = r_(MaxIndex)
        End If

        Dim HStep As Integer = 0
        'add other side
        For i = 2 * MaxIndex To MaxIndex + 1 Step -1
            profile_x(i) = (-w_(MaxIndex - HStep - 1)) / 2
            profile_y(i) = r_(MaxIndex - HStep - 1)
            HStep = HStep + 1
        Next

    End Sub

#End Region

#Region " Specific tools for calculation of segments of basic circular shapes"

    ''' <summary>
    ''' Chord width of a circle at Height above its lowest point, or below its highest:
    ''' 2·sqrt(Height·(2·Radius − Height)). It is 0 for Height at or beyond 0 and 2·Radius, so
    ''' samples past the crown give 0. Radius 1 and Height 0.5 give 1.732.
    ''' </summary>
    Private Function GetWidthOfCircleCurveSegment(ByVal Radius As Double, ByVal Height As Double) As Double
        Dim w As Double = 0

        If Height <= 0 OrElse Radius + Radius <= Height Then
            w = 0
        ElseIf Radius = Height Then
            w = 2 * Radius
        Else
            Dim a As Double = Math.Abs(Radius - Height)
            ' Abs keeps small negative rounding results out of Math.Sqrt, which returns NaN for
            ' negative input.
            Dim b As Double = Math.Sqrt(Math.Abs(Radius ^ 2 - a ^ 2))
            w = b + b
        End If

        Return w
    End Function

    ''' <summary>
    ''' Cap height below a chord of Width: Radius − sqrt(Radius² − (Width/2)²). It is 0 when Width ≤
    ''' 0 or the chord is wider than the diameter, and Radius when the chord equals the diameter.
    ''' Only the lower cap is returned. Radius 1 and Width 1.6 give 0.4.
    ''' </summary>
    Private Function GetHeightOfCircleCurveSegment(ByVal Radius As Double, ByVal Width As Double) As Double
        Dim h As Double = 0
        Dim BHalf As Double = Width / 2

        If BHalf <= 0 Or Radius < BHalf Then
            h = 0
        ElseIf Radius = BHalf Then
            h = Radius
        Else

            Dim d As Double = Math.Sqrt(Math.Abs(Radius ^ 2 - BHalf ^ 2))
            h = Radius - d
        End If

        Return h
    End Function

    ''' <summary>
    ''' Radius of the circle whose cap of height Height spans a chord of Width: ((Width/2)² +
    ''' Height²)/(2·Height). For Height ≤ Width/2 this inverts GetHeightOfCircleCurveSegment: Width
    ''' 1.6 and Height 0.4 give 1.0. Height 0 gives Infinity, or NaN when Width is also 0, and
    ''' throws no exception.
    ''' </summary>
    Private Function GetCircleRadius(ByVal Width As Double, ByVal Height As Double) As Double
        Return (((Width / 2) ^ 2) + Height ^ 2) / (2 * Height)
    End Function

    ''' <summary>
    ''' Chord width of an ellipse at Height above its lowest point: 2·RadiusX·sqrt(1 − (Height −
    ''' RadiusY)²/RadiusY²). It is 0 for Height at or beyond 0 and 2·RadiusY, and 2·RadiusX at the
    ''' centre line. RadiusX 1, RadiusY 2 and Height 1 give 1.732.
    ''' </summary>
    Private Function GetWidthOfEllipseCurveSegment(ByVal RadiusX As Double, ByVal RadiusY As Double, ByVal Height As Double) As Double
        Dim w As Double = 0

        If Height <= 0 Or RadiusY + RadiusY <= Height Then
            w = 0
        ElseIf Height = RadiusY Then
            w = 2 * RadiusX
        Else
            Dim a As Double = Math.Abs(Height - RadiusY)
            Dim b As Double = Math.Sqrt((RadiusX ^ 2) * (1 - (a ^ 2) / (RadiusY ^ 2)))
            w = b + b
        End If

        Return w
    End Function

    ''' <summary>
    ''' Returns the crown radius (UpperRadius) and how far above 2·Radius the side arcs continue
    ''' (OverSize) for an egg of the given Height. AA is the part of Height above 2·Radius. Example
    ''' with Radius 1 and Height 3.5: AA = 1.5, UpperRadius = (9 − 2.25 − 4)/(6 − 3) ≈ 0.917,
    ''' OverSize = 3 × (1.5 − 0.917)/(3 − 0.917) ≈ 0.84. A Height of 3·Radius gives UpperRadius =
    ''' Radius and OverSize = 0, which is the plain egg.
    ''' </summary>
    Private Sub FindSolutionOfEggOverSizing(ByVal Radius As Double, ByVal Height As Double, ByRef OverSize As Double, ByRef UpperRadius As Double)

        Dim AA As Double = Height - 2 * Radius
        ' 6·Radius = 2·AA occurs at Height = 5·Radius. In that case the division is skipped and
        ' UpperRadius is 0, so OverSize comes out equal to AA.
        If 6 * Radius <> 2 * AA Then
            UpperRadius = (Math.Pow(3 * Radius, 2) - Math.Pow(AA, 2) - Math.Pow(2 * Radius, 2)) / (6 * Radius - 2 * AA)
        Else
            UpperRadius = 0
        End If
        OverSize = 3 * Radius * ((AA - UpperRadius) / (3 * Radius - UpperRadius))

    End Sub
#End Region

End Module
