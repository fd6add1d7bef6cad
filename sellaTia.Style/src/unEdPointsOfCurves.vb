' Turns control points into polylines for drawing curves. A natural cubic spline is solved by
' SetParametersOfCubicSpline and then sampled at each integer x by getCubicSplineCurvePoint. A
' smoothed Bezier path is built from one cubic segment per interior pole. A least-squares
' polynomial trend is found from normal equations that MxInverse, through MxGaussJordan, inverts
' and MxMultiplyCV applies. Rotated ellipses and elliptical arcs are sampled in Inner_ routines
' that the public overloads forward to; each Inner_ routine replaces the caller's list with a new
' one.
Imports System.Drawing
Imports sellaTia.TypeLib

Public Module unEdPointsOfCurves
    ''' <summary>
    ''' Output starts with the first pole, then adds one sample per integer x across each segment.
    ''' So a pole's x appears twice: once at the end of one segment and again at the start of the
    ''' next, and the first pole is repeated by the first segment's opening sample.
    ''' </summary>
    Public Sub GetPointsOf_SPLINE(ByRef tmpPB() As Point, ByRef OutXY() As Point)
        Dim P(-1) As Single, u(-1) As Single
        SetParametersOfCubicSpline(P, u, tmpPB)
        ReDim OutXY(0) : OutXY(0) = tmpPB(0)
        Dim i As Integer, j As Single, v As Single
        For i = 0 To tmpPB.Length - 2
            ' j steps by 1 from one pole's X to the next, so poles need increasing X; a segment
            ' whose next X is smaller yields no samples.
            For j = tmpPB(i).X To tmpPB(i + 1).X
                v = getCubicSplineCurvePoint(i, j, tmpPB, P, u)
                ReDim Preserve OutXY(UBound(OutXY) + 1)
                OutXY(UBound(OutXY)).X = j
                ' v is a Single, and storing it into the Integer Y rounds it to the nearest whole
                ' pixel.
                OutXY(UBound(OutXY)).Y = v
            Next
        Next
    End Sub
    ''' <summary>
    ''' Builds the tridiagonal system for a natural cubic spline's second derivatives and solves it
    ''' by forward elimination and back substitution. A holds the diagonal, u the interval widths
    ''' and c six times the slope differences. Example with poles (0,0),(1,1),(2,0): N=2, A(1)=4,
    ''' u=1,1, c(1)=6*(-1-1)=-12, so P(1)=-12/4=-3.
    ''' </summary>
    Private Sub SetParametersOfCubicSpline(ByRef P() As Single, ByRef u() As Single, ByRef PoleXY() As Point)
        Dim i As Integer, N As Integer = PoleXY.Length - 1
        Dim A(N) As Single, c(N) As Single : ReDim P(N) : ReDim u(N)

        For i = 1 To N - 1
            A(i) = 2 * (PoleXY(i + 1).X - PoleXY(i - 1).X)
        Next
        For i = 0 To N - 1
            u(i) = (PoleXY(i + 1).X - PoleXY(i).X)
            ' A zero-width interval from duplicate X values would divide by zero below, so it is
            ' widened to 0.001, which gives very steep values there.
            If u(i) = 0 Then u(i) = 0.001
        Next
        For i = 1 To N - 1
            c(i) = 6 * ((PoleXY(i + 1).Y - PoleXY(i).Y) / u(i) - (PoleXY(i).Y - PoleXY(i - 1).Y) / u(i - 1))
        Next
        For i = 1 To N - 2
            ' Removes the sub-diagonal entry of row i+1 using row i, updating both its right-hand
            ' side and its diagonal.
            c(i + 1) -= c(i) * u(i) / A(i) : A(i + 1) -= u(i) * u(i) / A(i)
        Next
        ' Natural end condition: zero second derivative at both ends. At i=N-1 the back
        ' substitution reads P(N), which is already zero from the ReDim.
        P(0) = 0
        For i = N - 1 To 1 Step -1
            P(i) = (c(i) - u(i) * P(i + 1)) / A(i)
        Next
        P(N) = 0
    End Sub

    Private Function getCubicSplineCurvePoint(ByVal i As Integer, ByVal v As Single, ByRef PoleXY() As Point, ByRef P() As Single, ByRef u() As Single) As Single
        ' t runs from 0 at pole i to 1 at pole i+1. The result is linear interpolation plus a
        ' cubic correction that is zero at both ends, so the curve meets every pole. Example: in
        ' segment 0 of the sample above, t=0.5 gives 0.5 + (-0.375*-3)/6 = 0.6875.
        Dim t As Single = (v - PoleXY(i).X) / u(i)
        Return t * PoleXY(i + 1).Y + (1 - t) * PoleXY(i).Y + u(i) * u(i) * _
            (ForCubicSpline(t) * P(i + 1) + ForCubicSpline(1 - t) * P(i)) / 6
    End Function
    Private Function ForCubicSpline(ByVal X As Single) As Single
        Return X * X * X - X
    End Function

    ''' <summary>
    ''' Each interior pole becomes one cubic Bezier segment. It runs from the midpoint of the
    ''' incoming edge to the midpoint of the outgoing edge, with both inner controls on the pole, so
    ''' only the first and last poles lie on the path. At least two poles are needed; one pole makes
    ''' the size negative.
    ''' </summary>
    Public Sub GetPointsOf_BAZIER(ByRef tmpPB() As Point, ByRef OutXY() As Point)
        Dim tmpIn(3) As Point, SwapOut() As Point, SizeRet As Integer, PxAddCount As Integer = 20
        ' 20 slots per segment plus the two end poles. For example, 4 poles give (4-2)*20+2 = 42
        ' points.
        SizeRet = tmpPB.Length - 2 : SizeRet *= PxAddCount : SizeRet += 2
        ReDim OutXY(SizeRet - 1)
        Dim bottom As Integer = 1 : OutXY(0) = tmpPB(0)
        For int As Integer = 0 To tmpPB.Length - 3
            tmpIn(0).X = (tmpPB(int).X + tmpPB(int + 1).X) / 2
            tmpIn(0).Y = (tmpPB(int).Y + tmpPB(int + 1).Y) / 2
            tmpIn(1) = tmpPB(int + 1)
            tmpIn(2) = tmpPB(int + 1)
            tmpIn(3).X = (tmpPB(int + 1).X + tmpPB(int + 2).X) / 2
            tmpIn(3).Y = (tmpPB(int + 1).Y + tmpPB(int + 2).Y) / 2
            ReDim SwapOut(-1)
            GetPointsOfBezierCurve(tmpIn, PxAddCount, SwapOut)
            ' Each segment writes 21 samples but bottom advances by 20, so a segment's last sample
            ' is overwritten by the next segment's first sample, which is the same midpoint.
            SwapOut.CopyTo(OutXY, bottom)
            bottom = bottom + PxAddCount
        Next
        ' bottom now equals SizeRet-1, so the last pole replaces the final segment's closing
        ' midpoint and fills the array exactly.
        OutXY(bottom) = tmpPB(UBound(tmpPB))
    End Sub
    ''' <summary>
    ''' Samples a cubic Bezier at Steps+1 evenly spaced parameters using Bernstein weights. ReDim
    ''' zeroes OutXY so each point can accumulate from 0. For example, num=0.5 weights the four
    ''' controls 0.125, 0.375, 0.375, 0.125.
    ''' </summary>
    Private Sub GetPointsOfBezierCurve(ByRef P() As Point, ByVal Steps As Integer, ByRef OutXY() As Point)
        Dim num As Single, Inp(3) As Single
        ReDim OutXY(Steps)
        For i As Integer = 0 To Steps
            num = i / Steps
            Inp(0) = (1 - num) ^ 3
            Inp(1) = 3 * num * ((1 - num) ^ 2)
            Inp(2) = 3 * (num ^ 2) * (1 - num)
            Inp(3) = num ^ 3
            Dim Inp_count As Integer = 0
            Do
                ' CInt rounds after each added term, so the four roundings can accumulate to about
                ' two pixels.
                OutXY(i).X = CInt(OutXY(i).X + P(Inp_count).X * Inp(Inp_count))
                OutXY(i).Y = CInt(OutXY(i).Y + P(Inp_count).Y * Inp(Inp_count))
                Inp_count += 1
            Loop Until Inp_count > 3
        Next
    End Sub

  ''' <summary>
  ''' Fits a least-squares polynomial of the given degree and returns one point per input, with the
  ''' same X and the fitted Y. Degree is turned into the coefficient count, and TPCarrer into the
  ''' highest power sum needed. For a line (Degree 1), the system is [[n, Σx],[Σx, Σx²]]·c = [Σy,
  ''' Σxy].
  ''' </summary>
  Public Function GetPointsOf_POLYNOMIAL_TREND(ByRef Data() As unEdPoint, _
                         ByVal Degree As Integer) As unEdPoint()
    Dim nP, i, j As Integer
    Dim TPCarrer As Integer

    Degree += 1
    TPCarrer = 2 * (Degree - 1)

    Dim Sum() As Double, SumY() As Double
    Dim CurveEq(,) As Double, MxInv(,) As Double
    Dim MatrixPoles(,) As Double, Poles(,) As Double

    '{# Fit a polynomial to the data #}

    '{# Compute sums of the powers of x #}
    nP = UBound(Data) + 1
    ReDim Sum(TPCarrer), SumY(TPCarrer)
    For i = 0 To TPCarrer
        For j = 0 To nP - 1
            Sum(i) += Data(j).X ^ (i + 1) 'x^(0+1) (n=0), x^(1+1) (n=1)...
            SumY(i) += Data(j).X ^ i * Data(j).Y  'x^0*y (n=0), x^1*y
        Next 'x^2*y (n=2), x^3*y (n=3)...
    Next

    '{# Construct and solve the normal equations #}
    '{# Put the sums into the coefficient matrix #}
    ReDim CurveEq(Degree - 1, Degree - 1)
    For i = 0 To Degree - 1
        For j = 0 To Degree - 1
            If i = 0 And j = 0 Then
                CurveEq(i, j) = nP
            Else
                ' Sum is offset by one power, so Sum(i+j-1) holds Σx^(i+j).
                CurveEq(i, j) = Sum(i + j - 1)
            End If
        Next
    Next
    '{# Place the right-hand side into a column vector #}
    ReDim MatrixPoles(Degree - 1, 0)
    For i = 0 To Degree - 1
        MatrixPoles(i, 0) = SumY(i)
    Next
    '{# Solve the normal equations #}
    MxInv = MxInverse(CurveEq)
    ' Poles(j,0) is the coefficient of x^j.
    Poles = MxMultiplyCV(MxInv, MatrixPoles)

    nP -= 1
    Dim Trend(nP) As unEdPoint
    For i = 0 To nP
        ' Each Y starts at the constant term; the loop below adds the higher powers.
        Trend(i) = New unEdPoint(Data(i).X, Poles(0, 0), 0)
    Next
    For i = 0 To nP
        For j = 1 To Degree - 1
            Trend(i).Y += Poles(j, 0) * Trend(i).X ^ j
        Next
    Next
    Return Trend
  End Function

  ''' <summary>
  ''' The result takes its row count from the vector, so Matrix1 must be square with as many rows as
  ''' the vector.
  ''' </summary>
  Private Function MxMultiplyCV(ByRef Matrix1(,) As Double, ByRef ColumnVector(,) As Double) As Double(,)
    Dim nRowM1 As Integer = UBound(Matrix1, 1) + 1
    Dim nColM1 As Integer = UBound(Matrix1, 2) + 1
    Dim nRowColV As Integer = UBound(ColumnVector, 1) + 1
    Dim ColumnVectorProduct(nRowColV - 1, 0) As Double
    Dim Row, Column As Integer
        
    For Row = 0 To nRowM1 - 1
    For Column = 0 To nColM1 - 1
      ColumnVectorProduct(Row, 0) += Matrix1(Row, Column) * ColumnVector(Column, 0)
    Next
    Next

    Return ColumnVectorProduct
  End Function
  Private Function MxInverse(ByRef Matrix(,) As Double) As Double(,)
        ' ReDim Preserve below allocates a new array, so the caller's Matrix is left untouched.
        Dim CopyOfMatrix(,) As Double = Matrix
        Dim nRows As Integer = UBound(CopyOfMatrix, 1)
        Dim nColumns As Integer = UBound(CopyOfMatrix, 2)
        Dim nNewColumns As Integer = nColumns + 1
        Dim InverseMatrix(nRows, nColumns) As Double
        Dim NewColumn, AddRow As Integer

        ReDim Preserve CopyOfMatrix(nRows, (nNewColumns * 2) - 1)
        For NewColumn = nNewColumns To (nNewColumns * 2) - 1
            ' NewColumn Mod nNewColumns is the row whose diagonal falls in the right half, so the
            ' right half becomes the identity; for 2x2, columns 2 and 3 get 1 in rows 0 and 1.
            CopyOfMatrix(NewColumn Mod nNewColumns, NewColumn) = 1
        Next
        MxGaussJordan(CopyOfMatrix)

        For AddRow = 0 To nRows
            For NewColumn = nNewColumns To (nNewColumns * 2) - 1
                InverseMatrix(AddRow, NewColumn - nNewColumns) = CopyOfMatrix(AddRow, NewColumn)
            Next
        Next

        Return InverseMatrix
    End Function
    ''' <summary>
    ''' Pivots are taken in diagonal order without row exchange. A zero pivot gives Infinity or NaN,
    ''' because Double division does not throw.
    ''' </summary>
    Private Sub MxGaussJordan(ByRef Matrix(,) As Double)
        Dim nRows As Integer = UBound(Matrix, 1)
        Dim nColumns As Integer = UBound(Matrix, 2)
        Dim Row, Column, Pivot As Integer
        Dim B, A As Double

        For Pivot = 0 To nRows
            A = Matrix(Pivot, Pivot)
            For Row = 0 To nRows
                If Pivot <> Row Then
                    B = Matrix(Row, Pivot) / A
                    For Column = 0 To nColumns
                        Matrix(Row, Column) += Matrix(Pivot, Column) * (-B)
                    Next
                End If
            Next
        Next

        ' Dividing each row by its diagonal turns the left half into the identity, leaving the
        ' inverse in the right half.
        For Row = 0 To nRows
            A = Matrix(Row, Row)
            For Column = 0 To nColumns
                Matrix(Row, Column) /= A
            Next
        Next
    End Sub

    Public Sub GetPointsOf_ELLIPSE(ByVal center As unEdPoint, ByVal width As Double, ByVal height As Double, ByVal angle As Double, _
                                           ByRef OutXY As List(Of unEdPoint))
        Inner_GetPointsOf_ELLIPSE(center.X, center.Y, width, height, angle, OutXY)
    End Sub
    ''' <summary>
    ''' Converts the Double results to Integer Points, rounding each coordinate.
    ''' </summary>
    Public Sub GetPointsOf_ELLIPSE(ByVal center As Drawing.Point, ByVal width As Integer, ByVal height As Integer, ByVal angle As Single, _
                                           ByRef OutXY() As Drawing.Point)
        Dim temp As List(Of unEdPoint) = Nothing
        Inner_GetPointsOf_ELLIPSE(center.X, center.Y, width, height, angle, temp)
        Dim tmpInt, cnt As Integer
        Dim tmpPoint As New Drawing.Point
        If temp Is Nothing Then Exit Sub
        tmpInt = temp.Count - 1
        ReDim OutXY(tmpInt)
        For cnt = 0 To tmpInt
            tmpPoint.X = temp(cnt).X
            tmpPoint.Y = temp(cnt).Y
            OutXY(cnt) = tmpPoint
        Next
    End Sub

    ''' <summary>
    ''' Samples a parametric ellipse whose semi-axes are width and height, turned by angle degrees
    ''' about (cx, cy). Samples begin at t=0 and stop once t reaches 2π. Because step_ is added
    ''' repeatedly, the count is about 51 and the last point falls at or just past the first,
    ''' closing the outline.
    ''' </summary>
    Public Sub Inner_GetPointsOf_ELLIPSE(ByVal cx As Double, _
               cy As Double, _
               width As Double, _
               height As Double, _
               angle As Double, _
               ByRef OutXY As List(Of unEdPoint))
        Dim sinVal As Double
        Dim cosVal As Double

        OutXY = New List(Of unEdPoint)()
        Dim pointCount As Integer = 50
       
        angle = angle * Math.PI / 180
        sinVal = Math.Sin(angle)
        cosVal = Math.Cos(angle)
        Dim xPos As Double
        Dim yPos As Double
        Dim t As Double = 0.0
        Dim step_ As Double = (Math.PI * 2) / pointCount
        Dim x As Double = width * Math.Cos(t)
        Dim y As Double = height * Math.Sin(t)
        xPos = cx + x * cosVal + y * sinVal
        yPos = cy - x * sinVal + y * cosVal

        OutXY.Add(New unEdPoint(xPos, yPos, 0))
        Dim count As Integer = 0

        Do While t < Math.PI * 2
            count = count + 1
            t += step_
            x = width * Math.Cos(t)
            y = height * Math.Sin(t)
            xPos = cx + x * cosVal + y * sinVal
            yPos = cy - x * sinVal + y * cosVal

            OutXY.Add(New unEdPoint(xPos, yPos, 0))
        Loop

        ' Reversal reverses the direction the outline is traversed.
        OutXY.Reverse()
    End Sub


    Public Sub GetPointsOf_ARC(ByVal center As unEdPoint, ByVal width As Double, ByVal height As Double, ByVal angle_start As Double, _
                                       ByVal angle_end As Double, _
                                       ByRef OutXY As List(Of unEdPoint), _
                                       Optional point_count As Integer = 50)
        Inner_GetPointsOf_ARC(center.X, center.Y, width, height, angle_start, angle_end, OutXY, point_count)
    End Sub

    ''' <summary>
    ''' Returns point_count+1 points from angle_start to angle_end inclusive, in degrees, with no
    ''' rotation. When start is not below end, the arc wraps through 360. For example, start 300 and
    ''' end 60 give a step of 120/50 = 2.4. Equal angles give a full circle.
    ''' </summary>
    Public Sub Inner_GetPointsOf_ARC(ByVal cx As Double, _
                                    cy As Double, _
                                    width As Double, _
                                    height As Double, _
                                   angle_start As Double, _
                                   angle_end As Double, _
                                   ByRef OutXY As List(Of unEdPoint), _
                                    Optional point_count As Integer = 50)

        Dim u As Double
        Dim v As Double
        OutXY = New List(Of unEdPoint)()

        ''calculate the angle step size based on
        ''the start and the end angles for the
        ''arc.  If the start angle is larger than
        ''the end then the arc wraps around 360
        Dim angle_step As Double = 0.0
        If angle_start < angle_end Then
            angle_step = (angle_end - angle_start) / point_count
        Else
            angle_step = ((360 - angle_start) + angle_end) / point_count
        End If

        Dim step_ As Integer
        Dim angle As Double
        For step_ = 0 To point_count
            angle = angle_start + (step_ * angle_step)
            ' Brings the angle back into 0 to 360 after wrapping; one adjustment suffices while
            ' both inputs lie in that range.
            If angle >= 360 Then
                angle = angle - 360
            End If

            If angle < 0 Then
                angle = angle + 360
            End If

            ''create the coordinates
            u = width * Math.Cos(angle * Math.PI / 180)
            v = height * Math.Sin(angle * Math.PI / 180)

            ''add the point to the list
            OutXY.Add(New unEdPoint(cx + u, cy + v, 0))
        Next
    End Sub
End Module
