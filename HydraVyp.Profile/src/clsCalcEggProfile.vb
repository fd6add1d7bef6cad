''' <summary>
''' Класс описывает профиль яйцевидной формы.
''' </summary>
''' <remarks>Используется принцип DbC.</remarks>
Public Class clsCalcEggProfile
    Implements iCalcProfile

#Region " Declarations "

    ''' <summary>
    ''' Ширина профиля в точке максимальной ширины
    ''' </summary>
    Private m_Width As Double

    ''' <summary>
    ''' Высота профиля
    ''' </summary>
    Private m_Height As Double

#End Region 'Declarations

#Region " Constructor "

    ''' <summary>
    ''' The defaults already keep the 1.5 ratio that the Width setter enforces.
    ''' </summary>
    Public Sub New()
        m_Width = 1.0
        m_Height = 1.5
    End Sub

#End Region 'Constructor

#Region " Properties "

    Public Property Width() As Double
        Get
            Return m_Width
        End Get
        Set(ByVal value As Double)
            m_Width = value
            ' Height is always 1.5 times Width, i.e. 3 * r0 with r0 = Width / 2, so the whole
            ' shape follows from Width alone. Every geometry routine below relies on this ratio.
            m_Height = 1.5 * m_Width
        End Set
    End Property

    Public ReadOnly Property Height() As Double
        Get
            Return m_Height
        End Get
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
        Dim W() As Double, S() As Double
        Dim P() As Double, R() As Double
        ReDim W(-1)
        ReDim S(-1)
        ReDim P(-1)
        ReDim R(-1)

        'Вычисляем геом. характеристики
        GetHWSPR(H, W, S, P, R, MinStep)

        Return modUniformFlow.ComputeFlowAndVelocityBySlope_FromSRCurve(slope, S, R, V, Q)
    End Function

    Public Function HydraulicCharacteristics_GetAllCurves_ByWaterDepth(ByVal slope As Double, ByVal H() As Double, ByRef V() As Double, ByRef Q() As Double) As Boolean Implements iCalcProfile.HydraulicCharacteristics_GetAllCurves_ByWaterDepth
        Dim hwspr_cur As modMain.structHWSPR, hwspr_prev As modMain.structHWSPR
        Dim iPointsCount As Integer, dHeight As Double

        If H IsNot Nothing AndAlso H.Length > 0 Then
            ' H must be ascending. The first depth is treated as one layer from the invert, where
            ' the width is 0. A descending H gives a negative dHeight and subtracts area.
            iPointsCount = H.Length - 1

            ReDim V(iPointsCount)
            ReDim Q(iPointsCount)

            For i As Integer = 0 To iPointsCount
                hwspr_cur.H = H(i)
                If i = 0 Then
                    dHeight = H(i)
                Else
                    dHeight = H(i) - H(i - 1)
                End If

                GetHWSPR(hwspr_cur, hwspr_prev, dHeight)
                H(i) = hwspr_cur.H
                V(i) = modUniformFlow.GetVelocity(hwspr_cur.R, slope)
                Q(i) = hwspr_cur.S * V(i)

                'задаём предыдущую структуру
                hwspr_prev = hwspr_cur
            Next

            Return True
        End If

        Return False
    End Function

    Public Function Capacity_GetValues(ByVal slope As Double, ByRef Qcap As Double, ByRef Vcap As Double) As Boolean Implements iCalcProfile.Capacity_GetValues
        Dim S As Double, R As Double

        GetSR_Full(S, R)

        ' Full-section capacity is the uniform-flow velocity at the full hydraulic radius
        ' multiplied by the full area.
        Vcap = modUniformFlow.GetVelocity(R, slope)
        Qcap = S * Vcap

        Return True
    End Function

    Public Function CriticalFlow_GetValues(ByVal Qreal As Double, ByRef Hcrit As Double, ByRef Vcrit As Double) As Boolean Implements iCalcProfile.CriticalFlow_GetValues
        'вычисляем структуру характеристик живого сечения русла
        Dim hwspr As modMain.structHWSPR = GetHWSPR_CriticalFlow(Qreal)
        'критическая глубина потока
        Hcrit = hwspr.H

        'вычисляем скорость воды при критической глубине
        If hwspr.S <> 0 Then
            ' A zero area gives zero velocity here instead of Infinity or NaN from the division.
            Vcrit = Qreal / hwspr.S
        Else
            Vcrit = 0
        End If

        Return True
    End Function

    Public Function UniformFlow_GetValuesByFlowAndSlope(ByVal slope As Double, ByVal Qreal As Double, ByRef Hreal As Double, ByRef Vreal As Double, ByRef Wreal As Double, ByRef Sreal As Double, ByRef Rreal As Double) As Boolean Implements iCalcProfile.UniformFlow_GetValuesByFlowAndSlope
        ' Each call rebuilds the full table at a fixed 10 mm step. Width 1.0 gives 151 entries.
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
        Dim hwspr_array As modMain.structHWSPR() = Nothing
        GetHWSPR(hwspr_array)

        ' The measured depth is looked up in the 10 mm table rather than computed exactly.
        Dim hwspr_corr As modMain.structHWSPR = modUniformFlow.GetHWSPRStruct_FromHWSPRArray_ByWaterDepth(hwspr_array, Hreal)
        RoughCoeff = modUniformFlow.GetRoughnessCoeff(slope, hwspr_corr.R, hwspr_corr.S, Qreal)

        Return True
    End Function

    ''' <summary>
    ''' Qreal is read at the same indexes as Hreal, so it needs at least Hreal.Length entries.
    ''' </summary>
    Public Function UniformFlow_Calibration_GetRoughness(ByVal slope As Double, ByVal Qreal() As Double, ByVal Hreal() As Double, ByRef RoughCoeff() As Double) As Boolean Implements iCalcProfile.UniformFlow_Calibration_GetRoughness
        Dim iPointsCount As Integer
        iPointsCount = Hreal.Length
        If iPointsCount > 0 Then
            iPointsCount = iPointsCount - 1
            ReDim RoughCoeff(iPointsCount)

            Dim hwspr_corr As modMain.structHWSPR
            Dim hwspr_array As modMain.structHWSPR() = Nothing
            GetHWSPR(hwspr_array)

            For i As Integer = 0 To iPointsCount
                hwspr_corr = modUniformFlow.GetHWSPRStruct_FromHWSPRArray_ByWaterDepth(hwspr_array, Hreal(i))
                RoughCoeff(i) = modUniformFlow.GetRoughnessCoeff(slope, hwspr_corr.R, hwspr_corr.S, Qreal(i))
            Next

            Return True
        Else
            Return False
        End If

    End Function

    Public Function PressureFlow_GetValuesByFlowAndLength(ByVal length As Double, ByVal Qreal As Double, ByVal V_in As Double, ByRef hv_in As Double, ByRef V_out As Double, ByRef hv_out As Double, ByRef hm As Double, ByRef hf As Double) As Boolean Implements iCalcProfile.PressureFlow_GetValuesByFlowAndLength
        Dim S As Double
        Dim R As Double
        GetSR_Full(S, R)

        Return modPressureFlow.GetValuesByFlowAndLength(R, S, length, Qreal, V_in, hv_in, V_out, hv_out, hm, hf)
    End Function

    Public Function GetValuesByWaterDepthAndSlopeAndLength(ByVal slope As Double, ByVal length As Double, ByVal H_in As Double, ByVal H_out As Double, ByVal V_in As Double, ByRef hv_in As Double, ByRef Q As Double, ByRef V_out As Double, ByRef hv_out As Double, ByRef hm As Double, ByRef hf As Double) As Boolean Implements iCalcProfile.GetValuesByWaterDepthAndSlopeAndLength
        Dim S As Double
        Dim R As Double
        GetSR_Full(S, R)

        Return modPressureFlow.GetValuesByWaterDepthAndSlopeAndLength(R, S, slope, length, H_in, H_out, V_in, hv_in, Q, V_out, hv_out, hm, hf)
    End Function
