Imports System.Math

''' <summary>
''' Keeps one outline and caches width, area, wetted perimeter and hydraulic radius for each
''' level from the lowest point to the top. Queries are answered by interpolating or searching
''' those curves.
''' </summary>
Public Class clsCalcUserProfile
	Implements iCalcProfile


	'==============================================================================================================================================================================================
	'DEFINICE PROFILU
	'==============================================================================================================================================================================================

	'definice profilu
	Private m_X() As Double
	Private m_Y() As Double

	'vypočtené hodnoty HWSPR
	Private m_H() As Double = Nothing
	''' <summary>
	''' This array, m_H above and the ones below are parallel and indexed by level. m_H holds
	''' depths above the lowest outline point in ascending order.
	''' </summary>
	Private m_W() As Double = Nothing
	Private m_S() As Double = Nothing
	Private m_P() As Double = Nothing
	Private m_R() As Double = Nothing


	Public Sub New()

		' INICIALIZAČNÍ PROGRAM PRO UŽIVATELSKÝ PROFIL
		ReDim m_X(15)
		ReDim m_Y(15)
		' Default outline, symmetric about X = 0, lowest at (0, 0), with a flat top at Y =
		' 1.5.
		m_X(0) = 0
		m_Y(0) = 0
		m_X(1) = 0.443
		m_Y(1) = 0.05
		m_X(2) = 0.623
		m_Y(2) = 0.1
		m_X(3) = 0.758
		m_Y(3) = 0.15
		m_X(4) = 0.869
		m_Y(4) = 0.2
		m_X(5) = 0.965
		m_Y(5) = 0.25
		m_X(6) = 1.05
		m_Y(6) = 0.3
		m_X(7) = 1.05
		m_Y(7) = 1.5
		m_X(8) = -1.05
		m_Y(8) = 1.5
		m_X(9) = -1.05
		m_Y(9) = 0.3
		m_X(10) = -0.965
		m_Y(10) = 0.25
		m_X(11) = -0.869
		m_Y(11) = 0.2
		m_X(12) = -0.758
		m_Y(12) = 0.15
		m_X(13) = -0.623
		m_Y(13) = 0.1
		m_X(14) = -0.443
		m_Y(14) = 0.05
		m_X(15) = 0
		m_Y(15) = 0

		' The outline is closed on (0, 0). Normalising drops that duplicate, rotates it to
		' start at a top corner and closes it there.
		ReversePolygonFromUpToDownAntiClockWise(m_X, m_Y)

	End Sub

	''' <summary>
	''' VSTUPÍ:
	''' - NIC
	''' VÝSTUPÍ:
	''' - definici profilu pro výkreslení
	''' </summary>
	Public Sub GetProfileDefinition(ByRef profile_x() As Double, ByRef profile_y() As Double)

		' Copies, so callers cannot change the stored outline.
		ReDim profile_x(m_X.Length - 1)
		ReDim profile_y(m_X.Length - 1)
		System.Array.Copy(m_X, profile_x, m_X.Length)
		System.Array.Copy(m_Y, profile_y, m_X.Length)

	End Sub

	''' <summary>
	''' VSTUPY:
	''' - definice profilu jako pole souřadnic X a Y
	''' VÝSTUPY:
	'''  - NIC, připravené pole profilu
	''' </summary>
	Public Sub SetProfileDefinition(profile_x() As Double, profile_y() As Double)
		ReDim m_X(profile_x.Length - 1)
		' profile_y must be at least as long as profile_x, because only profile_x.Length items
		' are copied from each.
		ReDim m_Y(profile_x.Length - 1)
		System.Array.Copy(profile_x, m_X, profile_x.Length)
		System.Array.Copy(profile_y, m_Y, profile_x.Length)
		' The stored outline is reordered to start at a top point, closed and anticlockwise.
		' GetProfileDefinition therefore returns it in that order, not as given.
		ReversePolygonFromUpToDownAntiClockWise(m_X, m_Y)
		' Clearing m_H marks the cached curves stale, and every query recomputes when m_H is
		' Nothing.
		m_H = Nothing

	End Sub

	'==============================================================================================================================================================================================
	'Výpočty:    H-W-S-P-R
	'==============================================================================================================================================================================================

	''' <summary>
	''' VSTUPY:
	''' - == nic vstupu
	''' VÝSTUPY:
	''' - S,R pro plný profil
	''' </summary>
	''' <param name="S"></param>
	''' <param name="R"></param>
	Public Function ProfileCharacteristics_Capacity_GetValues(ByRef S As Double, ByRef R As Double) As Boolean Implements iCalcProfile.ProfileCharacteristics_Capacity_GetValues
		If m_H Is Nothing Then
			Recompute_HWSPR()
		End If

		If m_H IsNot Nothing AndAlso m_H.Length > 0 Then
			GetSR_Full(S, R)
			Return True
		End If
		Return False
	End Function

	''' <summary>
	'''VSTUPY:
	'''- levý analyzovaný profil
	'''- pravý analyzovaný profil
	'''VÝSTUPY: 
	'''- pole hodnot HWSPR pro celý profil
	''' </summary>
	Public Function ProfileCharacteristics_GetAllCurves(ByRef H() As Double, ByRef W() As Double, ByRef S() As Double, ByRef P() As Double, ByRef R() As Double, Optional MinStep As Double = -1) As Boolean Implements iCalcProfile.ProfileCharacteristics_GetAllCurves
		' A positive MinStep always recomputes and leaves the refined curves cached. Later
		' queries without MinStep then interpolate on them too.
		If m_H Is Nothing OrElse MinStep > 0 Then
			Recompute_HWSPR(MinStep)
		End If

		If m_H IsNot Nothing AndAlso m_H.Length > 0 Then
			ReDim H(m_H.Length - 1)
			ReDim W(m_H.Length - 1)
			ReDim S(m_H.Length - 1)
			ReDim P(m_H.Length - 1)
			ReDim R(m_H.Length - 1)

			System.Array.Copy(m_H, H, m_H.Length)
			System.Array.Copy(m_W, W, m_H.Length)
			System.Array.Copy(m_S, S, m_H.Length)
			System.Array.Copy(m_P, P, m_H.Length)
			System.Array.Copy(m_R, R, m_H.Length)
			Return True
		End If

		Return False

	End Function

	''' <summary>
	''' VSTUPY
	''' - sklon
	''' VÝSTUPY
	''' - H, V, Q pro cely profil
	''' </summary>
	''' <returns></returns>
	Public Function HydraulicCharacteristics_GetAllCurves(slope As Double, ByRef H() As Double, ByRef V() As Double, ByRef Q() As Double, Optional MinStep As Double = -1) As Boolean Implements iCalcProfile.HydraulicCharacteristics_GetAllCurves
		If m_H Is Nothing OrElse MinStep > 0 Then
			Recompute_HWSPR(MinStep)
		End If

		ReDim H(m_H.Length - 1)
		System.Array.Copy(m_H, H, m_H.Length)

		Return ComputeFlowAndVelocityBySlope_FromSRCurve(slope, m_S, m_R, V, Q)

	End Function

	''' <summary>
	''' VSTUPY
	''' - sklon
	''' - H křivka
	''' VÝSTUPY
	''' - H, V, Q pro cely profil
	''' </summary>
	''' <returns></returns>
	Public Function HydraulicCharacteristics_GetAllCurves_ByWaterDepth(slope As Double, H() As Double, ByRef V() As Double, ByRef Q() As Double) As Boolean Implements iCalcProfile.HydraulicCharacteristics_GetAllCurves_ByWaterDepth
		If m_H Is Nothing Then
			Recompute_HWSPR()
		End If

		If H IsNot Nothing AndAlso H.Length > 0 Then
			Dim hwspr_item As structHWSPR

			Dim i_max As Integer = H.Length - 1
			ReDim V(i_max)
			ReDim Q(i_max)

			' Depths outside the computed range take the values of the lowest or highest
			' level.
			For i As Integer = 0 To i_max
				'Z ZADANE HLOUBKY ZJISTI HWSPR
				hwspr_item.H = H(i)
				GetHWSPR(hwspr_item)
				H(i) = hwspr_item.H

				V(i) = GetVelocity(hwspr_item.R, slope)
				Q(i) = hwspr_item.S * V(i)
			Next
			Return True
		End If
		Return False

	End Function


	'==============================================================================================================================================================================================
	'KRAJNI STAVY
	'==============================================================================================================================================================================================

	''' <summary>
	''' VSTUPY:
	''' - sklon
	''' VÝSTUPY:
	''' - Qcap, Vcap
	''' </summary>
	Public Function Capacity_GetValues(slope As Double, ByRef Qcap As Double, ByRef Vcap As Double) As Boolean Implements iCalcProfile.Capacity_GetValues

		If m_H Is Nothing Then
			Recompute_HWSPR()
		End If

		If m_H IsNot Nothing AndAlso m_H.Length > 0 Then

			Dim S As Double = 0
			Dim R As Double = 0
			GetSR_Full(S, R)
			Vcap = GetVelocity(R, slope)
			Qcap = S * Vcap
			Return True

		End If

		Return False

	End Function

	''' <summary>
	''' VSTUPY
	''' - Qreal
	''' VÝSTUPY
	''' - kritická hloubka a rychlost
	''' </summary>
	Public Function CriticalFlow_GetValues(Qreal As Double, ByRef Hcrit As Double, ByRef Vcrit As Double) As Boolean Implements iCalcProfile.CriticalFlow_GetValues

		If m_H Is Nothing Then
			Recompute_HWSPR()
		End If

		If m_H IsNot Nothing AndAlso m_H.Length > 0 Then

			'zjistovani kriticke hloubky
			Dim hwspr_critItem As structHWSPR = GetHWSPR_CriticalFlow(Qreal)
			Hcrit = hwspr_critItem.H
			If hwspr_critItem.S <> 0 Then
				Vcrit = Qreal / hwspr_critItem.S
			Else
				Vcrit = 0
			End If

			Return True
		End If

		Return False

	End Function

	'==============================================================================================================================================================================================
	'URCENI STAVY STABILNIHO PROUDENI
	'==============================================================================================================================================================================================

	''' <summary>
	''' VSTUPY
	''' - sklon
	''' - flow Qreal
	''' VÝSTUPY
	''' - Hreal
	''' - Vreal
	''' - uvedené pro průtok daného Qreal
	''' </summary>
	Public Function UniformFlow_GetValuesByFlowAndSlope(slope As Double, Qreal As Double, ByRef Hreal As Double, ByRef Vreal As Double, ByRef Wreal As Double, ByRef Sreal As Double, ByRef Rreal As Double) As Boolean Implements iCalcProfile.UniformFlow_GetValuesByFlowAndSlope
		If m_H Is Nothing Then
			Recompute_HWSPR()
		End If

		If m_H IsNot Nothing AndAlso m_H.Length > 0 Then
			Hreal = BisectionMethod_GetHrealFromQreal(slope, Qreal)

			Dim hwspr_item As structHWSPR
			hwspr_item.H = Hreal
			GetHWSPR(hwspr_item)

			Wreal = hwspr_item.W
			Sreal = hwspr_item.S
			Rreal = hwspr_item.R

			Vreal = GetVelocity(hwspr_item.R, slope)

			Return True
		End If

		Return False
	End Function

	''' <summary>
	''' VSTUPY:
	''' - sklon
	''' - výška hladiny
	''' VÝSTUPY:
	''' - Qreal, 
	''' - Vreal
	''' </summary>
	Public Function UniformFlow_GetValuesByWaterDepthAndSlope(slope As Double, Hreal As Double, ByRef Qreal As Double, ByRef Vreal As Double, ByRef Wreal As Double, ByRef Sreal As Double, ByRef Rreal As Double) As Boolean Implements iCalcProfile.UniformFlow_GetValuesByWaterDepthAndSlope

		If m_H Is Nothing Then
			Recompute_HWSPR()
		End If

		If m_H Is Nothing OrElse m_H.Length = 0 Then
			Return False
		End If
		Dim HWSPR() As structHWSPR = Nothing
		GetHWSPR(HWSPR)
		Return ComputeSingleValuesByWaterDepthAndSlope_FromHWSPR_AnyProfile(HWSPR, slope, Hreal, Qreal, Vreal, Wreal, Sreal, Rreal)

	End Function

	''' <summary>
	''' VSTUPY
	''' - Qreal, Hreal
	''' VÝSTUPY
	''' - Vreal
	''' </summary>
	''' <returns></returns>
	Public Function UniformFlow_GetValuesByFlowAndWaterDepth(Qreal As Double, Hreal As Double, ByRef Vreal As Double, ByRef Wreal As Double, ByRef Sreal As Double, ByRef Rreal As Double) As Boolean Implements iCalcProfile.UniformFlow_GetValuesByFlowAndWaterDepth
		If m_H Is Nothing Then
			Recompute_HWSPR()
		End If

		If m_H IsNot Nothing AndAlso m_H.Length > 0 Then

			Dim hwspr_item As structHWSPR
			hwspr_item.H = Hreal
			GetHWSPR(hwspr_item)

			Wreal = hwspr_item.W
			Sreal = hwspr_item.S
			Rreal = hwspr_item.R

			If Sreal <> 0 Then
				Vreal = Qreal / Sreal
			Else
				Vreal = 0
			End If

			Return True

		End If

		Return False
	End Function

	''' <summary>
	''' VSTUPY
	''' - sklon
	''' - Qreal
	''' - Hreal 
	''' VÝSTUPY
	''' - RoughCoeff koeficient drsnosti - jeho výpočet obráceně
	''' </summary>
	''' <returns></returns>
	Public Function UniformFlow_Calibration_GetRoughness(slope As Double, Qreal As Double, Hreal As Double, ByRef RoughCoeff As Double) As Boolean Implements iCalcProfile.UniformFlow_Calibration_GetRoughness

		If m_H Is Nothing Then
			Recompute_HWSPR()
		End If

		If m_H IsNot Nothing AndAlso m_H.Length > 0 Then

			Dim hwspr() As structHWSPR = Nothing
			GetHWSPR(hwspr)
			Dim hwspr_item As structHWSPR = GetHWSPRStruct_FromHWSPRArray_ByWaterDepth(hwspr, Hreal)

			RoughCoeff = GetRoughnessCoeff(slope, hwspr_item.R, hwspr_item.S, Qreal)
			Return True

		End If

		Return False

	End Function

	''' <summary>
	''' VSTUPY
	''' - sklon
	''' - Qreal
	''' - Hreal 
	''' VÝSTUPY
	''' - RoughCoeff koeficient drsnosti - jeho výpočet obráceně
	''' </summary>
	''' <returns></returns>
	Public Function UniformFlow_Calibration_GetRoughness(slope As Double, Qreal() As Double, Hreal() As Double, ByRef RoughCoeff() As Double) As Boolean Implements iCalcProfile.UniformFlow_Calibration_GetRoughness

		If m_H Is Nothing Then
			Recompute_HWSPR()
		End If

		If m_H IsNot Nothing AndAlso m_H.Length > 0 Then

			' Qreal needs at least as many items as Hreal, and only Hreal's length is checked.
			Dim i_max As Integer = Hreal.Length

			If i_max > 0 Then
				i_max = i_max - 1
				ReDim RoughCoeff(i_max)
				Dim hwspr_item As structHWSPR
				Dim hwspr() As structHWSPR = Nothing
				GetHWSPR(hwspr)

				For i As Integer = 0 To i_max
					hwspr_item = GetHWSPRStruct_FromHWSPRArray_ByWaterDepth(hwspr, Hreal(i))
					RoughCoeff(i) = GetRoughnessCoeff(slope, hwspr_item.R, hwspr_item.S, Qreal(i))
				Next
				Return True
			End If
		End If
		Return False

	End Function


	'==============================================================================================================================================================================================
	'TLAKOVE VYPOCTY
	'==============================================================================================================================================================================================

	''' <summary>
	''' VSTUPY:
	''' - minimální nultý předpoklad rychlosti ve vstupním profilu Vin - používá se při úplně prvním výpočtu
	''' - délka potrubí
	''' - Q
	''' VÝSTUPY:
	''' - rychlostní výšky, výstupní rychlost, místní ztráty a ztráty třením
	''' </summary>
	Public Function PressureFlow_GetValuesByFlowAndLength(length As Double, Qreal As Double, V_in As Double, ByRef hv_in As Double, ByRef V_out As Double, ByRef hv_out As Double, ByRef hm As Double, ByRef hf As Double) As Boolean Implements iCalcProfile.PressureFlow_GetValuesByFlowAndLength
		' The curves are computed first if no other query has run since the outline was set.
		If m_H Is Nothing Then
			Recompute_HWSPR()
		End If
		Dim S As Double = 0
		Dim R As Double = 0
		GetSR_Full(S, R)
		Return GetValuesByFlowAndLength(R, S, length, Qreal, V_in, hv_in, V_out, hv_out, hm, hf)
	End Function

	''' <summary>
	''' VSTUPÍ:
	''' - slope
	''' - length
	''' - H_in   - souřadnice hladiny - měří se nahoru od nuly... tedy profily na vyšších nadm. výškách mají větší hodnotu
	''' - H_out  - -// -
	''' - V_in - nultý předpoklad o rychlosti vstupního profilu
	'''VÝSTUPÍ: 
	'''- V_out 
	'''- hv_in 
	'''- hv_out 
	'''- hm 
	'''- hf 
	''' </summary>
	Public Function GetValuesByWaterDepthAndSlopeAndLength(slope As Double, length As Double, H_in As Double, H_out As Double, V_in As Double, ByRef hv_in As Double, ByRef Q As Double, ByRef V_out As Double, ByRef hv_out As Double, ByRef hm As Double, ByRef hf As Double) As Boolean Implements iCalcProfile.GetValuesByWaterDepthAndSlopeAndLength

		' As above, S and R come from the cached curves, which are computed first if needed.
		If m_H Is Nothing Then
			Recompute_HWSPR()
		End If
		Dim S As Double = 0
		Dim R As Double = 0
		GetSR_Full(S, R)
		Return modPressureFlow.GetValuesByWaterDepthAndSlopeAndLength(R, S, slope, length, H_in, H_out, V_in, hv_in, Q, V_out, hv_out, hm, hf)

	End Function

	'==============================================================================================================================================================================================
	'LOKALNI SUBY PRO PRACI SE DEFINICEMI PROFILU
	'==============================================================================================================================================================================================

	''' <summary>
	''' VSTUPY:
	''' - pokud je volaná ve chvíli, kdy nebyl proveden ani jeden výpočet, pak vrací nulové hodnoty - nejedná se o chybu
	''' VÝSTUPY:
	''' - S,R pro plný profil
	''' </summary>
	Private Sub GetSR_Full(ByRef S As Double, ByRef R As Double)

		' The last level is the full outline, so its S and R describe the full profile.
		If m_H IsNot Nothing Then
			Dim i_max As Integer = m_H.Length - 1
			S = m_S(i_max)
			R = m_R(i_max)
		Else
			S = 0
			R = 0
		End If

	End Sub

	''' <summary>
	''' vrací pole
	''' </summary>
	Private Sub GetHWSPR(ByRef hwspr_array() As structHWSPR)
		' Leaves hwspr_array untouched when nothing has been computed.
		If m_H IsNot Nothing Then
			Dim i_max As Integer = m_H.Length - 1
			ReDim hwspr_array(i_max)
			For i As Integer = 0 To i_max
				hwspr_array(i).H = m_H(i)
				hwspr_array(i).W = m_W(i)
				hwspr_array(i).S = m_S(i)
				hwspr_array(i).P = m_P(i)
				hwspr_array(i).R = m_R(i)
			Next
		End If
	End Sub

	''' <summary>
	''' VSTUPY:
	''' - H - výška hladiny, podle které se má vypočítat zbytek struktury hwspr
	''' VÝSTUPY:
	''' - hwspr datová struktura pro hodnotu H
	''' </summary>
	Private Sub GetHWSPR(ByRef hwspr As structHWSPR)
		If m_H IsNot Nothing Then
			' Depths outside the computed range take the values of the lowest or highest
			' level. Because of this check, the loop below never interpolates at i = 0, so i -
			' 1 stays in range.
			Dim i_max As Integer = m_H.Length - 1

			'kontrola na to, zda zadaná hodnota je nižší než nejnižší existující hladina ve struktuře hwspr
			If hwspr.H < m_H(0) Then
				hwspr.W = m_W(0)
				hwspr.S = m_S(0)
				hwspr.P = m_P(0)
				hwspr.R = m_R(0)
				Return
			End If

			'kontrola na to, zda zadaná hodnota je vyšší než nejvyšší existující hladina ve struktuře hwspr
			If m_H(i_max) < hwspr.H Then
				hwspr.W = m_W(i_max)
				hwspr.S = m_S(i_max)
				hwspr.P = m_P(i_max)
				hwspr.R = m_R(i_max)
				Return
			End If

			'projetí pole hwspr jeho zjištěných sloupců
			For i As Integer = 0 To i_max
				'pokud narazim na shodnou hodnotu, kterou hledám
				If hwspr.H = m_H(i) Then
					hwspr.W = m_W(i)
					hwspr.S = m_S(i)
					hwspr.P = m_P(i)
					hwspr.R = m_R(i)
					Return
				Else
					'pokud jsem detekoval hodnotu vyšší než zadaná hodnota, interpoluji mezi předchozím a aktuálním bodem
					If hwspr.H < m_H(i) Then
						' Linear interpolation between the two enclosing levels, which
						' requires m_H to be ascending.
						hwspr.W = GetInterpolatedValue(m_W(i - 1), m_H(i - 1), m_W(i), m_H(i), hwspr.H)
						hwspr.S = GetInterpolatedValue(m_S(i - 1), m_H(i - 1), m_S(i), m_H(i), hwspr.H)
						hwspr.P = GetInterpolatedValue(m_P(i - 1), m_H(i - 1), m_P(i), m_H(i), hwspr.H)
						hwspr.R = GetInterpolatedValue(m_R(i - 1), m_H(i - 1), m_R(i), m_H(i), hwspr.H)
						Return
					End If
				End If
			Next
		End If
	End Sub

	''' <summary>
	''' VSTUPÍ:
	''' - Qreal = průtok posuzovaný
	''' VRACÍ:
	''' - H,W,S,P,R pro stav kritického průtoku
	''' </summary>
	Private Function GetHWSPR_CriticalFlow(Qreal As Double) As structHWSPR
		Dim hwspr() As structHWSPR = Nothing
		GetHWSPR(hwspr)
		Return BisectionMethod_GetHWSPRByFlow_CriticalDepth(hwspr, Qreal)
	End Function

	''' <summary>
	''' akce:
	''' - zjišťuje HWSPR pro profil
	''' </summary>
	Private Sub Recompute_HWSPR(Optional MinStep As Double = -1)
		If m_X Is Nothing OrElse m_X.Length = 0 Then
			Exit Sub
		End If
		Dim XL() As Double = New Double() {}
		Dim YL() As Double = New Double() {}
		Dim XR() As Double = New Double() {}
		Dim YR() As Double = New Double() {}

		Dim Y_pressed_min As Double

		' v případě, že Y nebylo vytvořeno s nulovou osou, tak je pres osy protlačeno a zjištěno minimum

		Y_pressed_min = m_Y.Min
		' The side split looks for Y exactly equal to 0, so the outline is shifted to put its
		' lowest point at 0. Subtracting the minimum from itself gives an exact 0. Every H in
		' the cached curves is therefore a depth above the lowest point.
		If Y_pressed_min <> 0 Then
			For i As Integer = 0 To m_Y.Length - 1
				m_Y(i) -= Y_pressed_min
			Next
		End If

		GetLeftProfileSide(m_X, m_Y, XL, YL)
		GetRightProfileSide(m_X, m_Y, XR, YR)

		UnifyBothSidesByHeight(XL, YL, XR, YR, MinStep)
		CalculateWSPR(XL, YL, XR, YR, m_W, m_S, m_P, m_R)

		' After unification YR holds the merged level list, which becomes the depth axis for
		' m_W, m_S, m_P and m_R.
		ReDim m_H(YR.Length - 1)

		' v případě, že Y bylo vytvořeno s nulovou osou, tak je pres osy vráceno zpět posunutí
		If Y_pressed_min <> 0 Then
			' m_Y is shifted back so GetProfileDefinition returns the outline in its own
			' coordinates, while the cached curves keep depths.
			For i As Integer = 0 To m_Y.Length - 1
				m_Y(i) += Y_pressed_min
			Next
		End If

		If m_W Is Nothing Then
			m_H = Nothing
			Exit Sub
		End If
		System.Array.Copy(YR, m_H, YR.Length)
	End Sub


	''' <summary>
	''' Metoda půlení intervalu pro zjištění hodnoty H - hreal... pro její nalezení se předpokládá iterační vyhledávací cyklus
	''' </summary>
	Private Function BisectionMethod_GetHrealFromQreal(slope As Double, Qreal As Double) As Double
		' Depths from 0 to the top level are searched. A flow residual below 0.0001 counts as
		' a match.
		Dim an As Double = 0
		Dim bn As Double = m_H(m_H.Length - 1)

		Dim test_an As Double = BM_Function_GetHrealFromQreal(slope, Qreal, an)
		If Abs(test_an) < 0.0001 Then
			Return an
		End If

		Dim test_bn As Double = BM_Function_GetHrealFromQreal(slope, Qreal, bn)
		If Abs(test_bn) < 0.0001 Then
			Return bn
		End If

		Dim xn As Double = Double.Epsilon
		' If Qreal - Q has the same sign at depth 0 and at the top, no root is bracketed. A flow
		' above the full-depth flow then gives the top level, as the other profiles give the
		' full section; a negative flow gives 0.
		If test_an * test_bn > 0 Then
			If test_bn > 0 Then xn = bn Else xn = 0
		Else

			Dim Binterval As Double = 0
			Dim test_xn As Double = 0
			Do
				'vypočtu střed intervalu
				xn = (bn + an) / 2
				'Najdu velikost intervalu
				Binterval = bn - an

				test_an = BM_Function_GetHrealFromQreal(slope, Qreal, an)
				If Abs(test_an) < 0.0001 Then
					Return an
				End If

				test_xn = BM_Function_GetHrealFromQreal(slope, Qreal, xn)
				If Abs(test_xn) < 0.0001 Then
					Return xn
				End If

				' Keeps the half whose ends differ in sign. The loop stops when the interval
				' or the residual falls to 0.0001.
				If test_an * test_xn < 0 Then
					bn = xn
				Else
					an = xn
				End If
			Loop While Binterval > 0.0001 AndAlso Abs(test_xn) > 0.0001

		End If

		Return xn

	End Function

	''' <summary>
	''' rozdíl zadaného průtoku a průtoku při hloubce H
	''' </summary>
	Private Function BM_Function_GetHrealFromQreal(slope As Double, Qreal As Double, H As Double) As Double
		'najdi W, S, P, R pro zadanou hloubku
		Dim hwspr_item As structHWSPR
		hwspr_item.H = H
		GetHWSPR(hwspr_item)

		'výpočet pro zjištěné hodnoty
		Dim V As Double = GetVelocity(hwspr_item.R, slope)
		Dim Q As Double = hwspr_item.S * V

		' Positive when depth H carries less than Qreal.
		Return (Qreal - Q)
	End Function


	''' <summary>
	'''akce
	'''- rozdělí celý profil na dvě části - levou a pravou
	'''vstupy
	'''- X = vrstva pole X vektorového profilu
	'''- Y = vrstva pole Y vektorového profilu
	'''výstupy 
	'''- XL - polovina X poskládaná od linie nízké vody vlevo až po horní kótu
	'''- YL - polovina Y poskládaná od linie nízké vody vlevo až po horní kótu
	''' </summary>
	Private Sub GetLeftProfileSide(X() As Double, Y() As Double, ByRef XL() As Double, ByRef YL() As Double)

		Dim i_max As Integer = X.Length - 1
		Dim i As Integer = 0 'nalezene misto nizke vody
		For j As Integer = 0 To i_max
			If Y(j) = 0 Then 'hledame nulu
				i = j
				Exit For
			End If
		Next
		Dim Ymax As Double = Y.Max 'hladinu plnění najdeme v každém případě
		Dim XL_temp As New List(Of Double)
		Dim YL_temp As New List(Of Double)
		' The outline starts at its top and runs anticlockwise, so walking backwards from the
		' first zero point climbs the left wall, stopping at the first point at full height.
		' With a flat bottom the first zero is the bottom's left end.
		For a As Integer = i To 0 Step -1
			XL_temp.Add(X(a))
			YL_temp.Add(Y(a))
			If Y(a) = Ymax Then Exit For
		Next

		ReDim XL(XL_temp.Count - 1)
		ReDim YL(YL_temp.Count - 1)
		XL = XL_temp.ToArray
		YL = YL_temp.ToArray

	End Sub

	''' <summary>
	'''akce
	'''- rozdělí celý profil na dvě části - levou a pravou
	'''vstupy
	'''- X = vrstva pole X vektorového profilu
	'''- Y = vrstva pole Y vektorového profilu
	'''výstupy 
	'''- XR - polovina X poskládaná od linie nízké vody vpravo až po horní kótu
	'''- YR - polovina Y poskládaná od linie nízké vody vpravo až po horní kótu
	''' </summary>
	Private Sub GetRightProfileSide(X() As Double, Y() As Double, ByRef XR() As Double, ByRef YR() As Double)
		Dim i_max As Integer = X.Length - 1
		Dim i As Integer = 0
		For j As Integer = i_max To 0 Step -1
			If Y(j) = 0 Then
				i = j
				Exit For
			End If
		Next
		Dim Ymax As Double = Y.Max
		Dim XR_temp As New List(Of Double)
		Dim YR_temp As New List(Of Double)

		' Walking forward from the last zero climbs the right wall. If the list ends below
		' full height, point 0 (the top after rotation) closes this side.
		For a As Integer = i To i_max
			XR_temp.Add(X(a))
			YR_temp.Add(Y(a))
			If Y(a) = Ymax Then Exit For
			If a = i_max Then
				XR_temp.Add(X(0))
				YR_temp.Add(Y(0))
			End If
		Next

		ReDim XR(XR_temp.Count - 1)
		ReDim YR(YR_temp.Count - 1)
		XR = XR_temp.ToArray
		YR = YR_temp.ToArray

	End Sub


	''' <summary>
	'''akce 
	'''- sjednocení X a Y vrstev obou polovin profilu podle výšek hladin
	'''vstupy
	'''- XR - vrstva X pro pravý profil
	'''- YR - vrstva Y pro pravý profil
	'''- XL - vrstva X pro levý profil
	'''- YL - vrstva Y pro levý profil
	'''výstupy 
	'''- XR - vrstva X pro pravý profil
	'''- YR - vrstva Y pro pravý profil
	'''- XL - vrstva X pro levý profil
	'''- YL - vrstva Y pro levý profil
	''' </summary>
	Private Sub UnifyBothSidesByHeight(ByRef XL() As Double, ByRef YL() As Double, ByRef XR() As Double, ByRef YR() As Double, Optional MinStep As Double = -1)

		'ANALÝZA
		'1) definice hladin v obou vrstvách dat
		'2) doplnění profilů
		'do tohoto pole XYR se uloží všechny hladiny od nejnižší po nejvyšší

		'DEKLARACE PROMĚNNÝCH
		Dim XYR_H As New List(Of Double)

		' projede vrstvu YL a přiřadí hladiny do pole XYR
		Dim iazenie As Integer = 0
		Dim celkHladinAncoff As Integer = YL.Length - 1
		Dim celkHladinBncoff As Integer = YR.Length - 1
		' Merges the two ascending level lists. When YR has a lower level than the current YL
		' value, that level is taken and aa is stepped back so the same YL value is compared
		' again. Both sides must rise monotonically from the bottom.
		For aa As Integer = 0 To celkHladinAncoff
			Dim actHladina As Double = YL(aa) ' aktuální hodnota YL
			' porovnání s hladinami ve vrstvě YR
			For bb As Integer = iazenie To celkHladinBncoff
				If actHladina = YR(bb) Then
					'přesně stejná nás nezajímá
					iazenie = bb + 1
					Exit For
				ElseIf actHladina > YR(bb) Then
					'nalezená nižší hladina v konkurenční vrstvě
					actHladina = YR(bb)
					aa -= 1
					iazenie = bb + 1
					Exit For
				End If
			Next bb

			' Levels are rounded to 3 decimals, so levels closer than that collapse into one.
			actHladina = Math.Round(actHladina, 3)
			If XYR_H.Contains(actHladina) = False Then XYR_H.Add(actHladina)
		Next aa

		If MinStep > 0 Then
			Dim start_h As Double = 0
			Dim max_h As Double = XYR_H.Max

			' Adds levels 0, MinStep, 2 * MinStep and so on below the top. MinStep 0.25 with
			' top 1.5 adds 0 to 1.25. The top itself is already in the list, and the list is
			' sorted afterwards.
			Do While max_h > start_h
				If XYR_H.Contains(start_h) = False Then XYR_H.Add(start_h)
				start_h = Math.Round(start_h + MinStep, 3)
			Loop

			XYR_H.Sort()

		End If

		's každou ze 2 vrstev XL,YL, XR,YR
		' 1) je upravené pole X tak, aby při každé hladině obsahovalo prvek
		' 2) počet hodnot v tomto novém poli je stejný jako počet hladin ve XYR
		ExtendCompressProfileSideByElevationList(XL, YL, XYR_H, False)
		' Here and in the call above, a repeated level keeps the larger X on the right side
		' and the smaller X on the left. A horizontal step thus counts at its full width.
		ExtendCompressProfileSideByElevationList(XR, YR, XYR_H, True)

	End Sub


	''' <summary>
	''' pro seřazený seznam úrovní se upraví počet hodnot vrstvy X tak, aby odpovídala počtu hodnot ZAŘAZENÝCH ÚROVNÍ
	''' </summary>
	''' <param name="X">původní pole hodnot</param>
	''' <param name="Y">původní seřazené pole hodnot úrovní</param>
	''' <param name="list_of_h">konkurenční seřazený seznam úrovní hladin</param>
	''' <param name="OverwriteByMaxValue">při shodné hladině se hodnota nahrazuje větší (True) nebo menší (False) hodnotou</param>
	Private Sub ExtendCompressProfileSideByElevationList(ByRef X() As Double, ByRef Y() As Double, list_of_h As List(Of Double), Optional OverwriteByMaxValue As Boolean = True)

		Dim i_maxX As Integer = list_of_h.Count - 1
		Dim j_maxY As Integer = Y.Length - 1
		Dim X_list As New List(Of Double)

		Dim i_start As Integer = 0
		Dim EqualFound As Boolean = False

		Dim Eps As Double = 0.0001

		For i As Integer = 0 To i_maxX

			EqualFound = False
			For j As Integer = i_start To j_maxY
				' Levels within 0.0001 count as equal.
				If Abs(Y(j) - list_of_h(i)) <= Eps Then

					'stejná hladina
					EqualFound = True

					'ošetření okolnosti, že je hladina v seznamu původních hladin dvakrát za sebou
					If X_list.Count = i Then
						X_list.Add(X(j))
					Else

						' A level repeated in Y is a horizontal segment, and only one X per
						' level is kept.
						If OverwriteByMaxValue Then
							If X_list(i) < X(j) Then
								X_list(i) = X(j)
							End If
						Else
							If X_list(i) > X(j) Then
								X_list(i) = X(j)
							End If
						End If

					End If

					'posunutí na další položku v seznamu seřazených elevací
					i_start = j + 1

					'původní hladina je větší než konkurenční hladina - hodnota se interpoluje
				ElseIf Y(j) > list_of_h(i) Then
					If EqualFound Then
						Exit For
					Else
						' No point lies at this level, so X is interpolated on the segment
						' that crosses it. Each listed level yields one X, and Y is then
						' replaced by the list itself.
						X_list.Add(GetInterpolatedValue(X(j - 1), Y(j - 1), X(j), Y(j), list_of_h(i)))
						Exit For
					End If

				End If
			Next 'původní seznam hladin

		Next 'seznam konkurenčních hladin

		X = X_list.ToArray
		Y = list_of_h.ToArray

	End Sub

	''' <summary>
	''' funkce vypočte interpolovanou hodnotu podle zadaných souřadnic
	''' </summary>
	Private Function GetInterpolatedValue(x0 As Double, y0 As Double, x1 As Double, y1 As Double, y_interp As Double) As Double
		' A horizontal segment returns its end value x1. Results are not rounded, and this
		' also applies when W, S, P and R are interpolated by depth. Segment (0.443,
		' 0.05) to (0.623, 0.1) at 0.075 gives 0.443 + 0.025 * 0.18 / 0.05 = 0.533.
		Dim delta As Double = 0
		Dim temp As Double = y_interp - y0
		If y1 - y0 = 0 Then
			delta = x1 - x0
		Else 'lomené linie
			delta = temp * (x1 - x0) / (y1 - y0)
		End If
		Return x0 + delta
	End Function

	''' <summary>
	'''akce 
	'''- dopočítá hodnoty do vrstev WSPR
	'''vstupy
	'''- XL - vrstva X pro levý profil
	'''- YL - vrstva Y pro levý profil
	'''- XR - vrstva X pro pravý profil
	'''- YR - vrstva Y pro pravý profil
	'''- W - šířka v elevaci
	'''- S - průtočná plocha
	'''- P - omočený obvod
	'''- R - hydraulický poloměr
	'''- vstupní pole W, S, P a R jsou prázdná pole, která budou vyplněna
	''' </summary>
	Private Sub CalculateWSPR(ByRef XL() As Double, ByRef YL() As Double, ByRef XR() As Double, ByRef YR() As Double, ByRef W() As Double, ByRef S() As Double, ByRef P() As Double, ByRef R() As Double)

		Dim i_max As Integer = YL.Length - 1
		' An exception sets W to Nothing and leaves S, P and R filled only up to the failing level.
		Try
			ReDim W(i_max)
			ReDim S(i_max)
			ReDim P(i_max)
			ReDim R(i_max)
			Dim locS As Double
			Dim locP As Double
			For i As Integer = 0 To i_max
				W(i) = XR(i) - XL(i)
				If i = 0 Then
					S(i) = 0
					' The lowest level has no area. Its width counts as wetted bottom, so a
					' flat bottom starts P at its width and a pointed bottom starts it at 0.
					P(i) = W(i)
					R(i) = 0
				Else
					' Trapezoid between two levels: widths 0 and 0.886 over a rise of 0.05
					' give 0.886 / 2 * 0.05 = 0.02215.
					locS = (W(i) + W(i - 1)) / 2 * (YL(i) - YL(i - 1))
					S(i) = S(i - 1) + locS
					' Adds the slanted length of both walls between the two levels. Each wall
					' rising 0.05 over 0.443 adds about 0.4458. P grows only along the walls,
					' so even the full level has no span across the top.
					locP = Math.Sqrt(Math.Pow(XL(i) - XL(i - 1), 2) + Math.Pow(YL(i) - YL(i - 1), 2)) + Math.Sqrt(Math.Pow(XR(i) - XR(i - 1), 2) + Math.Pow(YR(i) - YR(i - 1), 2))
					P(i) = P(i - 1) + locP
					' A zero P gives R = 0 instead of a division by zero.
					If P(i) <> 0 Then
						R(i) = S(i) / P(i)
					Else
						R(i) = 0
					End If

				End If
			Next
		Catch ex As Exception
			W = Nothing
		End Try
	End Sub

	''' <summary>
	''' funkce přeuspořádá seznam souřadnic od nejvyššího bodu proti směru hodinových ručiček
	''' </summary>
	Private Sub ReversePolygonFromUpToDownAntiClockWise(ByRef x() As Double, ByRef y() As Double)

		Dim Xlist As List(Of Double) = x.ToList
		Dim Ylist As List(Of Double) = y.ToList
		' A closing point equal to the first is dropped before rotation. Otherwise it would
		' sit twice in the middle of the rotated list.
		If Ylist(0) = Ylist(Ylist.Count - 1) AndAlso Xlist(0) = Xlist(Xlist.Count - 1) Then
			Xlist.RemoveAt(Xlist.Count - 1)
			Ylist.RemoveAt(Ylist.Count - 1)
		End If

		Dim Ymax As Double = Ylist.Max

		Dim StartIndex As Integer = 0
		Dim YmaxIndexFirst As Integer = Ylist.IndexOf(Ymax)
		Dim YmaxIndexLast As Integer = Ylist.LastIndexOf(Ymax)

		If YmaxIndexFirst = YmaxIndexLast Then
			'POKUD JE Y MAX JEN 1 
			StartIndex = YmaxIndexFirst
		Else
			'POKUD JE MAXIM VÍCE, PAK JE VOLEN PRVEK UPROSTŘED
			StartIndex = CInt((YmaxIndexFirst + YmaxIndexLast) / 2)
			' With two top corners at indices 7 and 8, (7 + 8) / 2 = 7.5 and CInt rounds half
			' to even, giving 8. If the middle index lands on a lower point, the first maximum
			' is used instead.
			If Ylist(StartIndex) <> Ymax Then StartIndex = YmaxIndexFirst
		End If


		'PŘI INDEXU 0 JSOU VŠECHNY SOUŘADNICE V PŮVODNÍM POŘADÍ
		If StartIndex <> 0 Then
			Dim Xlist_Temp As New List(Of Double)
			Dim Ylist_Temp As New List(Of Double)

			For i As Integer = StartIndex To Ylist.Count - 1
				Xlist_Temp.Add(Xlist(i))
				Ylist_Temp.Add(Ylist(i))
			Next

			' This loop includes StartIndex itself, so the rotated list ends on its starting
			' point and comes out closed.
			For i As Integer = 0 To StartIndex
				Xlist_Temp.Add(Xlist(i))
				Ylist_Temp.Add(Ylist(i))
			Next
			Xlist = Xlist_Temp
			Ylist = Ylist_Temp
		End If

		If Ylist(0) <> Ylist(Ylist.Count - 1) AndAlso Xlist(0) <> Xlist(Xlist.Count - 1) Then
			Xlist.Add(Xlist(0))
			Ylist.Add(Ylist(0))
		End If

		Dim ArrayX() As Double = Xlist.ToArray
		Dim Arrayy() As Double = Ylist.ToArray
		Dim Area = AreaOfPolygon(ArrayX, Arrayy)
		' A negative signed area means clockwise order. Reversing it makes the stored outline
		' run anticlockwise from its top, which the left and right side walks depend on.
		If Area < 0 Then
			Xlist.Reverse()
			Ylist.Reverse()
		End If

		x = Xlist.ToArray
		y = Ylist.ToArray

	End Sub

	''' <summary>
	''' posune polygon k osám tak, aby minimum X a Y bylo nulové, a uzavře jej
	''' </summary>
	Private Sub PressPolygonToAxes(ByRef x() As Double, ByRef y() As Double)
		Dim i_max As Integer = x.Length - 1
		Dim OsunoveOddeleniX As Double = x.Min
		If OsunoveOddeleniX <> 0 Then
			For i As Integer = 0 To i_max
				x(i) -= OsunoveOddeleniX
			Next
		End If
		Dim OsunoveOddeleniY As Double = y.Min
		If OsunoveOddeleniY <> 0 Then
			For i As Integer = 0 To i_max
				y(i) -= OsunoveOddeleniY
			Next
		End If

		If x(0) <> x(i_max) AndAlso y(0) <> y(i_max) Then
			Dim listY As List(Of Double)
			listY = x.ToList
			listY.Add(x(0))
			ReDim x(listY.Count - 1)
			x = listY.ToArray
			listY = y.ToList
			listY.Add(y(0))
			ReDim y(listY.Count - 1)
			y = listY.ToArray
		End If
	End Sub

	Private Function AreaOfPolygon(ByRef x() As Double, ByRef y() As Double) As Double
		Dim Suma As Double = 0
		' Fan of triangles from vertex 0. In a closed list the last triangle ends on vertex 0
		' again and adds nothing. The square (0,0),(1,0),(1,1),(0,1) gives 1 + 1 = 2, halved
		' to area 1, positive because it runs anticlockwise.
		For i As Integer = 1 To x.Length - 2
			Dim segArea As Double = Area2(x(0), y(0), x(i), y(i), x(i + 1), y(i + 1))
			Suma += segArea
		Next

		Return Suma / 2
	End Function
	Private Function Area2(ax As Double, ay As Double, bx As Double, by As Double, cx As Double, cy As Double) As Double
		' Cross product of AB and AC, equal to twice the signed area of triangle ABC. It is
		' positive when C lies to the left of AB.
		Return (bx - ax) * (cy - ay) - (cx - ax) * (by - ay)
	End Function


End Class
