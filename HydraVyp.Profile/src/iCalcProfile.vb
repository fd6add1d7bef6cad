''' <summary>
''' Every member returns a Boolean and passes its results back through ByRef parameters.
''' </summary>
Friend Interface iCalcProfile

    ''' <summary>
    ''' Vraci prurez S a omocenou cast R
    ''' </summary>
    ''' <param name="S">Prurez</param>
    ''' <param name="R">Omocena cast</param>
    Function ProfileCharacteristics_Capacity_GetValues(ByRef S As Double, ByRef R As Double) As Boolean

    ''' <summary>
    ''' Vraci vsechny charakteristiky profilu
    ''' </summary>
    ''' <param name="MinStep">Cislo udavajici, o kolik milimetru se profil obsahu</param>
    ''' <param name="H">Plnici vysky profilu</param>
    ''' <param name="W">Sirky hladiny</param>
    ''' <param name="S">Prurezy</param>
    ''' <param name="P">Omocene obvody</param>
    ''' <param name="R">Hydraulicke polomery</param>
    Function ProfileCharacteristics_GetAllCurves(ByRef H() As Double, ByRef W() As Double, ByRef S() As Double,
                                                 ByRef P() As Double, ByRef R() As Double, Optional ByVal MinStep As Double = -1) As Boolean

    ''' <summary>
    ''' Vraci hydraulicke charakteristiky neuspor. rovnom. proudeni pri zadanem spadu (resp. hydraulickem sklonu)
    ''' </summary>
    ''' <param name="MinStep">Cislo udavajici, o kolik milimetru se profil obsahu</param>
    ''' <param name="H">Vystupni pole vysek iterace</param>
    ''' <param name="V">Vystupni pole rychlosti iterace</param>
    ''' <param name="Q">Vystupni pole prutoku iterace</param>
    Function HydraulicCharacteristics_GetAllCurves(ByVal slope As Double, ByRef H() As Double, ByRef V() As Double, ByRef Q() As Double,
                                                   Optional ByVal MinStep As Double = -1) As Boolean

    ''' <summary>
    ''' Vraci hydraulicke charakteristiky neuspor. rovnom. proudeni pri zadanem spadu (resp. hydraulickem sklonu)
    ''' </summary>
    ''' <param name="V">Vystupni pole rychlosti iterace</param>
    ''' <param name="Q">Vystupni pole prutoku iterace</param>
    ''' <remarks>
    ''' Pole H() musi byt serazeno tak, ze prvni hodnota H pole odpovida minimalni plnici vysce, posledni hodnota 
    ''' maximalni plnici vysce a vsechny hodnoty jsou od sebe vzdalene rovnomerne prislusnym krokem.
    ''' </remarks>
    Function HydraulicCharacteristics_GetAllCurves_ByWaterDepth(ByVal slope As Double, ByVal H() As Double, ByRef V() As Double, ByRef Q() As Double) As Boolean

    ''' <summary>
    ''' Vrati kapacitni prutok a rychlost pri zadanem spadu (resp. hydraulickem sklonu)
    ''' </summary>
    ''' <param name="Qcap">Kapacitni prutok</param>
    ''' <param name="Vcap">Kapacitni rychlost</param>
    Function Capacity_GetValues(ByVal slope As Double, ByRef Qcap As Double, ByRef Vcap As Double) As Boolean

    ''' <summary>
    ''' Vraci kritickou vysku a rychlost pri zadanem prutoku
    ''' </summary>
    ''' <param name="Hcrit">Kriticka vyska</param>
    ''' <param name="Vcrit">Kriticka rychlost</param>
    Function CriticalFlow_GetValues(ByVal Qreal As Double, ByRef Hcrit As Double, ByRef Vcrit As Double) As Boolean

    ''' <summary>
    ''' Vraci hydraulicke veliciny pri zadanem prutoku a spadu (resp. hydraulickem sklonu)
    ''' </summary>
    ''' <param name="Hreal">Vyska</param>
    ''' <param name="Vreal">Rychlost</param>
    ''' <param name="Wreal">Sirka hladiny</param>
    ''' <param name="Sreal">Prurez</param>
    ''' <param name="Rreal">Omocena cast</param>
    Function UniformFlow_GetValuesByFlowAndSlope(ByVal slope As Double, ByVal Qreal As Double,
                                                 ByRef Hreal As Double, ByRef Vreal As Double,
                                                 ByRef Wreal As Double, ByRef Sreal As Double,
                                                 ByRef Rreal As Double) As Boolean

    ''' <summary>
    ''' Vraci hydraulicke veliciny pri zadane vysce a spadu (resp. hydraulickem sklonu)
    ''' </summary>
    ''' <param name="Qreal">Prutok</param>
    ''' <param name="Vreal">Rychlost</param>
    ''' <param name="Wreal">Sirka hladiny</param>
    ''' <param name="Sreal">Prurez</param>
    ''' <param name="Rreal">Omocena cast</param>
    Function UniformFlow_GetValuesByWaterDepthAndSlope(ByVal slope As Double, ByVal Hreal As Double,
                                                       ByRef Qreal As Double, ByRef Vreal As Double,
                                                       ByRef Wreal As Double, ByRef Sreal As Double,
                                                       ByRef Rreal As Double) As Boolean

    ''' <summary>
    ''' Vraci hydraulicke veliciny pri zadanem prutoku a vysce
    ''' </summary>
    ''' <param name="Vreal">Rychlost</param>
    ''' <param name="Wreal">Sirka hladiny</param>
    ''' <param name="Sreal">Prurez</param>
    ''' <param name="Rreal">Omocena cast</param>
    Function UniformFlow_GetValuesByFlowAndWaterDepth(ByVal Qreal As Double, ByVal Hreal As Double,
                                                      ByRef Vreal As Double, ByRef Wreal As Double,
                                                      ByRef Sreal As Double, ByRef Rreal As Double) As Boolean
    ''' <summary>
    ''' Vrati drsnostni koeficient pri zadane vysce, prutoku a hydraulickem sklonu
    ''' </summary>
    ''' <param name="RoughCoeff">Drsnostni koeficient</param>
    Function UniformFlow_Calibration_GetRoughness(ByVal slope As Double, ByVal Qreal As Double, ByVal Hreal As Double,
                                                  ByRef RoughCoeff As Double) As Boolean
    ''' <summary>
    ''' Vrati drsnostni koeficient pri zadanem hydraulickem sklonu a kalibracnich datech
    ''' </summary>
    ''' <param name="Qreal">Prutok</param>
    ''' <param name="Hreal">Vyska</param>
    ''' <param name="RoughCoeff">Drsnostni koeficient</param>
    Function UniformFlow_Calibration_GetRoughness(ByVal slope As Double, ByVal Qreal() As Double, ByVal Hreal() As Double,
                                                  ByRef RoughCoeff() As Double) As Boolean

    ''' <summary>
    ''' Vraci hydraulicke veliciny pri zadanem prutoku a delce
    ''' </summary>
    ''' <param name="hm">Tlakova ztrata mistni</param>
    ''' <param name="hf">Tlakova ztrata delkova</param>
    Function PressureFlow_GetValuesByFlowAndLength(ByVal length As Double, ByVal Qreal As Double, ByVal V_in As Double,
                                                   ByRef hv_in As Double, ByRef V_out As Double, ByRef hv_out As Double,
                                                   ByRef hm As Double, ByRef hf As Double) As Boolean

    ''' <summary>
    ''' Vraci hydraulicke veliciny pri zadanem spadu (resp. hydraulickem sklonu), delce a vychozi a vystupni hladine
    ''' </summary>
    ''' <param name="Q">Prutok</param>
    Function GetValuesByWaterDepthAndSlopeAndLength(ByVal slope As Double, ByVal length As Double, ByVal H_in As Double,
                                                    ByVal H_out As Double, ByVal V_in As Double, ByRef hv_in As Double, ByRef Q As Double,
                                                    ByRef V_out As Double, ByRef hv_out As Double, ByRef hm As Double, ByRef hf As Double) As Boolean

End Interface