#End Region 'Interface Implementations

#Region " Private Methods "

    ''' <summary>
    ''' Возвращает значения площади живого сечения и гидравлического радиуса
    ''' полностью заполненного сечения.
    ''' </summary>
    ''' <param name="S">Выходной. Площадь живого сечения</param>
    ''' <param name="R">Выходной. Гидравлический радиус</param>
    Private Sub GetSR_Full(ByRef S As Double, ByRef R As Double)
        Dim r0 As Double
        r0 = Me.m_Width / 2.0 'r0 - radius

        'вычисляем расчётные характеристики
        S = 4.5941 * (r0 ^ 2) 'S - area

        Dim P As Double 'P - perimeter
        P = 7.9299 * r0

        ' A zero Width gives zero P, so R is set to 0 rather than NaN.
        If P <> 0 Then
            R = S / P
        Else
            R = 0
        End If
    End Sub

    ''' <summary>
    ''' Вычисляет характеристики сечения русла (H, W, S, P, R) с равномерным шагом по высоте. Процедура используется для построения
    ''' расчётных кривых.
    ''' </summary>
    ''' <param name="h">Выходной. Глубина потока</param>
    ''' <param name="w">Выходной. Ширина потока поверху</param>
    ''' <param name="s">Выходной. Площадь живого сечения потока</param>
    ''' <param name="p">Выходной. Смоченный периметр</param>
    ''' <param name="r">Выходной. Гидравлический радиус потока</param>
    ''' <param name="MinStep">Минимальный шаг по высоте. Если задано значение отрицательное или равное нулю, то будет назначен шаг по умолчанию = 0.01м</param>
    ''' <remarks>Используется принцип DbC.</remarks>
    Private Sub GetHWSPR(ByRef h() As Double, ByRef w() As Double, ByRef s() As Double, ByRef p() As Double, ByRef r() As Double, Optional ByVal MinStep As Double = (-1.0))
        Dim r0 As Double 'радиус профиля в точке максимальной ширины
        r0 = Me.m_Width / 2.0

        Dim means_profile_height As Double 'полная высота профиля
        means_profile_height = 3 * r0

        'вычисляем шаг
        Dim h_step_default As Integer = 10 'миллиметров, по умолчанию

        ' A MinStep of zero or less keeps 10 mm. Otherwise it is converted to whole millimetres
        ' with CInt, so 0.0125 m becomes 12 mm, and anything under 0.5 mm becomes 1 mm.
        If MinStep > 0 Then
            'корректировка по заданному шагу
            h_step_default = Math.Max(1, CInt(MinStep * 1000)) 'миллиметров, переводим из метров
        End If

        ' The step count is rounded down. For example, Width 1.0 with 10 mm gives 1500 / 10 =
        ' 150, i.e. 151 points. With 7 mm it gives 214, so the last computed depth is 1.498 m.
        Dim h_last_i As Integer
        'вычисляем последний шаг
        h_last_i = CInt(Math.Floor(Math.Round(1000 * means_profile_height / h_step_default, 6)))

        Dim h_step As Double
        h_step = h_step_default / 1000 'метры, переводим из миллиметров


        'Переопределяем массивы
        ReDim h(h_last_i)
        ReDim w(h_last_i)
        ReDim s(h_last_i)
        ReDim p(h_last_i)
        ReDim r(h_last_i)

        Dim hwspr_cur As modMain.structHWSPR, hwspr_prev As modMain.structHWSPR

        'вычисляем значения
        For H_i As Integer = 0 To h_last_i 'H_i - текущий шаг по высоте
            ' Rounding to whole millimetres removes binary artefacts of H_i * h_step, for example
            ' 3 * 0.01.
            hwspr_cur.H = Math.Round(H_i * h_step, 3)

            ' On the first pass hwspr_prev is the all-zero default and H is 0, so the layer comes
            ' out zero. The constant h_step matches the spacing of the depths.
            GetHWSPR(hwspr_cur, hwspr_prev, h_step)

            h(H_i) = hwspr_cur.H
            w(H_i) = hwspr_cur.W
            s(H_i) = hwspr_cur.S
            p(H_i) = hwspr_cur.P
            r(H_i) = hwspr_cur.R

            'Задаём предыдущие значения
            hwspr_prev = hwspr_cur
        Next

        'последняя точка соответствует полной высоте профиля
        If h(h_last_i) < means_profile_height Then
            ' When the rounded step count stops short of the crown, only H and W of the last point
            ' are set to the full-height values. S, P and R keep the values of the last computed
            ' layer.
            h(h_last_i) = means_profile_height
            w(h_last_i) = 0
        End If
    End Sub

    ''' <summary>
    ''' Вычисляет характеристики сечения русла (H, W, S, P, R) с равномерным шагом по высоте.
    ''' </summary>
    ''' <param name="hwspr_array">Выходной. Полный массив структур, описывающих сечение русла</param>
    Private Sub GetHWSPR(ByRef hwspr_array() As modMain.structHWSPR)
        Dim r0 As Double 'радиус профиля в точке максимальной ширины
        r0 = Me.m_Width / 2.0

        Dim means_profile_height As Double 'полная высота профиля
        means_profile_height = 3 * r0

        Dim h_step_default As Integer = 10 'миллиметров, по умолчанию

        'вычисляем последний шаг
        Dim h_last_i As Integer = CInt(Math.Floor(Math.Round(1000 * means_profile_height / h_step_default, 6)))

        'Переводим шаг в метры
        Dim h_step As Double = h_step_default / 1000

        ReDim hwspr_array(h_last_i)

        'вычисляем значения
        For H_i As Integer = 0 To h_last_i 'H_i - текущий шаг по высоте
            hwspr_array(H_i).H = Math.Round(H_i * h_step, 3)

            ' Index 0 has no previous element, so it is zeroed directly instead of being built
            ' incrementally.
            If H_i <> 0 Then
                GetHWSPR(hwspr_array(H_i), hwspr_array(H_i - 1), h_step)
            Else
                hwspr_array(H_i).W = 0
                hwspr_array(H_i).S = 0
                hwspr_array(H_i).P = 0
                hwspr_array(H_i).R = 0
            End If
        Next

        'последняя точка соответствует полной высоте профиля
        If hwspr_array(h_last_i).H < means_profile_height Then
            ' This has the same crown adjustment as the array overload: S, P and R are left at the
            ' last computed layer.
            hwspr_array(h_last_i).H = means_profile_height
            hwspr_array(h_last_i).W = 0
        End If
    End Sub

    ''' <summary>
    ''' Вычисляет значение геометрических характеристик потока внутри профиля (ширина W, живое сечение S, смоченный периметр P, гидравлический радиус R)
    ''' при заданной глубине потока H и заданном шаге dH.
    ''' </summary>
    ''' <param name="hwspr">Вход/выход. Характеристики сечения русла для заданного слоя H</param>
    ''' <param name="hwspr_prev">Вход/выход. Характеристики сечения русла для предыдущего слоя</param>
    ''' <param name="dH">Изменение глубины потока относительно предыдущего слоя</param>
    ''' <remarks>Характеристики вычисляются приращением к характеристикам предыдущего слоя.</remarks>
    Private Sub GetHWSPR(ByRef hwspr As modMain.structHWSPR, ByRef hwspr_prev As modMain.structHWSPR, ByVal dH As Double)
        'Если текущая глубина потока равна 0, то все гидравлические характеристики - тоже равны 0
        If hwspr.H = 0 Then
            hwspr.W = 0
            hwspr.S = 0
            hwspr.P = 0
            hwspr.R = 0
            Return
        End If

        'вычисляем ширину живого сечения в зависимости от высоты заполнения водой
        Dim r0 As Double       'radius
        r0 = Me.m_Width / 2.0

        ' The width is built from three circular arcs that meet without a jump. With r0 = 1, at H
        ' = 0.2 both the bottom arc and the side arc give 0.8. At H = 2 both the side arc and the
        ' top arc give 2.0, the maximum width.
        If hwspr.H <= 0.2 * r0 Then
            hwspr.W = GetCircleSegmentWidth(0.5 * r0, hwspr.H)

        ElseIf 0.2 * r0 < hwspr.H AndAlso hwspr.H <= 2 * r0 Then
            ' The side arc has radius 3 * r0 and the 4 * r0 offset is subtracted from its chord.
            ' For example, at H = 2 * r0 the chord is 6 * r0, and minus 4 * r0 that gives the full
            ' width 2 * r0.
            hwspr.W = GetCircleSegmentWidth(3 * r0, r0 + hwspr.H)
            hwspr.W = hwspr.W - 4 * r0
        Else
            ' Depth here is measured down from the crown using Height, which equals 3 * r0. The
            ' width falls to 0 at H = Height.
            hwspr.W = GetCircleSegmentWidth(r0, Height - hwspr.H)
        End If

        'Вычисляем периметр, S, R
        '------------------------
        Dim dY As Double          'delta y
        ' The section is symmetric, so each wall moves sideways by half the width change.
        dY = Math.Abs((hwspr.W - hwspr_prev.W) / 2)

        ' Both walls are approximated by straight chords over dH, so a coarser step gives a
        ' shorter perimeter.
        hwspr.P = 2 * Math.Sqrt(dY ^ 2 + dH ^ 2)
        hwspr.P += hwspr_prev.P

        ' This is the trapezoid rule between the previous and the current top width.
        hwspr.S = dH * (hwspr.W + hwspr_prev.W) / 2
        hwspr.S += hwspr_prev.S

        If hwspr.P <> 0 Then
            hwspr.R = hwspr.S / hwspr.P
        Else
            hwspr.R = 0
        End If
    End Sub

    ''' <summary>
    ''' Возвращает характеристики потока при критическом значении глубины потока.
    ''' </summary>
    ''' <param name="Qreal">Расчётный расход воды</param>
    ''' <returns>Структуру, содержащую значения глубины потока, ширины, площади живого сечения, смоченного периметра и гидр. радиуса при критическом значении глубины потока</returns>
    Private Function GetHWSPR_CriticalFlow(ByVal Qreal As Double) As modMain.structHWSPR
        Dim hwspr_array() As modMain.structHWSPR = Nothing
        GetHWSPR(hwspr_array)

        Return modUniformFlow.BisectionMethod_GetHWSPRByFlow_CriticalDepth(hwspr_array, Qreal)
    End Function

    ''' <summary>
    ''' This is the chord width of a circle at a distance height above its lowest point. It is valid
    ''' for height in [0, 2 * radius]; beyond that Math.Sqrt of a negative number gives NaN.
    ''' </summary>
    Private Function GetCircleSegmentWidth(ByVal radius As Double, ByVal height As Double) As Double
        Dim R As Double, Y As Double

        If radius > height Then
            'if radius is bigger than height
            R = radius - height
            Y = Math.Sqrt(Math.Abs(radius ^ 2 - R ^ 2))
        ElseIf radius = height Then
            Y = radius
        Else
            'radius is less than height
            R = height - radius
            Y = Math.Sqrt(radius ^ 2 - R ^ 2)
        End If

        Return 2 * Y
    End Function

#End Region 'Private Methods

End Class
