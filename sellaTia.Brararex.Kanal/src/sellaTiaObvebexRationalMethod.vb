' Sizes and checks a drainage network by the rational method. Settings come from the first row of
' the rm_settings table and rain curves from a block rain XML file, and a per-minute intensity
' curve is fitted from the chosen block rain. RationalMethodComputation prepares the module state:
' the intensity curve rm_idf, the reduced design duration, the hourly variation coefficient and,
' for runoff method 2, the flow-diagram dictionaries and the text writer. It also fills the local
' rm_d_ columns of nodes and pipes, then calls GlobalOverSystemRecomputeOrder. The Friend routines
' UpdateSummaryRationalMethod_DictionaryOfNode, UpdateSummaryRationalMethod_DictionaryOfLink and
' ComputeSummaryRationalMethod_OverLink read that state, so they depend on that preparation having
' run first. Totals travel downstream in the rm_ columns of feature rows: a node sums its upstream
' links, its totals are split over its outflow links, and each pipe adds its own area, inhabitants
' and travel time.
Imports sellaTia.Common
Imports sellaTia.TypeLib

Friend Module sellaTiaObvebexRationalMethod
    ''' <summary>
    ''' Intensity curve read by GetIntensityByTransferTime, with X a duration in minutes and Y an
    ''' intensity. RationalMethodComputation rebuilds it on every run as 180 points for minutes 1 to
    ''' 180. For runoff method 1 it is then replaced by the reduced curve, whose X values are
    ''' shortened durations.
    ''' </summary>
    Private rm_idf As List(Of PointF)
    ''' <summary>
    ''' Set by GetReducedDurationIntensityCurve when a curve point's duration equals
    ''' RationalMethodDesignRainDuration. If no point matches, it keeps its previous value, which is
    ''' 0 before the first match. RunBartoskaOrSumaryMethod uses it under method 1 as the shortest
    ''' duration at which intensity is read.
    ''' </summary>
    Private rm_reduced_design_rain_duration As Double = 0
    ''' <summary>
    ''' Read once at the start of each computation. It multiplies the node dry-weather inflow
    ''' rm_d_q_spl and the per-pipe dry-weather flow, so a value of 0 wipes out those flows
    ''' entirely.
    ''' </summary>
    Private rm_hourly_water_delivery_variation_coefficient As Double = 0
    ''' <summary>
    ''' Used only when RationalMethodRunoffMethod = 2. The dictionaries are keyed by the sellaTiaID
    ''' of enabled k_usek and k_otvor links and k_uzel nodes.
    ''' </summary>
    Private rm_maslo_writer As IO.StreamWriter = Nothing
    ''' <summary>
    ''' Flow diagram of each registered link: a time-ordered list of 300-second zones with the
    ''' reduced area contributed in each. UpdateFlowDiagram grows it, and HandOverFlowDiagram and
    ''' SpreadFlowDiagrams overwrite it from node diagrams. Looking up an unregistered ID with Item
    ''' throws.
    ''' </summary>
    Private rm_maslo_link_dict_of_flow_diagram As Dictionary(Of String, List(Of structMasloFlowDiagramRecord)) = Nothing
    ''' <summary>
    ''' Flow diagram of each registered node, written by SummarizeFlowDiagrams or
    ''' HandOverFlowDiagram from the upstream links and read by SpreadFlowDiagrams to feed the
    ''' outflow links.
    ''' </summary>
    Private rm_maslo_node_dict_of_flow_diagram As Dictionary(Of String, List(Of structMasloFlowDiagramRecord)) = Nothing

#Region "SETTINGS"

    ''' <summary>
    ''' Becomes True only when a settings row exists and every read in LoadRationalMethodSettings
    ''' finished without an exception.
    ''' </summary>
    Friend boolRationalMethodSettingsLoaded As Boolean = False
    ''' <summary>
    ''' Selects the runoff routine. Values 0 and 1 go to RunBartoskaOrSumaryMethod, with 1 also
    ''' reducing the intensity curve. Value 2 runs the flow-diagram routines and writes the
    ''' _maslo.txt table. Other values compute no storm flow in pipes that are not of net type 1.
    ''' </summary>
    Friend RationalMethodRunoffMethod As Integer = 1
    ''' <summary>
    ''' Design rain duration in minutes. It is compared with curve durations and with the
    ''' accumulated flow time rm_t, which the pipe routines keep in minutes.
    ''' </summary>
    Friend RationalMethodDesignRainDuration As Integer = 15
    ''' <summary>
    ''' Maps a rain set name to a map of periodicity to (duration, intensity) points. It is created
    ''' on the first valid set and stays Nothing when the XML file is missing or empty.
    ''' </summary>
    Friend BlockRainDatabase As Dictionary(Of String, Dictionary(Of Single, List(Of PointF))) = Nothing
    Friend RationalMethodBlockRainName As String = String.Empty
    ''' <summary>
    ''' Duration-intensity points taken from the SHAPE linestring of the settings row.
    ''' RationalMethodComputation refuses to run while this is Nothing.
    ''' </summary>
    Friend RationalMethodBlockRainDefinition As List(Of PointF) = Nothing

    Friend RationalMethodCatchmentName As String = String.Empty
    Friend RationalMethodCatchmentInhabitants As Integer = 5000
    Friend RationalMethodCatchmentRunoffCoefficient As Single = 0.35
    Friend RationalMethodCatchmentStorage As Single = 0.002
    ''' <summary>
    ''' Pairs of (inhabitants, coefficient) loaded on first use. The lookup searches for a
    ''' bracketing pair between neighbouring items, so it interpolates correctly only when the
    ''' inhabitants rise with the index.
    ''' </summary>
    Friend RationalMethodListOfHourlyWaterDeliveryVariationCoefficients As List(Of PointF) = Nothing

    ''' <summary>
    ''' When True, a chamber that splits flow also splits rm_q_max and rm_dn_max by each link's flow
    ''' share. When False, every outflow link gets the node's full values.
    ''' </summary>
    Friend RationalMethodDesignSettings_DistributionChamber_DivideQMaxDNMax As Boolean = True
    ''' <summary>
    ''' When True, a node with more than one upstream link, all of them at least
    ''' RationalMethodConnectionChamberInflowDNSize in rm_dn_max, steps its rm_dn_max up to the next
    ''' profile size.
    ''' </summary>
    Friend RationalMethodDesignSettings_ConnectionChamber_IncreaseDNmax As Boolean = True
    Friend RationalMethodConnectionChamberInflowDNSize As Single = 0.4

    ''' <summary>
    ''' Copies each non-null column of the first rm_settings row over the defaults, so null columns
    ''' keep the current values. If a column is missing, Item throws, the catch logs the error and
    ''' the loaded flag stays False. Nothing happens when the table is empty.
    ''' </summary>
    Friend Sub LoadRationalMethodSettings()
        Try
            If sellaTiaService.Table("rm_settings").DataTable.Rows.Count > 0 Then
                With sellaTiaService.Table("rm_settings").DataTable.Rows.Item(0)
                    If .Item("nazev_obce").GetType IsNot GetType(DBNull) Then RationalMethodCatchmentName = CStr(.Item("nazev_obce"))
                    If .Item("obyvatel").GetType IsNot GetType(DBNull) Then RationalMethodCatchmentInhabitants = CInt(.Item("obyvatel"))
                    If .Item("metoda").GetType IsNot GetType(DBNull) Then RationalMethodRunoffMethod = CInt(.Item("metoda"))
                    If .Item("doba_trvani").GetType IsNot GetType(DBNull) Then RationalMethodDesignRainDuration = CInt(.Item("doba_trvani"))
                    If .Item("kf").GetType IsNot GetType(DBNull) Then RationalMethodCatchmentRunoffCoefficient = CSng(.Item("kf"))
                    If .Item("retence").GetType IsNot GetType(DBNull) Then RationalMethodCatchmentStorage = CSng(.Item("retence"))
                    If .Item("nazev_deste").GetType IsNot GetType(DBNull) Then RationalMethodBlockRainName = CStr(.Item("nazev_deste"))
                    ' SHAPE holds a WKB geometry. Only a linestring is accepted, and each vertex
                    ' becomes one (duration, intensity) point. Any other geometry leaves the
                    ' previous definition unchanged.
                    If .Item("SHAPE").GetType IsNot GetType(DBNull) Then
                        Dim bytWKBPolyline() As Byte = .Item("SHAPE")
                        Dim dblGeomX() As Double = Nothing, dblGeomY() As Double = Nothing
                        Dim enPrvek As enumWKBGeometry = CommonData.GetWKBObjectFromByteArray(dblGeomX, dblGeomY, bytWKBPolyline)
                        If enPrvek = enumWKBGeometry.WKBLineString Then
                            ' A fresh list is built on every load, so points from an earlier load
                            ' are not mixed in.
                            RationalMethodBlockRainDefinition = New List(Of PointF)
                            For i As Integer = 0 To dblGeomX.Length - 1
                                RationalMethodBlockRainDefinition.Add(New PointF(dblGeomX(i), dblGeomY(i)))
                            Next
                        End If
                    End If
                End With
                boolRationalMethodSettingsLoaded = True
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMain:LoadRationalMethodSettings", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes to row 0, adding a new row first when the table is empty, so the table never holds
    ''' more than the one row this code reads back.
    ''' </summary>
    Friend Sub SaveRationalMethodSettings()
        Try
            If sellaTiaService.Table("rm_settings").DataTable.Rows.Count = 0 Then
                Dim dtRow As DataRow = sellaTiaService.Table("rm_settings").DataTable.NewRow
                SaveRationalMethodSettings_PrivatePart(dtRow)
                sellaTiaService.Table("rm_settings").DataTable.Rows.Add(dtRow)
            Else
                SaveRationalMethodSettings_PrivatePart(sellaTiaService.Table("rm_settings").DataTable.Rows.Item(0))
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexMain:SaveRationalMethodSettings", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes six columns only. The rain name nazev_deste and the SHAPE geometry keep whatever the
    ''' row already holds.
    ''' </summary>
    Private Sub SaveRationalMethodSettings_PrivatePart(ByRef row As DataRow)
        With row
            .Item("nazev_obce") = RationalMethodCatchmentName
            .Item("obyvatel") = RationalMethodCatchmentInhabitants
            .Item("metoda") = RationalMethodRunoffMethod
            .Item("doba_trvani") = RationalMethodDesignRainDuration
            .Item("kf") = RationalMethodCatchmentRunoffCoefficient
            .Item("retence") = RationalMethodCatchmentStorage
        End With
    End Sub

#End Region

#Region "METHOD DOSTUP K BLOCK RAIN DATABASE"

    ''' <summary>
    ''' Reads BlockRainDatabase.xml from a fixed folder under the user's Personal folder. A missing
    ''' file, or a root element not named database, leaves BlockRainDatabase unchanged. Each
    ''' block_rain_set element is parsed, and sets that yield no data are skipped. Sets are added to
    ''' any dictionary already present, so a name that is already a key makes Add throw and ends the
    ''' load through the catch.
    ''' </summary>
    Public Sub LoadBlockRainDatabase()
        Try
            Dim strSettingsFolderName As String = My.Computer.FileSystem.CombinePath(System.Environment.GetFolderPath(Environment.SpecialFolder.Personal), "BraraRex 4.x")
            strSettingsFolderName = My.Computer.FileSystem.CombinePath(strSettingsFolderName, "RationalMethod")
            Dim strBlockRainDatabaseFileName As String = My.Computer.FileSystem.CombinePath(strSettingsFolderName, "BlockRainDatabase.xml")
            If My.Computer.FileSystem.FileExists(strBlockRainDatabaseFileName) Then
                Dim newXML As New Xml.XmlDocument
                ' With no resolver, external DTDs and entities referenced by the file are not
                ' fetched while loading.
                newXML.XmlResolver = Nothing
                newXML.Load(strBlockRainDatabaseFileName)
                Dim rootElement As Xml.XmlNode = newXML.DocumentElement
                If String.Equals(rootElement.Name, "database") Then
                    Dim br_Sets As Xml.XmlNodeList = rootElement.SelectNodes("block_rain_set")
                    If br_Sets IsNot Nothing AndAlso br_Sets.Count > 0 Then
                        Dim dict_block_rain_set As Dictionary(Of Single, List(Of PointF)) = Nothing
                        With br_Sets
                            Dim i_last As Integer = .Count - 1
                            Dim iPercent As Integer = 0
                            For i As Integer = 0 To i_last
                                ' Progress is reported before each set is parsed. With 4 sets the
                                ' values are 0, 25, 50 and 75, so 100 is never sent from here.
                                iPercent = CInt((100 * i) / (i_last + 1))
                                sellaTiaService.ProgressValue(iPercent)
                                dict_block_rain_set = GetFromElemet_BlockRainSet(.Item(i))
                                If dict_block_rain_set IsNot Nothing Then
                                    If BlockRainDatabase Is Nothing Then BlockRainDatabase = New Dictionary(Of String, Dictionary(Of Single, List(Of PointF)))
                                    BlockRainDatabase.Add(sellaTiaObvebexSXML.GetElementAttributeValue(.Item(i), "name"), dict_block_rain_set)
                                End If
                            Next
                        End With
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:LoadBlockRainDatabase", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds periodicity to curve entries from the periodicity children of one block_rain_set. An
    ''' entry is kept only when its duration list is non-empty and its value attribute parses as a
    ''' Single. The result is Nothing when no entry survives. A repeated periodicity value makes Add
    ''' throw, and the whole set then returns Nothing.
    ''' </summary>
    Private Function GetFromElemet_BlockRainSet(ByVal root As Xml.XmlNode) As Dictionary(Of Single, List(Of PointF))
        Try
            Dim nodePeriodicity As Xml.XmlNodeList = root.SelectNodes("periodicity")
            If nodePeriodicity IsNot Nothing AndAlso nodePeriodicity.Count > 0 Then
                Dim dict_block_rain_set As Dictionary(Of Single, List(Of PointF)) = Nothing
                Dim list As List(Of PointF) = Nothing
                Dim sngPeriodicityValue As Single = Int32.MaxValue
                With nodePeriodicity
                    For i As Integer = 0 To .Count - 1
                        list = GetFromElemet_ListOfBlockRainDurationIntensityPair(.Item(i))
                        If list IsNot Nothing Then
                            sngPeriodicityValue = Int32.MaxValue
                            If Single.TryParse(StringToNumber(sellaTiaObvebexSXML.GetElementAttributeValue(.Item(i), "value")), sngPeriodicityValue) Then
                                If dict_block_rain_set Is Nothing Then dict_block_rain_set = New Dictionary(Of Single, List(Of PointF))
                                dict_block_rain_set.Add(sngPeriodicityValue, list)
                            End If
                        End If
                    Next
                End With
                Return dict_block_rain_set
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:GetFromElemet_BlockRainSet", ex, "")
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the (duration, intensity) points of one periodicity element in document order,
    ''' without sorting. A duration element is kept only when its value attribute parses as X and
    ''' its inner text parses as Y.
    ''' </summary>
    Private Function GetFromElemet_ListOfBlockRainDurationIntensityPair(ByVal root As Xml.XmlNode) As List(Of PointF)
        Try
            Dim nodeDuration As Xml.XmlNodeList = root.SelectNodes("duration")
            If nodeDuration IsNot Nothing AndAlso nodeDuration.Count > 0 Then
                Dim list As List(Of PointF) = Nothing
                With nodeDuration
                    ' PointF is a structure, so each Add stores a copy and reusing pnt does not
                    ' change entries already in the list.
                    Dim pnt As New PointF
                    For i As Integer = 0 To .Count - 1
                        If Single.TryParse(StringToNumber(sellaTiaObvebexSXML.GetElementAttributeValue(.Item(i), "value")), pnt.X) Then
                            If Single.TryParse(StringToNumber(.Item(i).InnerText), pnt.Y) Then
                                If list Is Nothing Then list = New List(Of PointF)
                                list.Add(pnt)
                            End If
                        End If
                    Next
                End With
                Return list
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:GetFromElemet_BlockRainDurationIntensityPair", ex, "")
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Fits a per-minute curve piecewise from three consecutive points at a time. The first triple
    ''' sets all 180 minutes. Each later triple starting at point p rewrites the minutes after p's
    ''' duration up to the next point's duration, and the last triple also rewrites every minute
    ''' beyond that. Example with points at 5, 10, 15 and 20 minutes: minutes 1 to 10 come from the
    ''' first triple and minutes 11 to 180 from the second. Fewer than three points give Nothing.
    ''' </summary>
    Friend Function GetDetailedDurationIntensityCurve(ByVal dip As List(Of PointF)) As List(Of PointF)
        Try
            If dip IsNot Nothing AndAlso dip.Count > 2 Then
                Dim list As List(Of PointF) = GetDetailedDurationIntensityCurve(dip(0), dip(1), dip(2))
                If dip.Count > 3 Then
                    Dim pnt As New PointF
                    Dim i_count As Integer = list.Count
                    Dim list_temp As List(Of PointF) = Nothing
                    With dip
                        Dim i_last As Integer = .Count - 3
                        For i_piece As Integer = 1 To i_last
                            list_temp = GetDetailedDurationIntensityCurve(dip(i_piece), dip(i_piece + 1), dip(i_piece + 2))
                            ' Each triple normally yields the same 180 points. A Nothing result
                            ' from a failed fit is skipped, and those minutes keep the earlier
                            ' values.
                            If list_temp IsNot Nothing AndAlso list_temp.Count = i_count Then
                                For i As Integer = 0 To i_count - 1
                                    If dip(i_piece).X < list_temp(i).X Then
                                        If list_temp(i).X <= dip(i_piece + 1).X Then
                                            pnt = list(i)
                                            pnt.Y = list_temp(i).Y
                                            list(i) = pnt
                                        ElseIf i_piece = i_last Then
                                            pnt = list(i)
                                            pnt.Y = list_temp(i).Y
                                            list(i) = pnt
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    End With
                End If
                Return list
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:GetDetailedDurationIntensityCurve:List(Of PointF)", ex, "")
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Fits i(t) = PP / (t + RR)^NN through the three points, using a = i3/i1 and k = i2/i1. NN
    ''' comes from bisection. RR solves k^(1/NN) = (t1 + RR) / (t2 + RR), and PP = i1 * |t1 +
    ''' RR|^NN. When the first two intensities are equal (k = 1), the curve is flat at the first
    ''' intensity. The result has one point per minute from 1 to 180.
    ''' </summary>
    Friend Function GetDetailedDurationIntensityCurve(ByVal dip01 As PointF, ByVal dip02 As PointF, ByVal dip03 As PointF) As List(Of PointF)
        Try
            Dim bFlat As Boolean = False
            Dim PP As Double = 0
            Dim RR As Double = 0
            Dim NN As Double = 0

            Dim a As Double = 0
            Dim k As Double = 0

            ' With a zero or negative first intensity, a and k stay 0, which makes k^(1/NN) equal
            ' to 0, RR equal to -t1 and PP equal to 0, so every minute gets intensity 0.
            If dip01.Y > 0 Then
                a = (dip03.Y / dip01.Y)
                k = (dip02.Y / dip01.Y)
            End If

            GetReinholdsExponent(NN, dip01, dip02, a, k)
            ' NN always comes back between 0.3 and 1.5, so the flat case is chosen only when k
            ' equals 1.
            If NN > 0 AndAlso k <> 1 Then
                RR = ((dip02.X * (k ^ (1 / NN))) - dip01.X) / (1 - (k ^ (1 / NN)))
                PP = dip01.Y * (Math.Abs(dip01.X + RR) ^ NN)
                bFlat = False
            Else
                bFlat = True
            End If

            'calculate i values for every minute
            Dim list As New List(Of PointF)
            Dim t_zap As Integer = 1 ' 1 min
            Dim t_zap_long As Double = 0

            Dim i_hlp As PointF
            Dim imerne As Double = 0
            Do
                i_hlp = New PointF(t_zap, 0)
                If bFlat = False Then
                    t_zap_long = t_zap
                    ' Raising a negative base to a fractional power gives NaN in .NET, so the
                    ' absolute value of t + RR is used when the sum is negative.
                    If t_zap_long + RR < 0 Then
                        imerne = Math.Abs(t_zap_long + RR) ^ NN
                        ' When t + RR is exactly 0 the power is 0, and the minute keeps intensity
                        ' 0 instead of dividing by zero. Example: PP = 1000, RR = 5, NN = 1 gives
                        ' 1000 / 10 = 100 at minute 5.
                        If imerne <> 0 Then i_hlp.Y = PP / imerne
                    Else
                        imerne = (t_zap_long + RR) ^ NN
                        If imerne <> 0 Then i_hlp.Y = PP / imerne
                    End If
                Else
                    i_hlp.Y = dip01.Y
                End If
                list.Add(i_hlp)
                t_zap += 1
            Loop While t_zap <= 180

            Return list
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:GetDetailedDurationIntensityCurve", ex, "")
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Bisection on the interval [0.3, 1.5], keeping the half where
    ''' ReinholdsExponentSupportFunction changes sign relative to the left end. The loop stops when
    ''' the width is at most 1e-5, which takes about 18 passes because 1.2 / 2^17 is below that
    ''' width. NN is the last midpoint. If no sign change exists, the left end keeps moving up and
    ''' NN approaches 1.5.
    ''' </summary>
    Private Sub GetReinholdsExponent(ByRef NN As Double, ByVal dip01 As PointF, ByVal dip02 As PointF, ByVal a As Double, ByVal k As Double)
        Dim accur As Double = 0.00001 'presnost
        Dim xa As Double = 0.3
        Dim xb As Double = 1.5
        Dim i_zaznamu As Integer = 0

        Do
            i_zaznamu += 1
            NN = (xa + xb) / 2
            If (Math.Abs(xb - xa) - accur) <= 0 Then Exit Do

            ' A product of 0 or less means a root lies between xa and the midpoint, so the right
            ' end moves in. Otherwise the left end moves up to the midpoint.
            If (ReinholdsExponentSupportFunction(xa, dip01, dip02, a, k) * ReinholdsExponentSupportFunction(NN, dip01, dip02, a, k)) <= 0 Then
                xb = NN
            Else
                xa = NN
            End If
        Loop

    End Sub
    ''' <summary>
    ''' Evaluates a^(1/n) * (t2 - t1 * k^(1/n)) - t1 * k^(1/n) for a trial exponent n. Only the
    ''' first two durations enter the formula, and the third point contributes through the ratio a.
    ''' </summary>
    Private Function ReinholdsExponentSupportFunction(ByVal arg As Double, ByVal dip01 As PointF, ByVal dip02 As PointF, ByVal a As Double, ByVal k As Double) As Double
        Dim vysl As Double = dip01.X * (k ^ (1 / arg))
        vysl = ((a ^ (1 / arg)) * (dip02.X - vysl)) - vysl
        Return vysl
    End Function
    ''' <summary>
    ''' Maps each curve point (t, I) to (tz, I) and writes one table row per point to
    ''' strTextFileName. The steps are ht = I * 60 * t / 10000 in mm, then the storage term 1000 *
    ''' storage * t / (kf * ht), then tz = t - (storage term + 3.33). Example with I = 100, t = 15,
    ''' kf = 0.35 and storage 0.002: ht = 9, storage term = 30 / 3.15 = 9.52, so tz = 15 - 12.86 =
    ''' 2.14 minutes. Short durations give negative tz.
    ''' </summary>
    Friend Function GetReducedDurationIntensityCurve(ByVal idf As List(Of PointF), ByVal strTextFileName As String) As List(Of PointF)
        Try
            Dim list As New List(Of PointF)
            Dim i_last As Integer = idf.Count - 1
            Dim inh As Double = 3.3333333333333335 ' 3.33 = 200/60 'v m3/cas 
            Dim max_redukovana_plocha As Double = 0
            Dim vyp_zakladni As Double = 0
            Dim zkraceni_of_duration As Double = 0

            With idf
                ' Using closes the file even when a later step throws, and the catch then makes
                ' the function return Nothing.
                Using writer As New IO.StreamWriter(strTextFileName)
                    writer.WriteLine("I[l/s/ha]" & vbTab & "t[min]" & vbTab & "ht[mm]" & vbTab & "tp+tr[min]" & vbTab & "tz[min]")
                    For id As Integer = 0 To i_last
                        'formula 20 ze stranky 115
                        vyp_zakladni = ((.Item(id).Y * 60) * .Item(id).X) / 10000
                        'formula 36 ze stranky 153
                        max_redukovana_plocha = (1000 * RationalMethodCatchmentStorage * .Item(id).X) / (RationalMethodCatchmentRunoffCoefficient * vyp_zakladni)

                        ' ht grows with t while the storage term stays near 1000 * storage / (kf *
                        ' 60 * I / 10000), so tz rises with t as long as intensity falls slowly
                        ' enough.
                        zkraceni_of_duration = .Item(id).X - (max_redukovana_plocha + inh)

                        ' The detailed curve has whole-minute durations from 1 to 180, so a design
                        ' duration in that range always matches exactly one point here.
                        If .Item(id).X = RationalMethodDesignRainDuration Then rm_reduced_design_rain_duration = zkraceni_of_duration
                        list.Add(New PointF(zkraceni_of_duration, .Item(id).Y))
                        ' Index {0} is the tab separator, and indices 1 to 5 are the columns named
                        ' in the header line.
                        writer.WriteLine(String.Format("{1:0.0#}{0}{2:0.0#}{0}{3:0.0#}{0}{4:0.0#}{0}{5:0.0#}", vbTab, .Item(id).Y, .Item(id).X, vyp_zakladni, inh + max_redukovana_plocha, zkraceni_of_duration))
                    Next
                End Using
            End With
            Return list
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:GetReducedDurationIntensityCurve", ex, "")
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the intensity at a flow time in minutes from rm_idf. Times before the first point
    ''' take the first intensity, times after the last point take the last intensity, and times in
    ''' between are linearly interpolated. Example: points (10, 150) and (11, 140) give 145 at 10.5.
    ''' Int32.MaxValue signals failure: fewer than two points, or no pair of neighbours brackets the
    ''' time.
    ''' </summary>
    Private Function GetIntensityByTransferTime(ByVal transfer_time As Double) As Double
        If rm_idf IsNot Nothing AndAlso rm_idf.Count > 1 Then
            With rm_idf
                Dim i As Integer = .Count - 1
                If transfer_time <= .Item(0).X Then Return .Item(0).Y
                If .Item(i).X <= transfer_time Then Return .Item(i).Y
                i -= 1
                For ii As Integer = 0 To i
                    If .Item(ii).X = transfer_time Then
                        Return .Item(ii).Y
                    ElseIf .Item(ii).X < transfer_time AndAlso transfer_time < .Item(ii + 1).X Then
                        Return LinearInterpolation(.Item(ii).X, .Item(ii).Y, .Item(ii + 1).X, .Item(ii + 1).Y, transfer_time)
                    End If
                Next
            End With
        End If
        Return Int32.MaxValue
    End Function

#End Region

#Region "VARIATION COEFFICIENT"

    ''' <summary>
    ''' Appends every item element under hourly_water_delivery_variation_coefficient whose
    ''' inhabitants attribute and inner text both parse. A missing file leaves the list Nothing, so
    ''' GetHourlyWaterDeliveryVariationCoefficient tries the load again on each call.
    ''' </summary>
    Private Sub LoadVariationCoeffitients()
        Try
            Dim strSettingsFolderName As String = My.Computer.FileSystem.CombinePath(System.Environment.GetFolderPath(Environment.SpecialFolder.Personal), "BraraRex 4.x")
            strSettingsFolderName = My.Computer.FileSystem.CombinePath(strSettingsFolderName, "RationalMethod")
            Dim strVariationCoefficientFileName As String = My.Computer.FileSystem.CombinePath(strSettingsFolderName, "VariationCoefficient.xml")
            If My.Computer.FileSystem.FileExists(strVariationCoefficientFileName) Then
                Dim newXML As New Xml.XmlDocument
                newXML.XmlResolver = Nothing
                newXML.Load(strVariationCoefficientFileName)
                Dim nRiseGraph As Xml.XmlNode = newXML.DocumentElement.SelectSingleNode("hourly_water_delivery_variation_coefficient")

                If nRiseGraph IsNot Nothing Then
                    Dim nItem As Xml.XmlNodeList = nRiseGraph.SelectNodes("item")
                    If nItem IsNot Nothing AndAlso nItem.Count > 0 Then
                        With nItem
                            For i As Integer = 0 To .Count - 1
                                Dim pnt As New PointF
                                If Single.TryParse(StringToNumber(sellaTiaObvebexSXML.GetElementAttributeValue(.Item(i), "inhabitants")), pnt.X) Then
                                    If Single.TryParse(StringToNumber(.Item(i).InnerText), pnt.Y) Then
                                        If RationalMethodListOfHourlyWaterDeliveryVariationCoefficients Is Nothing Then RationalMethodListOfHourlyWaterDeliveryVariationCoefficients = New List(Of PointF)
                                        RationalMethodListOfHourlyWaterDeliveryVariationCoefficients.Add(pnt)
                                    End If
                                End If
                            Next
                        End With
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:LoadVariationCoeffitients", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Interpolates the coefficient for RationalMethodCatchmentInhabitants. Counts at or below the
    ''' first item take its value, and counts at or above the last take the last value. Example:
    ''' items (1000, 2.0) and (5000, 1.5) give 1.75 for 3000 inhabitants. It returns 0 when there is
    ''' no list, when no pair brackets the count, or when an exception occurs.
    ''' </summary>
    Friend Function GetHourlyWaterDeliveryVariationCoefficient() As Double
        Try
            If RationalMethodListOfHourlyWaterDeliveryVariationCoefficients Is Nothing Then LoadVariationCoeffitients()
            If RationalMethodListOfHourlyWaterDeliveryVariationCoefficients IsNot Nothing Then
                With RationalMethodListOfHourlyWaterDeliveryVariationCoefficients
                    If RationalMethodCatchmentInhabitants <= .Item(0).X Then
                        Return .Item(0).Y
                    Else
                        Dim i As Integer = .Count - 1
                        If RationalMethodCatchmentInhabitants >= .Item(i).X Then
                            Return .Item(i).Y
                        Else
                            i -= 1
                            For ii As Integer = 0 To i
                                If .Item(ii).X = RationalMethodCatchmentInhabitants Then
                                    Return .Item(ii).Y
                                ElseIf .Item(ii).X < RationalMethodCatchmentInhabitants AndAlso RationalMethodCatchmentInhabitants < .Item(ii + 1).X Then
                                    Dim hlp_dh As Double = LinearInterpolation(.Item(ii).X, .Item(ii).Y, .Item(ii + 1).X, .Item(ii + 1).Y, RationalMethodCatchmentInhabitants)
                                    ' Int32.MaxValue from LinearInterpolation is treated as a
                                    ' failed interpolation, which ends the search and falls
                                    ' through to the 0 result.
                                    If hlp_dh = Int32.MaxValue Then Exit For
                                    Return hlp_dh
                                End If
                            Next
                        End If
                    End If
                End With
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:GetHourlyWaterDeliveryVariationCoefficient", ex, "")
        End Try
        Return 0
    End Function

#End Region

#Region "RATIONAL METHOD COMPUTATION"

    ''' <summary>
    ''' Runs the whole computation in a fixed order: variation coefficient, local node and pipe
    ''' data, column checks, intensity curve and its file, flow-diagram setup for method 2, then
    ''' GlobalOverSystemRecomputeOrder, closing the writer and redrawing. It returns the recompute
    ''' result, or 0 when the block rain is missing or any step throws.
    ''' </summary>
    Friend Function RationalMethodComputation() As Integer
        Dim iResult As Integer = 0
        Try
            If RationalMethodBlockRainDefinition IsNot Nothing Then
                ' Must come before LocallyConnectedData_Nodes, which multiplies node dry-weather
                ' inflow by this value.
                rm_hourly_water_delivery_variation_coefficient = GetHourlyWaterDeliveryVariationCoefficient()
                '1. Locally connected data
                LocallyConnectedData_Nodes()
                ' Pipes get their local inhabitants, demand and areas here, before any summation
                ' reads them.
                LocallyConnectedData_Pipes()
                '2. check attributes
                sellaTiaObvebexAttributes.CheckWeirColumnsExist(10)
                ' The argument 10 is passed unchanged to the column checks.
                sellaTiaObvebexAttributes.CheckPumpColumnsExist(10)
                '3. idf with dll - je prevedena do matematicke reprezentace
                'idf curve - idf(i).x = duration, idf(i).y = intensity
                '2015.09.10
                'nejdriv se udela detailni idf upravena tak, ze idf(i).x = i, a idf(i).y = intensity, kde i=1 až i=180 (po minute 180 minut)
                rm_idf = GetDetailedDurationIntensityCurve(RationalMethodBlockRainDefinition)
                ' The _idf.txt file is written on every run, either as the reduced table or as the
                ' per-minute curve.
                Dim strFileName As String = GetNewFileByGetProjectDirectoryAndName("_idf.txt")
                ' Only method 1 replaces rm_idf with the reduced curve. Methods 0 and 2 read
                ' intensities from the 180-point per-minute curve.
                If RationalMethodRunoffMethod = 1 Then
                    'for BARTOSKA and SUMARY method compute reduced idf; and save it to the file name "_idf.txt"
                    rm_idf = GetReducedDurationIntensityCurve(rm_idf, strFileName)
                Else
                    ' pokud se nejedna o BARTOSKA and SUMARY method ulozim detailni hodnoty idf curve
                    Using writer As New IO.StreamWriter(strFileName)
                        writer.WriteLine("I[l/s/ha]" & vbTab & "t[min]")
                        For pi As Integer = 0 To rm_idf.Count - 1
                            writer.WriteLine(String.Format("{1:0.0#}{0}{2:0.0#}", vbTab, rm_idf(pi).Y, rm_idf(pi).X))
                        Next
                    End Using
                End If
                '4. recompute systems with defined r. method as active (RECOMPUTE SYSTEM ORDER)
                '   je nutne udelat prevod od casu transferu na konkretni inteziu ze vzorce z_i_2, ...
                If RationalMethodRunoffMethod = 2 Then
                    ' MASLO RUNOFF special
                    If rm_maslo_link_dict_of_flow_diagram IsNot Nothing Then
                        ' The dictionaries are cleared and rebuilt from enabled features on every
                        ' run, so each run starts with empty diagrams. Add throws on a repeated
                        ' sellaTiaID, which ends the run in the catch.
                        rm_maslo_link_dict_of_flow_diagram.Clear()
                    Else
                        ' Every enabled pipe and orifice is registered with an empty list, so
                        ' RunMasloMethod and UpdateFlowDiagram always start each run from an empty
                        ' diagram.
                        rm_maslo_link_dict_of_flow_diagram = New Dictionary(Of String, List(Of structMasloFlowDiagramRecord))
                    End If
                    Dim lstEnabledFeatures As List(Of IFeature) = sellaTiaService.Table("k_usek").SelectFeatures("ENABLED=True")
                    For i As Integer = 0 To lstEnabledFeatures.Count - 1
                        rm_maslo_link_dict_of_flow_diagram.Add(lstEnabledFeatures.Item(i).sellaTiaID, New List(Of structMasloFlowDiagramRecord))
                    Next
                    lstEnabledFeatures = sellaTiaService.Table("k_otvor").SelectFeatures("ENABLED=True")
                    If lstEnabledFeatures IsNot Nothing AndAlso lstEnabledFeatures.Count > 0 Then
                        For i As Integer = 0 To lstEnabledFeatures.Count - 1
                            rm_maslo_link_dict_of_flow_diagram.Add(lstEnabledFeatures.Item(i).sellaTiaID, New List(Of structMasloFlowDiagramRecord))
                        Next
                    End If

                    If rm_maslo_node_dict_of_flow_diagram IsNot Nothing Then
                        rm_maslo_node_dict_of_flow_diagram.Clear()
                    Else
                        rm_maslo_node_dict_of_flow_diagram = New Dictionary(Of String, List(Of structMasloFlowDiagramRecord))
                    End If
                    ' Every enabled node gets an empty diagram, because SummarizeFlowDiagrams and
                    ' HandOverFlowDiagram look nodes up with Item.
                    lstEnabledFeatures = sellaTiaService.Table("k_uzel").SelectFeatures("ENABLED=True")
                    For i As Integer = 0 To lstEnabledFeatures.Count - 1
                        rm_maslo_node_dict_of_flow_diagram.Add(lstEnabledFeatures.Item(i).sellaTiaID, New List(Of structMasloFlowDiagramRecord))
                    Next

                    Dim strMasloFileName As String = GetNewFileByGetProjectDirectoryAndName("_maslo.txt")
                    ' One writer per run, shared by both RunMasloMethod routines. It is closed
                    ' after the recompute returns.
                    rm_maslo_writer = New IO.StreamWriter(strMasloFileName)
                    ' The two header lines describe the two row kinds: "average" rows come from
                    ' RunMasloMethod_ByAverage and "diagram" rows from
                    ' RunMasloMethod_ByFlowDiagram.
                    rm_maslo_writer.WriteLine("ID{0}average{0}local t[s]{0}Qstorm [m3/s]{0}Qstart [m3/s]{0}Qend [m3/s]{0}T[s]{0}A[ha]", vbTab)
                    rm_maslo_writer.WriteLine("{0}diagram{0}{0}{0}I [l/s/ha]{0}design area [ha]", vbTab)
                End If

                ' The recompute walks the network with the RationalMethod function, using the
                ' module state prepared above.
                iResult = GlobalOverSystemRecomputeOrder(enumOverSystemFunction.RationalMethod, String.Empty, String.Empty)

                If RationalMethodRunoffMethod = 2 Then
                    If rm_maslo_writer IsNot Nothing Then rm_maslo_writer.Close()
                End If
                sellaTiaService.Redraw()
            Else
                ' Without block rain points there is no intensity curve, so nothing is computed
                ' and the result stays 0.
                MessageBox.Show("RationalMethodBlockRainDefinition check failed", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:GlobalOverSystemRecomputeOrder", ex, "")
        End Try
        Return iResult
    End Function
    ''' <summary>
    ''' For each enabled node, adds up the inflows connected to it and converts each daily value to
    ''' m3/s by dividing by 86400, so 8640 becomes 0.1. Net type 1 goes to rm_d_q_spl, multiplied by
    ''' the variation coefficient. Types 2 and 3 go to rm_d_q_dest. Type -1 and any other type go to
    ''' rm_d_q_bal. Nodes without inflows get zeros, which overwrites values left by an earlier run.
    ''' </summary>
    Private Sub LocallyConnectedData_Nodes()
        Try
            'SET THE DATA : SUM AND LOCALY CONECTED NODES NODES TO ZERO TO ALL NODES
            '1. Locally connected data in nodes
            '   nodes in NE: rm_d_q_dest, rm_d_q_spl, rm_d_q_bal
            sellaTiaObvebexAttributes.CheckNodeColumnsExist(10)
            Dim inf_net_type As Integer = 0 '1 - dest, 2 - spl, -1 ~ bal
            Dim iPercent As Integer = 0 'in persent (indication)
            Dim q_dest_inf As Double = 0
            Dim q_spl_inf As Double = 0
            Dim q_bal_inf As Double = 0
            Dim inflow As Double = 0
            '   get NODES layer
            Dim lstNodes As List(Of IFeature) = Nothing
            Dim lstNodeInflows As New List(Of IFeature)

            lstNodes = sellaTiaService.Table("k_uzel").SelectFeatures("ENABLED=True")
            With lstNodes
                Dim iLast As Integer = .Count - 1
                sellaTiaService.ProgressValue(iPercent)
                For i As Integer = 0 To iLast
                    q_dest_inf = 0 : q_spl_inf = 0 : q_bal_inf = 0

                    lstNodeInflows = unEdObvebexFindSelect.GetNodeConnectedNodeInflows(.Item(i))
                    If lstNodeInflows IsNot Nothing AndAlso lstNodeInflows.Count > 0 Then
                        For ii As Integer = 0 To lstNodeInflows.Count - 1
                            inflow = sellaTiaObvebexAttributes.GetNodeInflowValue(lstNodeInflows.Item(ii))
                            ' Int32.MaxValue marks a missing inflow value, which counts as 0.
                            If inflow = Int32.MaxValue Then
                                inflow = 0
                            Else
                                inflow = inflow / 86400 'm3/s
                            End If
                            inf_net_type = sellaTiaObvebexAttributes.GetNodeInflowNetType(lstNodeInflows.Item(ii))
                            If inf_net_type = -1 Then
                                q_bal_inf += inflow
                            ElseIf inf_net_type = 1 Then
                                q_spl_inf += inflow
                            ElseIf inf_net_type = 2 OrElse inf_net_type = 3 Then
                                q_dest_inf += inflow
                            Else
                                q_bal_inf += inflow
                            End If
                        Next
                    End If
                    ' Storm inflow rm_d_q_dest is stored as given. Only the spl part is scaled by
                    ' the hourly coefficient.
                    .Item(i).DataRow.Item("rm_d_q_dest") = q_dest_inf
                    .Item(i).DataRow.Item("rm_d_q_spl") = q_spl_inf * rm_hourly_water_delivery_variation_coefficient
                    .Item(i).DataRow.Item("rm_d_q_bal") = q_bal_inf

                    iPercent = CInt(100 * i / (iLast + 1))
                    sellaTiaService.ProgressValue(iPercent)
                Next
            End With
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:LocallyConnectedData_Nodes", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Clears the local pipe columns, then spreads the dry-weather and storm data of each enabled
    ''' catchment over that catchment's pipes. Clearing first matters because each catchment writes
    ''' only its own pipes, so pipes outside every catchment would otherwise keep values from a
    ''' previous run.
    ''' </summary>
    Private Sub LocallyConnectedData_Pipes()
        Try
            'GET THE DATA : SUM AND LOCALY CONECTED DATA TO UPSTREAM PIPES
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '2. Locally connected data in pipes
            '   get Povodi layer
            sellaTiaObvebexAttributes.CheckPipeColumnsExist(10)

            'Nulovani vsech dat prvku tridy k_usek
            LocallyConnectedData_Pipes_SetDataToZero()

            Dim lstCatchments As List(Of IFeature) = sellaTiaService.Table("povodi").SelectFeatures("ENABLED=True")
            If lstCatchments IsNot Nothing AndAlso lstCatchments.Count > 0 Then
                Dim iLast As Integer = lstCatchments.Count - 1
                Dim iPercent As Integer = 0 '(indikace)

                sellaTiaService.ProgressValue(iPercent)
                For i As Integer = 0 To iLast
                    LocallyConnectedData_Pipes_DryWeatherFlow(lstCatchments.Item(i))
                    LocallyConnectedData_Pipes_StormFlow(lstCatchments.Item(i))

                    iPercent = CInt(100 * i / (iLast + 1))
                    sellaTiaService.ProgressValue(iPercent)
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:LocallyConnectedData_Pipes", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Resets the six local columns of every enabled pipe. The rm_sum_ totals are left alone, since
    ''' the summation steps overwrite them.
    ''' </summary>
    Private Sub LocallyConnectedData_Pipes_SetDataToZero()
        Try
            Dim lstAllPipes As List(Of IFeature) = sellaTiaService.Table("k_usek").SelectFeatures("ENABLED=True")
            If lstAllPipes IsNot Nothing AndAlso lstAllPipes.Count > 0 Then
                Dim iLast As Integer = lstAllPipes.Count - 1
                For i As Integer = 0 To iLast
                    lstAllPipes.Item(i).DataRow.Item("rm_d_plocha") = 0
                    lstAllPipes.Item(i).DataRow.Item("rm_d_plocha_red") = 0
                    lstAllPipes.Item(i).DataRow.Item("rm_d_obyv") = 0
                    lstAllPipes.Item(i).DataRow.Item("rm_d_potreba") = 0
                    lstAllPipes.Item(i).DataRow.Item("rm_d_q_spl") = 0
                    lstAllPipes.Item(i).DataRow.Item("rm_d_q_bal") = 0
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:LocallyConnectedData_Pipes_SetDataToZero", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Spreads the catchment's inhabitants over its pipes with c_system_odvodneni 1 or 3, in
    ''' proportion to pipe length. Example: 1200 inhabitants on pipes of 100 m and 300 m give 300
    ''' and 900. When the total length is 0, each pipe gets an equal share. Every such pipe also
    ''' receives the catchment's water demand unchanged.
    ''' </summary>
    Private Sub LocallyConnectedData_Pipes_DryWeatherFlow(ByVal povodi As IFeature)
        Try
            Dim strSQLWhereInit As String = "ENABLED=True and c_povodi='{0}' and (c_system_odvodneni=1 or c_system_odvodneni=3)"
            ' The catchment's sellaTiaID is placed inside quotes in the filter, so pipes match by
            ' that ID in c_povodi.
            Dim strSQLWhere As String = String.Format(strSQLWhereInit, povodi.sellaTiaID)
            Dim lstPipesInDryWeatherFlowCatchment As List(Of IFeature) = sellaTiaService.Table("k_usek").SelectFeatures(strSQLWhere)
            If lstPipesInDryWeatherFlowCatchment IsNot Nothing AndAlso lstPipesInDryWeatherFlowCatchment.Count > 0 Then
                Dim L As Double = 0
                Dim catchment_area As Double = sellaTiaObvebexAttributes.GetCatchmentInhabitant(povodi)
                ' A missing inhabitant count, returned as Int32.MaxValue, counts as 0.
                If catchment_area = Int32.MaxValue Then catchment_area = 0

                Dim qdest As Double = sellaTiaObvebexAttributes.GetCatchmentWaterDemand(povodi)
                If qdest = Int32.MaxValue Then qdest = 0

                Dim Lcelk As Double = 0
                With lstPipesInDryWeatherFlowCatchment
                    Dim iLast As Integer = .Count - 1
                    For i As Integer = 0 To iLast
                        L = sellaTiaObvebexAttributes.GetPipeLength(.Item(i), False)
                        ' A missing length counts as 0 m, so that pipe gets no share while the
                        ' total length is positive.
                        If L = Int32.MaxValue Then L = 0
                        Lcelk += L
                    Next
                    Dim rs_fraction As Double = 0
                    For i As Integer = 0 To iLast
                        rs_fraction = 0
                        If Lcelk <> 0 Then
                            L = sellaTiaObvebexAttributes.GetPipeLength(.Item(i), False)
                            If L = Int32.MaxValue Then L = 0
                            rs_fraction = catchment_area * (L / Lcelk)
                        Else
                            rs_fraction = catchment_area / (iLast + 1)
                        End If
                        .Item(i).DataRow.Item("rm_d_obyv") = rs_fraction 'pocet obyvatel
                        .Item(i).DataRow.Item("rm_d_potreba") = qdest '  = c_potreba_vody_obyv  l/os/den
                    Next
                End With
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:LocallyConnectedData_Pipes_DryWeatherFlow", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Spreads the catchment area over its pipes with c_system_odvodneni 2 or 3 by length share,
    ''' and multiplies each share by the runoff coefficient for the reduced area. Example: 2 ha with
    ''' a coefficient of 0.4 on pipes of 50 m and 150 m gives 0.5 and 1.5 ha, reduced to 0.2 and 0.6
    ''' ha. Pipes with value 3 receive both this and the dry-weather share.
    ''' </summary>
    Private Sub LocallyConnectedData_Pipes_StormFlow(ByVal povodi As IFeature)
        Try
            Dim strSQLWhereInit As String = "ENABLED=True and c_povodi='{0}' and (c_system_odvodneni=2 or c_system_odvodneni=3)"
            Dim strSQLWhere As String = String.Format(strSQLWhereInit, povodi.sellaTiaID)
            Dim lstPipesInDryWeatherFlowCatchment As List(Of IFeature) = sellaTiaService.Table("k_usek").SelectFeatures(strSQLWhere)
            If lstPipesInDryWeatherFlowCatchment IsNot Nothing AndAlso lstPipesInDryWeatherFlowCatchment.Count > 0 Then
                Dim L As Double = 0
                Dim catchment_area As Double = sellaTiaObvebexAttributes.GetCatchmentArea(povodi)
                If catchment_area = Int32.MaxValue Then catchment_area = 0

                Dim runoff_coeff As Double = sellaTiaObvebexAttributes.GetCatchmentRunoffCoeff(povodi)
                If runoff_coeff = Int32.MaxValue Then runoff_coeff = 0

                Dim Lcelk As Double = 0
                With lstPipesInDryWeatherFlowCatchment
                    Dim iLast As Integer = .Count - 1
                    For i As Integer = 0 To iLast
                        L = sellaTiaObvebexAttributes.GetPipeLength(.Item(i), False)
                        If L = Int32.MaxValue Then L = 0
                        Lcelk += L
                    Next
                    Dim rs_fraction As Double = 0
                    Dim rs_red_fraction As Double = 0
                    For i As Integer = 0 To iLast
                        rs_fraction = 0 : rs_red_fraction = 0
                        If Lcelk <> 0 Then
                            L = sellaTiaObvebexAttributes.GetPipeLength(.Item(i), False)
                            If L = Int32.MaxValue Then L = 0

                            rs_fraction = catchment_area * (L / Lcelk)
                            rs_red_fraction = runoff_coeff * rs_fraction
                        Else
                            rs_fraction = catchment_area / (iLast + 1)
                            rs_red_fraction = runoff_coeff * rs_fraction
                        End If
                        ' Rounding to 7 decimals trims floating noise from the length ratios
                        ' before the values are stored.
                        .Item(i).DataRow.Item("rm_d_plocha") = Math.Round(rs_fraction, 7)
                        .Item(i).DataRow.Item("rm_d_plocha_red") = Math.Round(rs_red_fraction, 7)
                    Next
                End With
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:LocallyConnectedData_Pipes_StormFlow", ex, "")
        End Try
    End Sub

#End Region

#Region "RATIONAL METHOD RECOMPUTATION STEPS"

    ''' <summary>
    ''' Holds the eleven rm_ summary values of one feature row while they are passed downstream.
    ''' Sums and flows add up along the network, while rm_t (minutes), rm_h, rm_q_max and rm_dn_max
    ''' take the largest upstream value at a node.
    ''' </summary>
    Private Structure structRationalMethodSumaryTransfer
        Public rm_sum_plocha As Double
        Public rm_sum_plocha_red As Double
        Public rm_sum_q_dest As Double
        Public rm_sum_obyv As Double
        Public rm_sum_q_spl As Double
        Public rm_sum_q_bal As Double
        Public rm_q_celk As Double
        Public rm_t As Double
        Public rm_h As Double
        Public rm_q_max As Double
        Public rm_dn_max As Double
    End Structure
    ''' <summary>
    ''' Builds a node's totals from its upstream links. Areas, inhabitants, spl and bal are summed,
    ''' and the largest time, depth, peak flow and profile size are kept. The node's own local
    ''' inflows are then added, and the node's depth and velocity come from the discharge. For
    ''' method 2 the upstream flow diagrams are also combined. Null columns on a link count as 0.
    ''' </summary>
    Friend Sub UpdateSummaryRationalMethod_DictionaryOfNode(ByVal node As IFeature, ByVal ListOfUpstreamLinks As List(Of IFeature))
        Try
            '1. GET COLUMN VALUE
            '===================
            'rm_d_q_dest, rm_d_q_spl, rm_d_q_bal
            Dim rm_d_q_dest As Double = 0
            If node.DataRow.Item("rm_d_q_dest").GetType IsNot GetType(DBNull) Then rm_d_q_dest = CDbl(node.DataRow.Item("rm_d_q_dest"))

            '2. UPDATE NODE SUMMARY VALUES
            '=============================
            'rm_sum_plocha(sum A)=0, rm_sum_plocha_red(sum Ared)=0, rm_sum_q_dest(sumQdest)=0, rm_sum_q_spl(sumQsplknih)=0, rm_sum_q_bal(sumQbal)=0, rm_q_celk(sumQcelk)=0, rm_t=0, rm_h(H)=0
            'prev setting
            Dim polovodi_rm_sum_plocha As Double = 0, polovodi_rm_sum_plocha_red As Double = 0, rm_sum_q_dest As Double = 0

            Dim rm_d_q_spl As Double = 0
            If node.DataRow.Item("rm_d_q_spl").GetType IsNot GetType(DBNull) Then rm_d_q_spl = CDbl(node.DataRow.Item("rm_d_q_spl"))

            Dim polovodi_rm_sum_obyv As Double = 0, rm_sum_q_spl As Double = 0

            Dim rm_d_q_bal As Double = 0
            If node.DataRow.Item("rm_d_q_bal").GetType IsNot GetType(DBNull) Then rm_d_q_bal = CDbl(node.DataRow.Item("rm_d_q_bal"))

            Dim rm_sum_q_bal As Double = 0
            Dim rm_q_celk As Double = 0
            Dim polovodi_rm_t As Double = 0
            Dim polovodi_rm_h As Double = 0
            Dim polovodi_rm_q_max As Double = 0
            Dim polovodi_rm_dn_max As Double = 0
            ' Minus Int32.MaxValue marks "no slope found", because any real slope is larger than
            ' it.
            Dim polovodi_sgn_slope As Double = -Int32.MaxValue
            Dim polovodi_roughness As Double = 0
            Dim dblValue As Double = 0
            Dim bConnectionChamberIncreaseDN As Boolean = False

            If ListOfUpstreamLinks IsNot Nothing AndAlso ListOfUpstreamLinks.Count > 0 Then
                ' The DN step-up needs at least two upstream links. The flag is cleared later if
                ' any link is below the size threshold. Example with a threshold of 0.4: links of
                ' 0.5 and 0.6 step 0.6 up to the next profile, while links of 0.3 and 0.6 do not.
                If ListOfUpstreamLinks.Count > 1 Then bConnectionChamberIncreaseDN = True
                For i As Integer = 0 To ListOfUpstreamLinks.Count - 1

                    If ListOfUpstreamLinks.Item(i).DataRow.Item("rm_sum_plocha").GetType IsNot GetType(DBNull) Then dblValue = CDbl(ListOfUpstreamLinks.Item(i).DataRow.Item("rm_sum_plocha")) Else dblValue = 0 'sum A
                    polovodi_rm_sum_plocha += dblValue

                    If ListOfUpstreamLinks.Item(i).DataRow.Item("rm_sum_plocha_red").GetType IsNot GetType(DBNull) Then dblValue = CDbl(ListOfUpstreamLinks.Item(i).DataRow.Item("rm_sum_plocha_red")) Else dblValue = 0 'sum Ared
                    polovodi_rm_sum_plocha_red += dblValue

                    If ListOfUpstreamLinks.Item(i).DataRow.Item("rm_sum_q_dest").GetType IsNot GetType(DBNull) Then dblValue = CDbl(ListOfUpstreamLinks.Item(i).DataRow.Item("rm_sum_q_dest")) Else dblValue = 0 'sumQdest
                    rm_sum_q_dest += dblValue

                    If ListOfUpstreamLinks.Item(i).DataRow.Item("rm_sum_obyv").GetType IsNot GetType(DBNull) Then dblValue = CDbl(ListOfUpstreamLinks.Item(i).DataRow.Item("rm_sum_obyv")) Else dblValue = 0 'sumobyvatel
                    polovodi_rm_sum_obyv += dblValue

                    If ListOfUpstreamLinks.Item(i).DataRow.Item("rm_sum_q_spl").GetType IsNot GetType(DBNull) Then dblValue = CDbl(ListOfUpstreamLinks.Item(i).DataRow.Item("rm_sum_q_spl")) Else dblValue = 0 'sumQsplk
                    rm_sum_q_spl += dblValue

                    If ListOfUpstreamLinks.Item(i).DataRow.Item("rm_sum_q_bal").GetType IsNot GetType(DBNull) Then dblValue = CDbl(ListOfUpstreamLinks.Item(i).DataRow.Item("rm_sum_q_bal")) Else dblValue = 0 'sumQbal
                    rm_sum_q_bal += dblValue

                    If ListOfUpstreamLinks.Item(i).DataRow.Item("rm_q_celk").GetType IsNot GetType(DBNull) Then dblValue = CDbl(ListOfUpstreamLinks.Item(i).DataRow.Item("rm_q_celk")) Else dblValue = 0 'sumQcelk
                    rm_q_celk += dblValue

                    If ListOfUpstreamLinks.Item(i).DataRow.Item("rm_t").GetType IsNot GetType(DBNull) Then dblValue = CDbl(ListOfUpstreamLinks.Item(i).DataRow.Item("rm_t")) Else dblValue = 0
                    If dblValue > polovodi_rm_t Then polovodi_rm_t = dblValue

                    If ListOfUpstreamLinks.Item(i).DataRow.Item("rm_h").GetType IsNot GetType(DBNull) Then dblValue = CDbl(ListOfUpstreamLinks.Item(i).DataRow.Item("rm_h")) Else dblValue = 0 'H
                    If dblValue > polovodi_rm_h Then polovodi_rm_h = dblValue

                    If ListOfUpstreamLinks.Item(i).DataRow.Item("rm_q_max").GetType IsNot GetType(DBNull) Then dblValue = CDbl(ListOfUpstreamLinks.Item(i).DataRow.Item("rm_q_max")) Else dblValue = 0 'Qmax
                    If dblValue > polovodi_rm_q_max Then polovodi_rm_q_max = dblValue

                    If ListOfUpstreamLinks.Item(i).DataRow.Item("rm_dn_max").GetType IsNot GetType(DBNull) Then dblValue = CDbl(ListOfUpstreamLinks.Item(i).DataRow.Item("rm_dn_max")) Else dblValue = 0 'DN max
                    If dblValue > polovodi_rm_dn_max Then polovodi_rm_dn_max = dblValue

                    ' dblValue still holds this link's rm_dn_max at this point, so the test
                    ' compares profile size and not slope.
                    If bConnectionChamberIncreaseDN AndAlso dblValue < RationalMethodConnectionChamberInflowDNSize Then bConnectionChamberIncreaseDN = False

                    ' Weirs are left out of the slope and roughness picks, so only pipes, orifices
                    ' and pumps set the node's hydraulic parameters.
                    If Not ListOfUpstreamLinks.Item(i).Parent.Name.Equals("k_preliv") Then
                        dblValue = sellaTiaObvebexAttributes.GetPipeSlope(ListOfUpstreamLinks.Item(i), False) 'sms/(‰)
                        If dblValue <> Int32.MaxValue Then
                            ' Slope is stored in per mille, so dividing by 1000 gives the
                            ' gradient. The steepest upstream link wins.
                            dblValue = dblValue / 1000 'sms/1
                            If dblValue > polovodi_sgn_slope Then 'MAX bas slope
                                polovodi_sgn_slope = dblValue
                            End If
                        End If

                        dblValue = sellaTiaObvebexAttributes.GetPipeRoughness(ListOfUpstreamLinks.Item(i)) 'K(mm)
                        If dblValue <> Int32.MaxValue Then
                            ' With CalculationAuthor.STOKA the roughest inflow wins.
                            ' Otherwise values below 1 keep the smallest seen, starting from 1,
                            ' and values of 1 or more keep the largest.
                            If HydraulicCalculationAuthor = CalculationAuthor.STOKA Then
                                If dblValue > polovodi_roughness Then 'MAX bas roughness
                                    polovodi_roughness = dblValue
                                End If
                            Else
                                'min
                                If dblValue < 1 Then
                                    If polovodi_roughness = 0 Then polovodi_roughness = 1
                                    If dblValue < polovodi_roughness Then polovodi_roughness = dblValue
                                Else
                                    If dblValue > polovodi_roughness Then polovodi_roughness = dblValue 'MAX bas roughness
                                End If
                            End If
                        End If
                    End If

                Next
            End If
            ' Without any usable upstream slope, a small gradient of 0.0001 is used so the node
            ' depth can still be computed.
            If polovodi_sgn_slope = -Int32.MaxValue Then polovodi_sgn_slope = 0.0001
            ' NaN marks "no roughness found" for the discharge calculation in the node.
            If polovodi_roughness = 0 Then polovodi_roughness = Double.NaN

            'NODE FINAL PART
            node.DataRow.Item("rm_sum_plocha") = polovodi_rm_sum_plocha 'sum A
            node.DataRow.Item("rm_sum_plocha_red") = polovodi_rm_sum_plocha_red 'sum Ared
            ' Upstream storm flow is summed but not carried on. The pipe step recomputes storm
            ' flow from the accumulated reduced area and intensity, so only the node's own
            ' rm_d_q_dest passes downstream here.
            rm_sum_q_dest = 0 'reset
            rm_sum_q_dest += rm_d_q_dest
            node.DataRow.Item("rm_sum_q_dest") = rm_sum_q_dest 'sumQdest
            node.DataRow.Item("rm_sum_obyv") = polovodi_rm_sum_obyv 'sum obyvatel
            rm_sum_q_spl += rm_d_q_spl
            node.DataRow.Item("rm_sum_q_spl") = rm_sum_q_spl 'sumQsplknih
            rm_sum_q_bal += rm_d_q_bal
            node.DataRow.Item("rm_sum_q_bal") = rm_sum_q_bal 'sumQbal
            ' The total is rebuilt from its three parts. The summed upstream rm_q_celk is
            ' therefore discarded, and so is any raise to rm_q_max that the upstream pipes applied
            ' to their totals.
            rm_q_celk = rm_sum_q_dest + rm_sum_q_spl + rm_sum_q_bal
            node.DataRow.Item("rm_q_celk") = rm_q_celk 'sumQcelk
            node.DataRow.Item("rm_t") = Math.Round(polovodi_rm_t, 5)
            node.DataRow.Item("rm_h") = Math.Round(polovodi_rm_h, 5)
            node.DataRow.Item("rm_q_max") = polovodi_rm_q_max 'Qmax

            ' Takes the next size after the largest upstream profile from the profile list when
            ' the connection-chamber rule applies, and the node width is updated to match.
            If bConnectionChamberIncreaseDN AndAlso RationalMethodDesignSettings_ConnectionChamber_IncreaseDNmax Then polovodi_rm_dn_max = GetNextInProfileList(polovodi_rm_dn_max, 1)
            node.DataRow.Item("rm_dn_max") = polovodi_rm_dn_max 'max DN
            sellaTiaObvebexAttributes.UpdateNodeWidth(node, polovodi_rm_dn_max, False)

            Dim rm_v As Double = 0, hlp_H As Double = 0
            ' The computed depth can only lower the stored depth, never raise it above the deepest
            ' upstream link.
            If sellaTiaObvebexCalculation.GetFlowAttributesInNode_ByDischarge(node, polovodi_sgn_slope, polovodi_roughness, rm_q_celk, rm_v, hlp_H) Then
                If hlp_H < polovodi_rm_h Then polovodi_rm_h = hlp_H
            End If
            node.DataRow.Item("rm_h") = polovodi_rm_h 'H
            node.DataRow.Item("rm_v") = rm_v
            If RationalMethodRunoffMethod = 2 Then
                If ListOfUpstreamLinks IsNot Nothing AndAlso ListOfUpstreamLinks.Count > 0 Then
                    SummarizeFlowDiagrams(node, ListOfUpstreamLinks)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:UpdateSummaryRationalMethod_DictionaryOfNode", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the node water level to the invert plus rm_h (at least 0.01 m) and finds which
    ''' downstream links receive water at that level. A pump among them takes the pump path first.
    ''' Otherwise a weir marked for design takes the weir path, and all other cases split the node
    ''' flow by link capacity.
    ''' </summary>
    Friend Sub UpdateSummaryRationalMethod_DictionaryOfLink(ByVal node As IFeature, ByVal ListOfDownstreamLinks As List(Of IFeature))
        Try
            Dim proText() As Double = Nothing
            'ListOfUpstreamLinks muze obsahovat k_usek, k_otvor, k_preliv, k_cerpadlo (nemusi vsak byt kompletni!!!)

            'node water level
            '===================================
            Dim H_n As Double = sellaTiaObvebexAttributes.GetNodeInvertLevel(node)
            If H_n = Int32.MaxValue Then H_n = 0 'podminka z duvodu propojovaci komory
            Dim rm_h As Double = 0
            If node.DataRow.Item("rm_h").GetType IsNot GetType(DBNull) Then rm_h = CDbl(node.DataRow.Item("rm_h"))

            ' A flow test at an outlet requires the level to be strictly above the outlet, so the
            ' minimum depth lets a pipe whose inlet sits at the invert still count as an outflow.
            If rm_h < 0.01 Then rm_h = 0.01
            Dim nBW As Double = H_n + rm_h 'Node Bottom of Water [m]

            ' B. compute downstream links (not weir!), nepocitaji se cerpadla a preplavacky-bez omezeni odtoku tato-se nebudou delit vodou
            '   24.6.2009
            '   rm_q_celk (ze zdroje rm_celk)
            Dim bPump As Boolean = False
            Dim bWeirToDesign As Boolean = False
            ' Sized to the number of downstream links. The outflow test fills it, and the
            ' distribution steps read it by the same index.
            Dim bIsOutflowLink() As Boolean = New Boolean(ListOfDownstreamLinks.Count - 1) {}
            ' The array argument comes back holding one water depth per downstream link, measured
            ' above that link's inlet, crest or start level.
            Dim num_of_links_to_outflow As Integer = GetNumberOfOutflowLinksByWaterLevelForRationalMethod(node, nBW, ListOfDownstreamLinks, bIsOutflowLink, proText, bPump, bWeirToDesign)

            Dim rm_q_celk As Double = 0
            If node.DataRow.Item("rm_q_celk").GetType IsNot GetType(DBNull) Then rm_q_celk = CDbl(node.DataRow.Item("rm_q_celk"))

            ' After pumping, only the flow that is not pumped is split over the other outflow
            ' links.
            If bPump Then
                rm_q_celk = UpdateSummaryRationalMethod_Pump_GetNotpumpedFlow(node, ListOfDownstreamLinks, bIsOutflowLink)
                UpdateSummaryRationalMethod_OtherLinks(node, rm_q_celk, ListOfDownstreamLinks, num_of_links_to_outflow, bIsOutflowLink, proText)
            ElseIf bWeirToDesign Then
                UpdateSummaryRationalMethod_Weir_Design(node, ListOfDownstreamLinks)
            Else
                'other links - except pump and weir
                UpdateSummaryRationalMethod_OtherLinks(node, rm_q_celk, ListOfDownstreamLinks, num_of_links_to_outflow, bIsOutflowLink, proText)
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:UpdateSummaryRationalMethod_DictionaryOfLink", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Assigns pump shares and returns the flow left for the other links. The first pump of
    ''' computation type 1 takes all node totals, zero depth, peak and size, and the function
    ''' returns 0. Otherwise the constant flows of the pumps that receive water are added up. If
    ''' they exceed the node flow, they are scaled down and nothing is left. Example: a node flow of
    ''' 0.5 with pumps of 0.6 and 0.4 gives pumped 0.3 and 0.2 and returns 0, while pumps of 0.2 and
    ''' 0.1 return 0.2.
    ''' </summary>
    Private Function UpdateSummaryRationalMethod_Pump_GetNotpumpedFlow(ByVal node As IFeature, ByVal ListOfDownstreamLinks As List(Of IFeature), ByVal bIsOutflowLink() As Boolean) As Double
        Dim rm_q_nepc_celk As Double = 0
        Try
            Dim objSumaryTransfer As structRationalMethodSumaryTransfer = GetDataSumaryTransferStructure(node)

            Dim pumpover_Qconst As Double = 0
            Dim qsum As Double = 0
            With ListOfDownstreamLinks
                For i As Integer = 0 To .Count - 1
                    'pumpovka muze byt pouze  k_cerpadlo
                    If String.Equals(.Item(i).Parent.Name, "k_cerpadlo") = True Then
                        If sellaTiaObvebexAttributes.GetPumpComputationType(.Item(i)) = 1 Then
                            'pump with constant flow
                            With .Item(i)
                                .DataRow.Item("rm_sum_plocha") = objSumaryTransfer.rm_sum_plocha
                                .DataRow.Item("rm_sum_plocha_red") = objSumaryTransfer.rm_sum_plocha_red
                                .DataRow.Item("rm_sum_q_dest") = objSumaryTransfer.rm_sum_q_dest
                                .DataRow.Item("rm_sum_obyv") = objSumaryTransfer.rm_sum_obyv
                                .DataRow.Item("rm_sum_q_spl") = objSumaryTransfer.rm_sum_q_spl
                                .DataRow.Item("rm_sum_q_bal") = objSumaryTransfer.rm_sum_q_bal
                                .DataRow.Item("rm_q_celk") = objSumaryTransfer.rm_q_celk
                                .DataRow.Item("rm_t") = objSumaryTransfer.rm_t
                                .DataRow.Item("rm_h") = 0
                                .DataRow.Item("rm_q_max") = 0
                                .DataRow.Item("rm_dn_max") = 0
                            End With
                            Return 0
                        Else
                            If bIsOutflowLink(i) = True Then
                                pumpover_Qconst = sellaTiaObvebexAttributes.GetPumpConstantFlow(.Item(i))
                                ' A missing constant flow counts as 0, so that pump takes no
                                ' share.
                                If pumpover_Qconst = Int32.MaxValue Then pumpover_Qconst = 0
                                qsum += pumpover_Qconst
                            End If
                        End If
                    End If
                Next
            End With

            Dim poz_frakce As Double = 1
            If qsum > objSumaryTransfer.rm_q_celk Then
                rm_q_nepc_celk = 0
                ' The scale factor makes the pumped flows add up exactly to the node flow.
                poz_frakce = objSumaryTransfer.rm_q_celk / qsum
            Else
                rm_q_nepc_celk = objSumaryTransfer.rm_q_celk - qsum
            End If
            Dim pumpover_fraction As Double = 0
            With ListOfDownstreamLinks
                For i As Integer = 0 To .Count - 1
                    'pumpovka muze byt pouze  k_cerpadlo
                    If String.Equals(.Item(i).Parent.Name, "k_cerpadlo") = True Then
                        If bIsOutflowLink(i) = True Then
                            pumpover_Qconst = sellaTiaObvebexAttributes.GetPumpConstantFlow(.Item(i))
                            If pumpover_Qconst = Int32.MaxValue Then pumpover_Qconst = 0
                            qsum = poz_frakce * pumpover_Qconst
                            ' Each pump carries every total in proportion to its pumped flow.
                            ' Example: 0.2 pumped out of 0.5 gives a share of 0.4 of the area,
                            ' inhabitants and each flow part.
                            pumpover_fraction = qsum / objSumaryTransfer.rm_q_celk
                            With .Item(i)
                                .DataRow.Item("rm_sum_plocha") = pumpover_fraction * objSumaryTransfer.rm_sum_plocha
                                .DataRow.Item("rm_sum_plocha_red") = pumpover_fraction * objSumaryTransfer.rm_sum_plocha_red
                                .DataRow.Item("rm_sum_q_dest") = pumpover_fraction * objSumaryTransfer.rm_sum_q_dest
                                .DataRow.Item("rm_sum_obyv") = pumpover_fraction * objSumaryTransfer.rm_sum_obyv
                                .DataRow.Item("rm_sum_q_spl") = pumpover_fraction * objSumaryTransfer.rm_sum_q_spl
                                .DataRow.Item("rm_sum_q_bal") = pumpover_fraction * objSumaryTransfer.rm_sum_q_bal
                                .DataRow.Item("rm_q_celk") = pumpover_fraction * objSumaryTransfer.rm_q_celk
                                .DataRow.Item("rm_t") = objSumaryTransfer.rm_t
                                .DataRow.Item("rm_h") = objSumaryTransfer.rm_h
                                .DataRow.Item("rm_q_max") = 0
                                .DataRow.Item("rm_dn_max") = 0
                            End With
                        Else
                            ' Pumps whose start level is not reached are cleared, so none of their
                            ' old values remain.
                            With .Item(i)
                                .DataRow.Item("rm_sum_plocha") = 0
                                .DataRow.Item("rm_sum_plocha_red") = 0
                                .DataRow.Item("rm_t") = 0
                                .DataRow.Item("rm_sum_q_dest") = 0
                                .DataRow.Item("rm_sum_obyv") = 0
                                .DataRow.Item("rm_sum_q_spl") = 0
                                .DataRow.Item("rm_sum_q_bal") = 0
                                .DataRow.Item("rm_q_celk") = 0
                                .DataRow.Item("rm_t") = 0
                                .DataRow.Item("rm_h") = 0
                                .DataRow.Item("rm_q_max") = 0
                                .DataRow.Item("rm_dn_max") = 0
                            End With
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
            Call GlobalWriteError("sellaTiaObvebexRationalMethod:UpdateSummaryRationalMethod_Pump_GetNotpumpedFlow", ex, "")
        End Try
        Return rm_q_nepc_celk
    End Function
    ''' <summary>
    ''' Handles a chamber with a weir marked for design and one continuing link. The weir is the
    ''' first downstream weir of type 1 to 3, and the continuing link is the other of the first two
    ''' links. The continuing link is given a design flow and is sized or checked for it. The crest
    ''' is then set at the invert plus the computed depth, and the excess goes over the weir.
    ''' </summary>
    Private Sub UpdateSummaryRationalMethod_Weir_Design(ByVal node As IFeature, ByVal ListOfDownstreamLinks As List(Of IFeature))
        Try
            'hydraulicke zatizeni pres peveni preplavacky se v ramci navrhu preplavacky neresi,
            'resi se navrh velikosti preplavacky v ramci hydrauliceskeho vypoctu kanalove site
            Dim rm_q_max_ As Double = 0 : Dim row As Integer = -1
            Dim row_crestlevel As Integer = -1
            Dim objSumaryTransfer As structRationalMethodSumaryTransfer = GetDataSumaryTransferStructure(node)
            Dim iWeirComputationType As Integer = 0
            Dim nQ As Double = 0
            With ListOfDownstreamLinks
                For i As Integer = 0 To .Count - 1
                    If String.Equals(.Item(i).Parent.Name, "k_preliv") = True Then
                        iWeirComputationType = sellaTiaObvebexAttributes.GetWeirComputationType(.Item(i))
                        If iWeirComputationType >= 1 AndAlso iWeirComputationType <= 3 Then
                            row_crestlevel = i
                            ' The continuing link is found only when the weir is first or second
                            ' in the list. A weir further down leaves row at -1, and only the weir
                            ' itself is written.
                            If i = 0 Then
                                row = 1
                            ElseIf i = 1 Then
                                row = 0
                            End If

                            nQ = sellaTiaObvebexAttributes.GetWeirComputationValue(.Item(i))
                            If nQ = Int32.MaxValue Then nQ = 0
                            ' Type 1 uses (1 + nQ) times the dry-weather flow, type 2 adds nQ per
                            ' unit of reduced area to the dry-weather flow, and type 3 takes nQ
                            ' directly as the flow. Example: spl 0.01 and nQ 4 under type 1 give
                            ' 0.05.
                            If iWeirComputationType = 1 Then  'A
                                rm_q_max_ = (1 + nQ) * objSumaryTransfer.rm_sum_q_spl
                            ElseIf iWeirComputationType = 2 Then   'B
                                rm_q_max_ = objSumaryTransfer.rm_sum_q_spl + (objSumaryTransfer.rm_sum_plocha_red * nQ)
                            ElseIf iWeirComputationType = 3 Then   'None
                                rm_q_max_ = nQ
                            End If

                            'hack it - 5.9.2011
                            If rm_q_max_ < objSumaryTransfer.rm_q_celk AndAlso objSumaryTransfer.rm_q_celk <> 0 Then
                                ' The weir gets the excess share of each flow part, with areas and
                                ' time cleared. Example: a node flow of 0.2 against a design flow
                                ' of 0.05 gives k = 0.75, so the weir carries 0.15.
                                Dim k As Double = (objSumaryTransfer.rm_q_celk - rm_q_max_) / objSumaryTransfer.rm_q_celk
                                With .Item(i)
                                    .DataRow.Item("rm_sum_plocha") = 0
                                    .DataRow.Item("rm_sum_plocha_red") = 0
                                    .DataRow.Item("rm_sum_q_dest") = k * objSumaryTransfer.rm_sum_q_dest
                                    .DataRow.Item("rm_sum_obyv") = k * objSumaryTransfer.rm_sum_obyv
                                    .DataRow.Item("rm_sum_q_spl") = k * objSumaryTransfer.rm_sum_q_spl
                                    .DataRow.Item("rm_sum_q_bal") = k * objSumaryTransfer.rm_sum_q_bal
                                    .DataRow.Item("rm_q_celk") = k * objSumaryTransfer.rm_q_celk
                                    .DataRow.Item("rm_t") = 0
                                    .DataRow.Item("rm_h") = objSumaryTransfer.rm_h
                                    .DataRow.Item("rm_q_max") = 0
                                    .DataRow.Item("rm_dn_max") = 0
                                End With
                            Else
                                ' When the design flow covers the whole node flow, nothing goes
                                ' over the weir.
                                With .Item(i)
                                    .DataRow.Item("rm_sum_plocha") = 0
                                    .DataRow.Item("rm_sum_plocha_red") = 0
                                    .DataRow.Item("rm_sum_q_dest") = 0
                                    .DataRow.Item("rm_sum_obyv") = 0
                                    .DataRow.Item("rm_sum_q_spl") = 0
                                    .DataRow.Item("rm_sum_q_bal") = 0
                                    .DataRow.Item("rm_q_celk") = 0
                                    .DataRow.Item("rm_t") = 0
                                    .DataRow.Item("rm_h") = 0
                                    .DataRow.Item("rm_q_max") = 0
                                    .DataRow.Item("rm_dn_max") = 0
                                End With
                            End If

                            Exit For
                        End If
                    End If
                Next
            End With

            If row > -1 Then
                Dim nQ_ As Double = 0
                Dim nNewSize As Double = 0
                Dim hlp_Fr As Double
                Dim hlp_shearStress As Double

                Dim hlp_vodni_hladina As Double = 0
                Dim vodni_hladina As Double = 0
                ' The node's rm_v value is passed to CalcPipeByFlow as its last argument, the same
                ' way the other pipe calls pass the upstream node's rm_v.
                If node.DataRow.Item("rm_v").GetType IsNot GetType(DBNull) Then
                    vodni_hladina = CDbl(node.DataRow.Item("rm_v"))
                End If

                Dim rm_state As Integer = sellaTiaObvebexAttributes.GetPipeState(ListOfDownstreamLinks.Item(row))
                ' Pipes whose state is not 1 are redesigned for the design flow before the check.
                ' State 1 pipes are only redesigned in the backflow branch.
                If rm_state <> 1 Then sellaTiaObvebexCalculation.DesignPipeByFlow(ListOfDownstreamLinks.Item(row), rm_q_max_)

                'Vypocet bude vzdy orientovan
                If sellaTiaObvebexCalculation.CalcPipeByFlow(ListOfDownstreamLinks.Item(row), rm_q_max_, nQ_, nNewSize, hlp_Fr, hlp_shearStress, hlp_vodni_hladina, vodni_hladina) Then
                    Dim nNodeBottomLevel As Double = sellaTiaObvebexAttributes.GetNodeInvertLevel(node)
                    If nNodeBottomLevel = Int32.MaxValue Then nNodeBottomLevel = 0

                    Dim hlp_rm_pozn As String = String.Format("Q_to_wwtp = {0:N4} [m3/s]", rm_q_max_)

                    '2023.12.26 - control of backflow
                    If objSumaryTransfer.rm_h < hlp_vodni_hladina Then
                        'mam generovat vystrahu ze dojde ke spetnemu tlaku
                        If rm_state = 1 Then
                            'redesign pipe
                            sellaTiaObvebexCalculation.DesignPipeByFlow(ListOfDownstreamLinks.Item(row), rm_q_max_)
                            hlp_rm_pozn &= String.Format("; redesign due to backflow (h_in_max={0:N3}) < (h_backflow={1:N3})", objSumaryTransfer.rm_h, hlp_vodni_hladina)
                            'set constanst, recompute
                            hlp_vodni_hladina = 0
                            If Not sellaTiaObvebexCalculation.CalcPipeByFlow(ListOfDownstreamLinks.Item(row), rm_q_max_, nQ_, nNewSize, hlp_Fr, hlp_shearStress, hlp_vodni_hladina, vodni_hladina) Then
                                ' When the recalculation fails, the crest height above the invert
                                ' falls back to 0.2.
                                nNewSize = 0.2
                            End If
                        Else
                            hlp_rm_pozn &= "; error connected to backflow"
                            nNewSize = 0.2
                        End If
                    End If
                    ' The note is written in full, replacing any earlier rm_pozn on the continuing
                    ' link.
                    ListOfDownstreamLinks.Item(row).DataRow.Item("rm_pozn") = hlp_rm_pozn

                    ' The crest is set on the weir link, not on the continuing link, and rounded
                    ' to millimetres.
                    Call sellaTiaObvebexAttributes.SetWeirCrestLevel(ListOfDownstreamLinks.Item(row_crestlevel), Math.Round(nNodeBottomLevel + nNewSize, 3))
                    'jen velikost
                    objSumaryTransfer.rm_h = nNewSize
                End If

                Dim k_res As Double = 0
                ' The continuing link carries at most the design flow. Example: a node flow of 0.2
                ' against 0.05 gives k_res = 0.25, which together with the weir's 0.75 accounts
                ' for the full flow.
                If objSumaryTransfer.rm_q_celk <= rm_q_max_ Then
                    k_res = 1
                Else
                    k_res = rm_q_max_ / objSumaryTransfer.rm_q_celk
                End If

                With ListOfDownstreamLinks.Item(row)
                    .DataRow.Item("rm_sum_plocha") = 0
                    .DataRow.Item("rm_sum_plocha_red") = 0
                    .DataRow.Item("rm_sum_q_dest") = k_res * objSumaryTransfer.rm_sum_q_dest
                    .DataRow.Item("rm_sum_obyv") = 0
                    .DataRow.Item("rm_sum_q_spl") = k_res * objSumaryTransfer.rm_sum_q_spl
                    .DataRow.Item("rm_sum_q_bal") = k_res * objSumaryTransfer.rm_sum_q_bal
                    .DataRow.Item("rm_q_celk") = k_res * objSumaryTransfer.rm_q_celk
                    .DataRow.Item("rm_t") = objSumaryTransfer.rm_t
                    .DataRow.Item("rm_h") = objSumaryTransfer.rm_h
                    .DataRow.Item("rm_q_max") = 0
                    .DataRow.Item("rm_dn_max") = 0
                    ' For method 2 the node's flow diagram is copied to the continuing link
                    ' unscaled.
                    If RationalMethodRunoffMethod = 2 Then HandOverFlowDiagram(node, ListOfDownstreamLinks.Item(row))
                End With

                ListOfDownstreamLinks.Item(row).Selected = True

            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:UpdateSummaryRationalMethod_Weir_Design", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Splits flow_to_distribute over the running links in proportion to what each can carry at its
    ''' water depth. Pipes use pressure flow above profile_height and uniform flow below. Orifices use the
    ''' wall-opening outflow, and weirs of type above 3 use overflow. The capacities are then scaled
    ''' to the flow. Example: capacities 0.3 and 0.1 with 0.2 to distribute give 0.15 and 0.05,
    ''' which are shares of 0.75 and 0.25. When all capacities are 0, every downstream link gets
    ''' the share 1 / count.
    ''' </summary>
    Private Sub UpdateSummaryRationalMethod_OtherLinks(ByVal node As IFeature, ByVal flow_to_distribute As Double, ByVal ListOfDownstreamLinks As List(Of IFeature), ByVal num_of_links As Integer, ByVal bIsOutflowLink() As Boolean, ByVal arr_water_depth() As Double)
        Try
            Dim sgn_slope As Double = 0
            Dim profile_roughness As Double = 0
            Dim lenght As Double = 0
            Dim profile_type As Integer, profile_width As Double, profile_height As Double, i_shape As enumWKBGeometry

            ' pole pro tvar profilu
            Dim shape_arr_x As Double() = New Double(-1) {}
            Dim shape_arr_y As Double() = New Double(-1) {}
            Dim flow As Double = 0
            Dim velocity As Double = 0
            Dim water_depth As Double = 0
            Dim surface_width As Double = 0
            Dim flow_area As Double = 0
            Dim hydraulic_radius As Double = 0
            ' The node's rm_v must already hold a number. A DBNull there makes CDbl throw, and the
            ' whole split is skipped through the catch.
            Dim v_in As Double = CDbl(node.DataRow.Item("rm_v"))

            Dim i As Integer = ListOfDownstreamLinks.Count - 1
            'vytvoreni  pole podilu odtoku na jednotlivych orientovanych usecich 
            Dim arr_spc_flow_acd(i) As Double
            Dim TotalOutflow As Double = 0

            ' rozdeleni primo na pomer prutoku, ktery odteka, 
            For j As Integer = 0 To i
                arr_spc_flow_acd(j) = 0
                ' Only links that receive water at a positive depth, while there is flow to
                ' distribute, get a capacity. All others stay at 0.
                If flow_to_distribute > 0 AndAlso bIsOutflowLink(j) AndAlso arr_water_depth(j) > 0 Then
                    If String.Equals(ListOfDownstreamLinks.Item(j).Parent.Name, "k_usek") Then
                        ' Slope is stored in per mille. The absolute value is used, so a reversed
                        ' pipe gives the same capacity.
                        sgn_slope = sellaTiaObvebexAttributes.GetPipeSlope(ListOfDownstreamLinks.Item(j), False) 'sms/(‰)
                        If sgn_slope <> Int32.MaxValue Then
                            sgn_slope = sgn_slope / 1000

                            If sellaTiaObvebexAttributes.GetPipeProfileCharacteristics(ListOfDownstreamLinks.Item(j), profile_type, profile_width, profile_height, i_shape, shape_arr_x, shape_arr_y, profile_roughness) Then
                                water_depth = arr_water_depth(j)
                                ' A depth above profile_height is treated as pressure flow over the pipe
                                ' length.
                                If water_depth > profile_height Then
                                    'pressure flow
                                    lenght = sellaTiaObvebexAttributes.GetPipeLength(ListOfDownstreamLinks.Item(j), False)
                                    v_in = 1
                                    If sellaTiaObvebexCalculation.GetAttributesOfProfile_PressureFlow_ByWaterDepth(HydraulicCalculationAuthor, profile_type, profile_width, profile_height, i_shape, shape_arr_x, shape_arr_y, Math.Abs(sgn_slope), lenght, profile_roughness, water_depth, profile_height, v_in, flow, velocity) Then
                                        arr_spc_flow_acd(j) = flow
                                    End If
                                Else
                                    'uniform flow
                                    If sellaTiaObvebexCalculation.GetAttributesOfProfile_UniformFlow_ByWaterDepth(HydraulicCalculationAuthor, profile_type, profile_width, profile_height, i_shape, shape_arr_x, shape_arr_y, Math.Abs(sgn_slope), profile_roughness, water_depth, flow, velocity, surface_width, flow_area, hydraulic_radius) Then
                                        arr_spc_flow_acd(j) = flow
                                    End If
                                End If
                            End If
                        End If
                    ElseIf String.Equals(ListOfDownstreamLinks.Item(j).Parent.Name, "k_otvor") Then
                        If sellaTiaObvebexAttributes.GetPipeProfileCharacteristics(ListOfDownstreamLinks.Item(j), profile_type, profile_width, profile_height, i_shape, shape_arr_x, shape_arr_y, profile_roughness) Then
                            water_depth = arr_water_depth(j)
                            If sellaTiaObvebexCalculation.GetOutflowFromOpeningInWall_ByWaterDepth(profile_type, profile_width, profile_height, i_shape, shape_arr_x, shape_arr_y, water_depth, flow) Then
                                arr_spc_flow_acd(j) = flow
                            End If
                        End If
                    ElseIf String.Equals(ListOfDownstreamLinks.Item(j).Parent.Name, "k_preliv") Then
                        ' Only weirs of type above 3 get an overflow capacity. Weirs of type 1 to
                        ' 3 are designed elsewhere and never receive a share here.
                        If sellaTiaObvebexAttributes.GetWeirComputationType(ListOfDownstreamLinks.Item(j)) > 3 Then
                            If sellaTiaObvebexAttributes.GetPipeProfileCharacteristics(ListOfDownstreamLinks.Item(j), profile_type, profile_width, profile_height, i_shape, shape_arr_x, shape_arr_y, profile_roughness) Then
                                water_depth = arr_water_depth(j)
                                flow = sellaTiaObvebexCalculation.GetOverflow_ByCrestLengthAndWaterDepth(ListOfDownstreamLinks.Item(j).SubType, profile_width, water_depth, v_in) '  prutok nad stenou
                                arr_spc_flow_acd(j) = flow
                            End If
                        End If
                    End If
                End If
                TotalOutflow += arr_spc_flow_acd(j)
            Next
            Dim hlp_ratio As Double = 0
            ' Scales the capacities so they add up to the flow being distributed.
            If TotalOutflow <> 0 Then hlp_ratio = flow_to_distribute / TotalOutflow
            For j As Integer = 0 To i
                arr_spc_flow_acd(j) *= hlp_ratio
            Next

            'GET FRACTION OF TOTAL FLOW
            '--------------------------
            Dim arr_spc_frac_acd As Double() = New Double(i) {}
            If flow_to_distribute <> 0 AndAlso TotalOutflow <> 0 Then
                For j As Integer = 0 To i
                    ' With capacities scaled to the flow, the shares of the outflow links add up
                    ' to 1.
                    If arr_spc_flow_acd(j) > 0 Then arr_spc_frac_acd(j) = arr_spc_flow_acd(j) / flow_to_distribute Else arr_spc_frac_acd(j) = 0
                Next
            Else
                For j As Integer = 0 To i
                    arr_spc_frac_acd(j) = 1 / (i + 1)
                Next
            End If

            'prirazeni vypocitane hodnoty pomeru rozlozeni prutoku do vsech tydto useku                
            Dim summ As structRationalMethodSumaryTransfer = GetDataSumaryTransferStructure(node)
            For j As Integer = 0 To i
                If bIsOutflowLink(j) = True Then
                    With ListOfDownstreamLinks.Item(j)
                        .DataRow.Item("rm_sum_plocha") = arr_spc_frac_acd(j) * summ.rm_sum_plocha
                        .DataRow.Item("rm_sum_plocha_red") = arr_spc_frac_acd(j) * summ.rm_sum_plocha_red
                        .DataRow.Item("rm_sum_q_dest") = arr_spc_frac_acd(j) * summ.rm_sum_q_dest
                        .DataRow.Item("rm_sum_obyv") = arr_spc_frac_acd(j) * summ.rm_sum_obyv
                        .DataRow.Item("rm_sum_q_spl") = arr_spc_frac_acd(j) * summ.rm_sum_q_spl
                        .DataRow.Item("rm_sum_q_bal") = arr_spc_frac_acd(j) * summ.rm_sum_q_bal
                        .DataRow.Item("rm_q_celk") = arr_spc_frac_acd(j) * summ.rm_q_celk
                        .DataRow.Item("rm_t") = summ.rm_t
                        .DataRow.Item("rm_h") = summ.rm_h
                        ' Example: shares of 0.75 and 0.25 with a node rm_dn_max of 0.6 give 0.45
                        ' and 0.15 when the setting is on, and 0.6 to each link when it is off.
                        If RationalMethodDesignSettings_DistributionChamber_DivideQMaxDNMax Then
                            .DataRow.Item("rm_q_max") = arr_spc_frac_acd(j) * summ.rm_q_max
                            .DataRow.Item("rm_dn_max") = arr_spc_frac_acd(j) * summ.rm_dn_max
                        Else
                            .DataRow.Item("rm_q_max") = summ.rm_q_max
                            .DataRow.Item("rm_dn_max") = summ.rm_dn_max
                        End If
                    End With
                Else
                    ' Links that receive no water are cleared completely, so none of the previous
                    ' run's totals remain on them.
                    With ListOfDownstreamLinks.Item(j)
                        .DataRow.Item("rm_sum_plocha") = 0
                        .DataRow.Item("rm_sum_plocha_red") = 0
                        .DataRow.Item("rm_sum_q_dest") = 0
                        .DataRow.Item("rm_sum_obyv") = 0
                        .DataRow.Item("rm_sum_q_spl") = 0
                        .DataRow.Item("rm_sum_q_bal") = 0
                        .DataRow.Item("rm_q_celk") = 0
                        .DataRow.Item("rm_t") = 0
                        .DataRow.Item("rm_h") = 0
                        .DataRow.Item("rm_q_max") = 0
                        .DataRow.Item("rm_dn_max") = 0
                    End With
                End If
            Next
            ' The node diagram is split with the same shares used for the flows.
            If RationalMethodRunoffMethod = 2 Then SpreadFlowDiagrams(node, ListOfDownstreamLinks, bIsOutflowLink, arr_spc_frac_acd)
        Catch ex As Exception
            Call GlobalWriteError("sellaTiaObvebexRationalMethod:UpdateSummaryRationalMethod_OtherLinks", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Reads the eleven summary columns of a node or link row. DBNull and NaN become 0. If a column
    ''' is missing, Item throws, and the fields read so far keep their values while the rest stay 0.
    ''' </summary>
    Private Function GetDataSumaryTransferStructure(ByVal node_link As IFeature) As structRationalMethodSumaryTransfer
        Dim objSumaryTransfer As structRationalMethodSumaryTransfer
        objSumaryTransfer.rm_sum_plocha = 0
        objSumaryTransfer.rm_sum_plocha_red = 0
        objSumaryTransfer.rm_sum_q_dest = 0
        objSumaryTransfer.rm_sum_obyv = 0
        objSumaryTransfer.rm_sum_q_spl = 0
        objSumaryTransfer.rm_sum_q_bal = 0
        objSumaryTransfer.rm_q_celk = 0
        objSumaryTransfer.rm_t = 0
        objSumaryTransfer.rm_h = 0
        objSumaryTransfer.rm_q_max = 0
        objSumaryTransfer.rm_dn_max = 0
        Try
            If node_link.DataRow.Item("rm_sum_plocha").GetType IsNot GetType(DBNull) Then objSumaryTransfer.rm_sum_plocha = CDbl(node_link.DataRow.Item("rm_sum_plocha"))
            If node_link.DataRow.Item("rm_sum_plocha_red").GetType IsNot GetType(DBNull) Then objSumaryTransfer.rm_sum_plocha_red = CDbl(node_link.DataRow.Item("rm_sum_plocha_red"))
            If node_link.DataRow.Item("rm_sum_q_dest").GetType IsNot GetType(DBNull) Then objSumaryTransfer.rm_sum_q_dest = CDbl(node_link.DataRow.Item("rm_sum_q_dest"))
            If node_link.DataRow.Item("rm_sum_obyv").GetType IsNot GetType(DBNull) Then objSumaryTransfer.rm_sum_obyv = CDbl(node_link.DataRow.Item("rm_sum_obyv"))
            If node_link.DataRow.Item("rm_sum_q_spl").GetType IsNot GetType(DBNull) Then objSumaryTransfer.rm_sum_q_spl = CDbl(node_link.DataRow.Item("rm_sum_q_spl"))
            If node_link.DataRow.Item("rm_sum_q_bal").GetType IsNot GetType(DBNull) Then objSumaryTransfer.rm_sum_q_bal = CDbl(node_link.DataRow.Item("rm_sum_q_bal"))
            If node_link.DataRow.Item("rm_q_celk").GetType IsNot GetType(DBNull) Then objSumaryTransfer.rm_q_celk = CDbl(node_link.DataRow.Item("rm_q_celk"))
            If node_link.DataRow.Item("rm_t").GetType IsNot GetType(DBNull) Then objSumaryTransfer.rm_t = CDbl(node_link.DataRow.Item("rm_t"))
            If node_link.DataRow.Item("rm_h").GetType IsNot GetType(DBNull) Then objSumaryTransfer.rm_h = CDbl(node_link.DataRow.Item("rm_h"))

            If node_link.DataRow.Item("rm_q_max").GetType IsNot GetType(DBNull) Then objSumaryTransfer.rm_q_max = CDbl(node_link.DataRow.Item("rm_q_max"))
            If node_link.DataRow.Item("rm_dn_max").GetType IsNot GetType(DBNull) Then objSumaryTransfer.rm_dn_max = CDbl(node_link.DataRow.Item("rm_dn_max"))
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexHydraVypProfile:GetDataSumaryTransferStructure", ex, "")
        End Try
        If Double.IsNaN(objSumaryTransfer.rm_sum_plocha) Then objSumaryTransfer.rm_sum_plocha = 0
        If Double.IsNaN(objSumaryTransfer.rm_sum_plocha_red) Then objSumaryTransfer.rm_sum_plocha_red = 0
        If Double.IsNaN(objSumaryTransfer.rm_sum_q_dest) Then objSumaryTransfer.rm_sum_q_dest = 0
        If Double.IsNaN(objSumaryTransfer.rm_sum_obyv) Then objSumaryTransfer.rm_sum_obyv = 0
        If Double.IsNaN(objSumaryTransfer.rm_sum_q_spl) Then objSumaryTransfer.rm_sum_q_spl = 0
        If Double.IsNaN(objSumaryTransfer.rm_sum_q_bal) Then objSumaryTransfer.rm_sum_q_bal = 0
        If Double.IsNaN(objSumaryTransfer.rm_q_celk) Then objSumaryTransfer.rm_q_celk = 0
        If Double.IsNaN(objSumaryTransfer.rm_t) Then objSumaryTransfer.rm_t = 0
        If Double.IsNaN(objSumaryTransfer.rm_h) Then objSumaryTransfer.rm_h = 0

        If Double.IsNaN(objSumaryTransfer.rm_q_max) Then objSumaryTransfer.rm_q_max = 0
        If Double.IsNaN(objSumaryTransfer.rm_dn_max) Then objSumaryTransfer.rm_dn_max = 0

        Return objSumaryTransfer
    End Function
    ''' <summary>
    ''' Decides for each downstream link whether water at the given level leaves through it, and how
    ''' deep it is above that link's threshold. Weirs and orifices use the crest level, pumps use
    ''' the start level and pipes use the upstream invert, and a missing level falls back to the
    ''' node invert. Weirs of type 1 to 3 are flagged for design instead of outflow. The "type;ID"
    ''' pairs of outflow links go to rm_id_odtok, and the first design weir's ID goes to
    ''' rm_id_navrh_ok.
    ''' </summary>
    Private Function GetNumberOfOutflowLinksByWaterLevelForRationalMethod(ByVal node As IFeature, ByVal water_level As Double, ByVal ListOfDownstreamLinks As List(Of IFeature), ByRef bIsOutflowLink() As Boolean, ByRef arr_water_depth() As Double, ByRef bPump As Boolean, ByRef bWeirToDesign As Boolean) As Integer
        Dim num_of_links_to_outflow As Integer = 0
        Try
            Dim proText As String = String.Empty
            Dim WeirToDesign As String = String.Empty

            Dim invertlevel As Double = sellaTiaObvebexAttributes.GetNodeInvertLevel(node)
            If invertlevel = Int32.MaxValue Then invertlevel = 0
            ' Keeps the level at least about 1 cm above the invert, because the outflow tests use
            ' a strict greater-than.
            If (water_level - invertlevel) < 0.01 Then water_level += 0.01

            Dim crestlevel As Double = 0
            Dim iWeirComputationType As Integer = 0
            With ListOfDownstreamLinks
                Dim num_Links_Of_Downst As Integer = .Count - 1
                ' ReDim gives the caller a fresh depth array with one slot per downstream link,
                ' and the loop sets every slot.
                ReDim arr_water_depth(num_Links_Of_Downst)
                For pj As Integer = 0 To num_Links_Of_Downst
                    arr_water_depth(pj) = 0
                    bIsOutflowLink(pj) = False

                    If String.Equals(.Item(pj).Parent.Name, "k_preliv") Then
                        crestlevel = sellaTiaObvebexAttributes.GetWeirCrestLevel(.Item(pj))
                        If crestlevel = Int32.MaxValue Then crestlevel = invertlevel

                        iWeirComputationType = sellaTiaObvebexAttributes.GetWeirComputationType(.Item(pj))
                        If iWeirComputationType >= 1 AndAlso iWeirComputationType <= 3 Then
                            bWeirToDesign = True
                            ' Only the first design weir's ID is recorded.
                            If WeirToDesign.Length < 1 Then WeirToDesign = .Item(pj).sellaTiaID
                        ElseIf water_level > crestlevel Then
                            arr_water_depth(pj) = water_level - crestlevel
                            bIsOutflowLink(pj) = True
                            If proText.Length < 1 Then
                                ' The text pairs a table name with an ID, as in
                                ' "k_usek;A;k_preliv;B", with ";" separating every element.
                                proText = "k_preliv;" & .Item(pj).sellaTiaID
                            Else
                                proText &= ";k_preliv;" & .Item(pj).sellaTiaID
                            End If
                        End If
                    ElseIf String.Equals(.Item(pj).Parent.Name, "k_otvor") Then
                        crestlevel = sellaTiaObvebexAttributes.GetWeirCrestLevel(.Item(pj))
                        If crestlevel = Int32.MaxValue Then crestlevel = invertlevel
                        If water_level > crestlevel Then
                            arr_water_depth(pj) = water_level - crestlevel
                            bIsOutflowLink(pj) = True
                            If proText.Length < 1 Then
                                proText = "k_otvor;" & .Item(pj).sellaTiaID
                            Else
                                proText &= ";k_otvor;" & .Item(pj).sellaTiaID
                            End If
                        End If
                    ElseIf String.Equals(.Item(pj).Parent.Name, "k_cerpadlo") Then
                        iWeirComputationType = sellaTiaObvebexAttributes.GetPumpComputationType(.Item(pj))
                        ' A type 1 pump becomes the only outflow. Earlier flags and text are
                        ' cleared, and the loop stops before the count is raised, so the function
                        ' returns 0 in this case.
                        If iWeirComputationType = 1 Then
                            bPump = True
                            bIsOutflowLink(pj) = True
                            proText = "k_cerpadlo;" & .Item(pj).sellaTiaID
                            WeirToDesign = String.Empty
                            num_of_links_to_outflow = 0
                            'zruseni ostatnich odtoku
                            For pj_1 As Integer = 0 To num_Links_Of_Downst
                                If pj_1 <> pj Then bIsOutflowLink(pj_1) = False
                            Next
                            Exit For
                        Else
                            ' Other pumps run only when the level exceeds their start level, and
                            ' their depth is measured from that level.
                            crestlevel = sellaTiaObvebexAttributes.GetPumpStartLevel(.Item(pj))
                            If crestlevel = Int32.MaxValue Then crestlevel = invertlevel
                            If water_level > crestlevel Then
                                bPump = True
                                arr_water_depth(pj) = water_level - crestlevel
                                bIsOutflowLink(pj) = True
                                If proText.Length < 1 Then
                                    proText = "k_cerpadlo;" & .Item(pj).sellaTiaID
                                Else
                                    proText &= ";k_cerpadlo;" & .Item(pj).sellaTiaID
                                End If
                            End If
                        End If
                    ElseIf String.Equals(.Item(pj).Parent.Name, "k_usek") Then
                        ' A pipe drains once the level is above its upstream invert level.
                        crestlevel = sellaTiaObvebexAttributes.GetPipeUpstreamLevel(.Item(pj), False)
                        If crestlevel = Int32.MaxValue Then crestlevel = invertlevel
                        If water_level > crestlevel Then
                            arr_water_depth(pj) = water_level - crestlevel
                            bIsOutflowLink(pj) = True
                            If proText.Length < 1 Then
                                proText = "k_usek;" & .Item(pj).sellaTiaID
                            Else
                                proText &= ";k_usek;" & .Item(pj).sellaTiaID
                            End If
                        End If
                    End If
                    If bIsOutflowLink(pj) Then num_of_links_to_outflow += 1
                Next
            End With

            ' Empty text leaves the earlier rm_id_odtok value in place.
            If proText.Length > 0 Then node.DataRow.Item("rm_id_odtok") = proText
            If WeirToDesign.Length > 0 Then node.DataRow.Item("rm_id_navrh_ok") = WeirToDesign

        Catch ex As Exception
            Call GlobalWriteError("sellaTiaObvebexRationalMethod:GetNumberOfOutflowLinksByWaterLevelForRationalMethod", ex, "")
        End Try
        Return num_of_links_to_outflow
    End Function
    ''' <summary>
    ''' Routes a link to its per-link step by table name. Weirs of type 1, 2 or 3 go to the design
    ''' step and types 4 and 5 to evaluation. Any other weir type, or an unknown table, does
    ''' nothing.
    ''' </summary>
    Friend Sub ComputeSummaryRationalMethod_OverLink(ByVal link As IFeature)
        Try
            Select Case link.Parent.Name
                Case "k_preliv"
                    Select Case sellaTiaObvebexAttributes.GetWeirComputationType(link)
                        Case 1, 2, 3 'line A, B or designed qmax
                            Call ComputeSummaryRationalMethod_Weir_Design(link)
                        Case 4, 5 'evaluation qmax
                            Call ComputeSummaryRationalMethod_Weir_Evaluation(link)
                    End Select
                Case "k_otvor"
                    Call ComputeSummaryRationalMethod_Orifice(link)
                Case "k_cerpadlo"
                    Call ComputeSummaryRationalMethod_Pump(link)
                Case "k_usek"
                    Call ComputeSummaryRationalMethod_Pipe(link)
            End Select
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:ComputeSummaryRationalMethod_OverLink", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Works out the crest length needed to pass the weir's rm_q_celk at the head between the node
    ''' depth rm_h and the crest height above the invert, and stores it as the overflow width
    ''' rounded to 3 decimals. If the node is shorter than that, the node becomes rectangular, its
    ''' width is updated from rm_dn_max and its length is set to the crest length plus 0.2, rounded
    ''' to one decimal. Example: 1.37 gives a length of 1.6.
    ''' </summary>
    Private Sub ComputeSummaryRationalMethod_Weir_Design(ByVal link As IFeature)
        Try
            Dim node As IFeature = sellaTiaObvebexAttributes.GetPipeUpstreamNode(link)
            Dim invertlevel As Double = sellaTiaObvebexAttributes.GetNodeInvertLevel(node)
            If invertlevel = Int32.MaxValue Then invertlevel = 0

            'node.DataRow.Item("rm_h") - water depth at the end of the storage phase
            Dim water_depth As Double = CDbl(node.DataRow.Item("rm_h"))
            Dim rm_v As Double = CDbl(node.DataRow.Item("rm_v"))

            Dim q_max As Double = CDbl(link.DataRow.Item("rm_q_celk"))
            Dim crestlevel As Double = sellaTiaObvebexAttributes.GetWeirCrestLevel(link)
            crestlevel -= invertlevel

            Dim rm_q_max_ As Double = sellaTiaObvebexCalculation.GetCrestLength_ByOverflowAndWaterDepth(link.SubType, q_max, water_depth - crestlevel, rm_v) '  prutok nad stenou   
            '2014.03.07, tady se ulozi sirka preplavka 
            Call sellaTiaObvebexAttributes.SetWeirOverflowWidth(link, Math.Round(rm_q_max_, 3))
            'dokresleni vzdutiho efektu - prodlouzeni komory - pouze nastaven preliv
            Dim dl_node As Double = sellaTiaObvebexAttributes.GetNodeLength(node)
            If dl_node < rm_q_max_ Then
                'Pokud se od puovdni dl komory lisi, pak se preskupi dle rozsirene komory
                Call sellaTiaObvebexAttributes.SetNodeShape(node, 2) 'rect. tvar
                Call sellaTiaObvebexAttributes.UpdateNodeWidth(node, CDbl(node.DataRow.Item("rm_dn_max")), False)
                Call sellaTiaObvebexAttributes.SetNodeLength(node, Math.Round(rm_q_max_ + 0.2, 1))
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:ComputeSummaryRationalMethod_Weir_Design", ex, "")
        End Try
    End Sub
    Private Sub ComputeSummaryRationalMethod_Weir_Evaluation(ByVal link As IFeature)

    End Sub
    Private Sub ComputeSummaryRationalMethod_Orifice(ByVal link As IFeature)

    End Sub
    Private Sub ComputeSummaryRationalMethod_Pump(ByVal link As IFeature)

    End Sub
    ''' <summary>
    ''' Starts from the totals the upstream node split wrote onto this link, and adds the totals of
    ''' the k_uzel rows selected by the SUB_TYPE=199 filter whose TO_FEATURE_ID is this link. The
    ''' link's own dry-weather and storm inputs follow according to its net type. The flow routine
    ''' for that type then runs, followed by the note checks. All eleven totals are written back to
    ''' the link.
    ''' </summary>
    Private Sub ComputeSummaryRationalMethod_Pipe(ByVal link As IFeature)
        Try

            Dim summ As structRationalMethodSumaryTransfer = GetDataSumaryTransferStructure(link)

            Dim strSQLWhere As String = String.Format("ENABLED=True AND SUB_TYPE=199 AND TO_FEATURE='k_usek' AND TO_FEATURE_ID='{0}'", link.sellaTiaID)
            Dim nodes_cj As List(Of IFeature) = sellaTiaService.Table("k_uzel").SelectFeatures(strSQLWhere)
            If nodes_cj IsNot Nothing AndAlso nodes_cj.Count > 0 Then
                With nodes_cj
                    Dim objSumaryTransfer_1 As structRationalMethodSumaryTransfer
                    For i As Integer = 0 To .Count - 1
                        objSumaryTransfer_1 = GetDataSumaryTransferStructure(nodes_cj.Item(i))

                        summ.rm_sum_plocha += objSumaryTransfer_1.rm_sum_plocha
                        summ.rm_sum_plocha_red += objSumaryTransfer_1.rm_sum_plocha_red
                        summ.rm_sum_q_dest += objSumaryTransfer_1.rm_sum_q_dest
                        summ.rm_sum_obyv += objSumaryTransfer_1.rm_sum_obyv
                        summ.rm_sum_q_spl += objSumaryTransfer_1.rm_sum_q_spl
                        summ.rm_sum_q_bal += objSumaryTransfer_1.rm_sum_q_bal
                        summ.rm_q_celk += objSumaryTransfer_1.rm_q_celk
                    Next
                End With
            End If


            Dim nfNetType As Integer = sellaTiaObvebexAttributes.GetPipeNetType(link)
            If nfNetType = 1 OrElse nfNetType = 3 Then
                Dim rm_d_potreba As Double = 0 'litr/osoba/den
                If link.DataRow.Item("rm_d_potreba").GetType IsNot GetType(DBNull) Then rm_d_potreba = CDbl(link.DataRow.Item("rm_d_potreba"))
                Dim rm_d_obyv As Double = 0 'pocet obyvatel
                If link.DataRow.Item("rm_d_obyv").GetType IsNot GetType(DBNull) Then rm_d_obyv = CDbl(link.DataRow.Item("rm_d_obyv"))
                ' Converts inhabitants times demand in l per person per day, times the hourly
                ' coefficient, to m3/s. Example: 300 * 150 * 1.5 = 67500 l a day, and 67500 /
                ' 86,400,000 is about 0.00078 m3/s.
                Dim rm_d_q_spl As Double = rm_d_obyv * rm_d_potreba * rm_hourly_water_delivery_variation_coefficient 'vypocet Qspl
                rm_d_q_spl = rm_d_q_spl / (24 * 60 * 60 * 1000)
                ' The local dry-weather flow is stored on the link, replacing the 0 set when local
                ' data was cleared.
                link.DataRow.Item("rm_d_q_spl") = rm_d_q_spl
                summ.rm_sum_obyv += rm_d_obyv
                summ.rm_sum_q_spl += rm_d_q_spl 'q dest se ovlivni pri vypoctu s casem tlaku, tady se pouzije k povodim(drivaji vypocty nesou rm_sum_q_dest = 0)
            End If

            If nfNetType = 2 OrElse nfNetType = 3 Then
                Dim rm_d_plocha As Double = 0 'ha
                If link.DataRow.Item("rm_d_plocha").GetType IsNot GetType(DBNull) Then rm_d_plocha = CDbl(link.DataRow.Item("rm_d_plocha"))
                Dim rm_d_plocha_red As Double = 0 'ha
                If link.DataRow.Item("rm_d_plocha").GetType IsNot GetType(DBNull) Then rm_d_plocha_red = CDbl(link.DataRow.Item("rm_d_plocha_red"))

                summ.rm_sum_plocha += rm_d_plocha
                summ.rm_sum_plocha_red += rm_d_plocha_red
            End If

            ' Only net type 1 is treated as dry-weather only. Types 2 and 3, and any other value,
            ' go through the runoff routine.
            If nfNetType = 1 Then
                ComputeSummaryRationalMethod_Pipe_DryWeatherFlow(link, summ)
            Else
                ComputeSummaryRationalMethod_Pipe_RunoffAndDryWeatherFlow(link, summ)
            End If

            'compute other things
            RunAdditionalChecks_Pipe(link)

            'ulozeni do jednotlivych vetvi dat z povodi a vymazani tabulky
            With link
                .DataRow.Item("rm_sum_plocha") = summ.rm_sum_plocha
                .DataRow.Item("rm_sum_plocha_red") = summ.rm_sum_plocha_red
                .DataRow.Item("rm_sum_q_dest") = summ.rm_sum_q_dest
                .DataRow.Item("rm_sum_obyv") = summ.rm_sum_obyv
                .DataRow.Item("rm_sum_q_spl") = summ.rm_sum_q_spl
                .DataRow.Item("rm_sum_q_bal") = summ.rm_sum_q_bal
                .DataRow.Item("rm_q_celk") = summ.rm_q_celk
                .DataRow.Item("rm_t") = summ.rm_t
                .DataRow.Item("rm_h") = summ.rm_h
                .DataRow.Item("rm_q_max") = summ.rm_q_max
                .DataRow.Item("rm_dn_max") = summ.rm_dn_max
            End With
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:ComputeSummaryRationalMethod_Pipe", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Sizes a dry-weather pipe for twice the dry-weather total. Example: spl 0.004 plus bal 0.001
    ''' gives 0.01 m3/s. The pipe is designed when its state is 2, then widened if a larger profile
    ''' comes from upstream, then calculated. The travel time is length over velocity in seconds:
    ''' 120 m at 0.8 m/s gives 150 s and adds 2.5 minutes to rm_t.
    ''' </summary>
    Private Sub ComputeSummaryRationalMethod_Pipe_DryWeatherFlow(ByVal link As IFeature, ByRef DataTransfer As structRationalMethodSumaryTransfer)
        Try
            Dim rmT As Double = 0, rmDN As Double = 0
            Dim q_max As Double = 2 * (DataTransfer.rm_sum_q_spl + DataTransfer.rm_sum_q_bal)

            'DN and q_max design
            If sellaTiaObvebexAttributes.GetPipeState(link) = 2 Then Call sellaTiaObvebexCalculation.DesignPipeByFlow(link, q_max)

            'zmena vysky profilu
            rmDN = sellaTiaObvebexAttributes.GetPipeProfileHeight(link)
            If rmDN = Int32.MaxValue Then rmDN = 0
            ' The profile is never left smaller than the largest upstream height, compared at 3
            ' decimals.
            If DataTransfer.rm_dn_max > Math.Round(rmDN, 3) Then sellaTiaObvebexCalculation.AdjustPipeProfileToHeight(link, DataTransfer.rm_dn_max)

            Dim rmV As Double = 0
            Dim rmW As Double = 0
            Dim rmFr As Double = 0
            Dim rmTu As Double = 0
            Dim vodni_hladina As Double = 0

            'Pokud se uvitr profilu meni dilci profil za dilci profil, pak treba pri vypoctu prutoku od zacatku prace s takovym usekem nastavit presne tam kde zacina dany usek
            If sellaTiaObvebexCalculation.CalcPipeByFlow(link, q_max, rmV, rmW, rmFr, rmTu, vodni_hladina, vodni_hladina) Then
                ' If the calculation fails, the travel time stays 0 and rm_t is not increased.
                rmT = sellaTiaObvebexAttributes.GetPipeLength(link, False) / rmV
            End If

            ' Dry-weather pipes carry no storm flow downstream, so any node storm inflow that
            ' arrived here is dropped.
            DataTransfer.rm_sum_q_dest = 0
            DataTransfer.rm_q_celk = q_max
            If DataTransfer.rm_q_max < q_max Then DataTransfer.rm_q_max = q_max
            rmDN = sellaTiaObvebexAttributes.GetPipeProfileHeight(link)
            If rmDN = Int32.MaxValue Then rmDN = 0
            If DataTransfer.rm_dn_max < Math.Round(rmDN, 3) Then DataTransfer.rm_dn_max = Math.Round(rmDN, 3)
            If DataTransfer.rm_h < rmW Then DataTransfer.rm_h = rmW
            DataTransfer.rm_t += rmT / 60

            'ulozeni hodnot do SXML
            sellaTiaObvebexAttributes.SetPipeRealFlow(link, q_max)
            sellaTiaObvebexAttributes.SetPipeRealVelocity(link, rmV)
            sellaTiaObvebexAttributes.SetPipeRealWaterLevel(link, rmW)
            sellaTiaObvebexAttributes.SetPipeRealFroudeNumber(link, rmFr)
            sellaTiaObvebexAttributes.SetPipeRealShearStress(link, rmTu)
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:ComputeSummaryRationalMethod_Pipe_DryWeatherFlow", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Runs the selected runoff routine, stores the intensity it used in rm_i rounded to one
    ''' decimal, and updates the carried totals. Flow and flow time are replaced, not added, because
    ''' the routines already include the upstream values. Peak flow, profile size and depth keep
    ''' their largest values.
    ''' </summary>
    Private Sub ComputeSummaryRationalMethod_Pipe_RunoffAndDryWeatherFlow(ByVal link As IFeature, ByRef DataTransfer As structRationalMethodSumaryTransfer)
        Try
            Dim intensity As Double = 0, rm_t As Double = 0, q_dest As Double = 0, q_celk As Double = 0, vskut As Double = 0, hskut As Double = 0, fr_skut As Double = 0, tu_skut As Double = 0

            If RationalMethodRunoffMethod = 0 OrElse RationalMethodRunoffMethod = 1 Then
                'El in Hydra               Slovakia(Bartoska tab3)        Sumary(Bartoska tab9, Czech)
                '====================+=====================================================================
                'I22 or i10,40          I22 or i10,40 or (i_20m_1m2)	   i1,20(if t3 > t1,20 i=i3)

                'i=i_vypocteny, Q_celk=  vyp energickou cearu apod. vcetne tlaku do samospadu (vykreslit energ. cary. a vodni hl.)
                'formula 52 page:186
                Call RunBartoskaOrSumaryMethod(link, DataTransfer, intensity, rm_t, q_dest, q_celk, vskut, hskut, fr_skut, tu_skut)
            ElseIf RationalMethodRunoffMethod = 2 Then
                'El                  Slovakia
                '======================================================================
                'Maslo_ruzene        Maslo_Ruzene
                '10,40               Maslo-Czech Tech

                'i=i_vypocteny, Q_celk= - v case II dosahuje prutok Q_cerp "QZ = (1, 5–1, 8)*QSV"
                Call RunMasloMethod(link, DataTransfer, intensity, rm_t, q_dest, q_celk, vskut, hskut, fr_skut, tu_skut)
            End If

            '2009.06.24
            'vodni hladina pro QCel (plny - Q-celk), pokud nebudou k dispozici cas t a stupen naplneni h/D (bude potreba^^^), tato hodnota h bude uzpusobena, tj. "h" = Max(hskut, h)

            link.DataRow.Item("rm_i") = Math.Round(intensity, 1) 'formula 52

            DataTransfer.rm_sum_q_dest = q_dest

            '"rm_q_celk("Qcelk") =q_spl(Qspl) + q_bal(Qbal) + q_dest(formula 52 ze stranky 186)"    je formula 52
            DataTransfer.rm_q_celk = q_celk

            'kontrola na velikost DN a profilu potrubi
            If DataTransfer.rm_q_max < q_celk Then DataTransfer.rm_q_max = q_celk
            Dim rmDN As Double = 0
            rmDN = sellaTiaObvebexAttributes.GetPipeProfileHeight(link)
            If rmDN = Int32.MaxValue Then rmDN = 0
            If DataTransfer.rm_dn_max < Math.Round(rmDN, 3) Then DataTransfer.rm_dn_max = Math.Round(rmDN, 3)
            If DataTransfer.rm_h < hskut Then DataTransfer.rm_h = hskut

            ' The routines return the upstream time plus this pipe's travel time in minutes.
            DataTransfer.rm_t = rm_t
            'ulozeni hodnot do SXML
            sellaTiaObvebexAttributes.SetPipeRealFlow(link, q_celk)
            sellaTiaObvebexAttributes.SetPipeRealVelocity(link, vskut)
            sellaTiaObvebexAttributes.SetPipeRealWaterLevel(link, hskut)
            sellaTiaObvebexAttributes.SetPipeRealFroudeNumber(link, fr_skut)
            sellaTiaObvebexAttributes.SetPipeRealShearStress(link, tu_skut)
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:ComputeSummaryRationalMethod_Pipe_RunoffAndDryWeatherFlow", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Iterates between flow time and pipe velocity. Each pass takes t = upstream rm_t + the last
    ''' travel time / 60 and reads the intensity. That intensity is always at the design duration
    ''' for method 0, and at the larger of t and the reduced design duration for method 1. Storm
    ''' flow is then reduced area * i / 1000 plus the carried node storm flow. The total is sized
    ''' and calculated, and the new velocity gives the next travel time. Example: 1.2 ha at 130
    ''' l/s/ha gives 0.156 m3/s.
    ''' </summary>
    Private Sub RunBartoskaOrSumaryMethod(ByVal link As IFeature, ByRef DataTransfer As structRationalMethodSumaryTransfer, ByRef intensity As Double, ByRef rm_t As Double, ByRef q_dest As Double, ByRef q_celk As Double, ByRef vskut As Double, ByRef hskut As Double, ByRef fr_skut As Double, ByRef tu_skut As Double)
        Try
            'parametry pro pomocne porovnavani konvergence
            Dim t_old As Double = 0, t_old_minus_2 As Double = -100, diff_precision_minutes As Double = 1 / 60

            Dim rm_state As Integer = sellaTiaObvebexAttributes.GetPipeState(link)

            'GET DATA FROM db's - zjisteni parametru
            Dim rm_delka As Double = sellaTiaObvebexAttributes.GetPipeLength(link, False)
            Dim rm_dn As Double = sellaTiaObvebexAttributes.GetPipeProfileHeight(link)
            'vodni hla: zjisteni parametru na horni komore
            Dim node As IFeature = sellaTiaObvebexAttributes.GetPipeUpstreamNode(link)
            Dim vodni_hladina As Double = 0
            ' Null or NaN node values count as 0 before they are passed to the calculation.
            If node.DataRow.Item("rm_v") IsNot DBNull.Value Then
                vodni_hladina = CDbl(node.DataRow.Item("rm_v"))
                If Double.IsNaN(vodni_hladina) Then vodni_hladina = 0
            End If
            Dim vodni_hladina_h As Double = 0
            If node.DataRow.Item("rm_h") IsNot DBNull.Value Then
                vodni_hladina_h = CDbl(node.DataRow.Item("rm_h"))
                If Double.IsNaN(vodni_hladina_h) Then vodni_hladina_h = 0
            End If

            Dim iI As Integer = 0
            Do
                ' On the first pass t_old is 0, so the first intensity uses the upstream time
                ' alone.
                rm_t = (DataTransfer.rm_t + t_old / 60)

                'diff_precision_minutes, osetreni drifovani zaokrouhlovani
                If (rm_t - t_old_minus_2) < diff_precision_minutes Then
                    Exit Do
                End If


                t_old_minus_2 = rm_t
                'intensita i1,20
                'formula 20 ze stranky 115
                If RationalMethodRunoffMethod = 0 Then
                    intensity = sellaTiaObvebexRationalMethod.GetIntensityByTransferTime(RationalMethodDesignRainDuration)
                ElseIf RationalMethodRunoffMethod = 1 Then
                    If rm_t > rm_reduced_design_rain_duration Then
                        intensity = sellaTiaObvebexRationalMethod.GetIntensityByTransferTime(rm_t)
                    Else
                        intensity = sellaTiaObvebexRationalMethod.GetIntensityByTransferTime(rm_reduced_design_rain_duration)
                    End If
                End If
                ' When no intensity can be read, the pass changes nothing and the outputs keep the
                ' values from the previous pass.
                If intensity <> Int32.MaxValue Then

                    'Qdest
                    'formula 47 ze stranky 183
                    q_dest = (DataTransfer.rm_sum_plocha_red * intensity)
                    q_dest = q_dest / 1000
                    q_dest = q_dest + DataTransfer.rm_sum_q_dest


                    '"Qcelk =Qspl(povodi) +Qdest_aktual(spduovat) + Qbal(dodano pred)"(formula 52  ze stranky 186)
                    q_celk = DataTransfer.rm_sum_q_spl + q_dest + DataTransfer.rm_sum_q_bal
                    'prutok nesmi byt mensi nez prutok lezici uprostred
                    If q_celk < DataTransfer.rm_q_max AndAlso DataTransfer.rm_q_max <> 0 Then
                        q_celk = DataTransfer.rm_q_max
                    End If

                    'DN and q_max design
                    If rm_state = 2 Then Call sellaTiaObvebexCalculation.DesignPipeByFlow(link, q_celk)

                    'zmena vysky profilu
                    rm_dn = sellaTiaObvebexAttributes.GetPipeProfileHeight(link)
                    If rm_dn = Int32.MaxValue Then rm_dn = 0
                    If DataTransfer.rm_dn_max > Math.Round(rm_dn, 3) Then Call sellaTiaObvebexCalculation.AdjustPipeProfileToHeight(link, DataTransfer.rm_dn_max)

                    'Pokud se uvitr profilu meni dilci profil za dilci profil, pak treba pri vypoctu prutoku od zacatku prace s takovym usekem nastavit presne tam
                    'kde zacina dany usek
                    If sellaTiaObvebexCalculation.CalcPipeByFlow(link, q_celk, vskut, hskut, fr_skut, tu_skut, vodni_hladina_h, vodni_hladina) Then
                        ' A zero velocity keeps the previous travel time, which avoids dividing by
                        ' zero.
                        If vskut <> 0 Then t_old = rm_delka / vskut '(sekundy)
                    End If

                End If

                iI += 1
            Loop While iI <= 5 'pokud bude treba, tak se musi pocitat jeste jednou
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:RunBartoskaOrSumaryMethod", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Method 2 dispatcher. Pipes whose upstream flow time is shorter than the design duration use
    ''' the averaged area. Longer times use the accumulated flow diagram. The link must be
    ''' registered in the link dictionary, otherwise Item throws and the caller's catch logs it.
    ''' DataTransfer is passed by value, so the routines cannot change the caller's copy.
    ''' </summary>
    Private Sub RunMasloMethod(ByVal link As IFeature, ByVal DataTransfer As structRationalMethodSumaryTransfer, ByRef intensity As Double, ByRef rm_t As Double, ByRef q_dest As Double, ByRef q_celk As Double, ByRef vskut As Double, ByRef hskut As Double, ByRef fr_skut As Double, ByRef tu_skut As Double)
        CheckFlowDiagram(rm_maslo_link_dict_of_flow_diagram.Item(link.sellaTiaID))
        If DataTransfer.rm_t < RationalMethodDesignRainDuration Then
            RunMasloMethod_ByAverage(link, DataTransfer, intensity, rm_t, q_dest, q_celk, vskut, hskut, fr_skut, tu_skut)
        Else
            RunMasloMethod_ByFlowDiagram(link, DataTransfer, intensity, rm_t, q_dest, q_celk, vskut, hskut, fr_skut, tu_skut)
        End If
        CheckFlowDiagram(rm_maslo_link_dict_of_flow_diagram.Item(link.sellaTiaID))
    End Sub
    ''' <summary>
    ''' Takes the mean of the flow from the upstream reduced area alone and the flow from the area
    ''' including this link, both at the design-duration intensity. Example: 2.0 ha accumulated, 0.4
    ''' ha local and 150 l/s/ha give 0.24 and 0.30, a mean of 0.27 m3/s. Dry-weather parts are
    ''' added, the pipe is sized and calculated, and the travel time in whole seconds extends this
    ''' link's diagram by its own reduced area.
    ''' </summary>
    Private Sub RunMasloMethod_ByAverage(ByVal link As IFeature, ByVal DataTransfer As structRationalMethodSumaryTransfer, ByRef intensity As Double, ByRef rm_t As Double, ByRef q_dest As Double, ByRef q_celk As Double, ByRef vskut As Double, ByRef hskut As Double, ByRef fr_skut As Double, ByRef tu_skut As Double)
        Try
            'GET DATA FROM db's - zjisteni parametru
            Dim rm_state As Integer = sellaTiaObvebexAttributes.GetPipeState(link)
            Dim rm_delka As Double = sellaTiaObvebexAttributes.GetPipeLength(link, False)
            Dim rm_dn As Double = sellaTiaObvebexAttributes.GetPipeProfileHeight(link)
            Dim rm_plocha_red As Double = 0 : If link.DataRow.Item("rm_d_plocha").GetType IsNot GetType(DBNull) Then rm_plocha_red = CDbl(link.DataRow.Item("rm_d_plocha_red"))

            Dim upstream_node As IFeature = sellaTiaObvebexAttributes.GetPipeUpstreamNode(link)
            ' The upstream node's rm_v and rm_h must hold numbers, because CDbl on a DBNull
            ' throws.
            Dim vodni_hladina As Double = CDbl(upstream_node.DataRow.Item("rm_v"))
            Dim vodni_hladina_h As Double = CDbl(upstream_node.DataRow.Item("rm_h"))

            intensity = GetIntensityByTransferTime(RationalMethodDesignRainDuration)
            ' Without a positive intensity the routine leaves every output as the caller passed
            ' it.
            If intensity = Int32.MaxValue OrElse intensity <= 0 Then Exit Sub

            Dim local_t As Single = 0
            Dim Qdes As Double = (DataTransfer.rm_sum_plocha_red - rm_plocha_red) * intensity
            Qdes = Qdes / 1000 'm3/s

            'Here is used only half of the designed area
            Dim Qstart As Double = DataTransfer.rm_sum_plocha_red * intensity
            Qstart = Qstart / 1000 'm3/s

            q_dest = (Qdes + Qstart) / 2

            'q_celk provede, jedna se o pouziti popsane ve slozce 7.9(Ukazka:Souctova metoda kanalizace., str:207
            q_celk = DataTransfer.rm_sum_q_spl + q_dest + DataTransfer.rm_sum_q_bal

            'DN and q_max design
            If rm_state = 2 Then Call sellaTiaObvebexCalculation.DesignPipeByFlow(link, q_celk)

            'zmena vysky profilu
            rm_dn = sellaTiaObvebexAttributes.GetPipeProfileHeight(link)
            If rm_dn = Int32.MaxValue Then rm_dn = 0
            If DataTransfer.rm_dn_max > Math.Round(rm_dn, 3) Then Call sellaTiaObvebexCalculation.AdjustPipeProfileToHeight(link, DataTransfer.rm_dn_max)

            'Pokud se uvitr profilu meni dilci profil za dilci profil, pak treba pri vypoctu prutoku od zacatku prace s takovym usekem nastavit presne tam kde zacina dany usek
            If sellaTiaObvebexCalculation.CalcPipeByFlow(link, q_celk, vskut, hskut, fr_skut, tu_skut, vodni_hladina_h, vodni_hladina) Then
                ' The travel time is rounded to whole seconds, and stays 0 when the calculation
                ' fails or the velocity is 0.
                If vskut <> 0 Then local_t = CInt(rm_delka / vskut)
            End If

            rm_t = DataTransfer.rm_t + local_t / 60

            Dim rm_flow_diagram As List(Of structMasloFlowDiagramRecord) = rm_maslo_link_dict_of_flow_diagram.Item(link.sellaTiaID)
            ' The link's own reduced area is spread over its travel time into 300-second zones of
            ' its diagram.
            Call UpdateFlowDiagram(local_t, rm_plocha_red, rm_flow_diagram)

            rm_maslo_link_dict_of_flow_diagram.Item(link.sellaTiaID) = rm_flow_diagram
            If rm_maslo_writer IsNot Nothing Then
                Dim strWriterLine As New System.Text.StringBuilder
                ' One "average" row: the link ID, travel time in seconds, the mean storm flow and
                ' the two flows it was averaged from, followed by each diagram record as time and
                ' area.
                strWriterLine.Append(String.Format("{1}{0}average{0}{2}{0}{3:0.0000}{0}{4:0.0000}{0}{5:0.0000}", vbTab, link.sellaTiaID, local_t, q_dest, Qdes, Qstart))
                If rm_flow_diagram.Count > 0 Then
                    With rm_flow_diagram
                        For i As Integer = 0 To .Count - 1
                            strWriterLine.Append(String.Format("{0}{1:0.0}{0}{2:0.0000}", vbTab, .Item(i).time, .Item(i).area))
                        Next
                    End With
                End If
                rm_maslo_writer.WriteLine(strWriterLine.ToString)
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:RunMasloMethod_ByAverage", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Tries rain durations in 300-second steps, up to one step beyond the upstream time divided by
    ''' 300. For each duration it takes the intensity at that duration in minutes times the
    ''' representative area from GetAreaOfFlowDiagramSumaryCup, and keeps the largest flow with its
    ''' intensity. The dry-weather parts are then added, and the pipe is sized and calculated.
    ''' Finally the travel time extends the diagram.
    ''' </summary>
    Private Sub RunMasloMethod_ByFlowDiagram(ByVal link As IFeature, ByVal DataTransfer As structRationalMethodSumaryTransfer, ByRef intensity As Double, ByRef rm_t As Double, ByRef q_dest As Double, ByRef q_celk As Double, ByRef vskut As Double, ByRef hskut As Double, ByRef fr_skut As Double, ByRef tu_skut As Double)
        Try
            'GET DATA FROM db's - zjisteni parametru
            Dim rm_state As Integer = sellaTiaObvebexAttributes.GetPipeState(link)
            Dim rm_delka As Double = sellaTiaObvebexAttributes.GetPipeLength(link, False)
            Dim rm_dn As Double = sellaTiaObvebexAttributes.GetPipeProfileHeight(link)
            Dim rm_plocha_red As Double = 0 : If link.DataRow.Item("rm_d_plocha").GetType IsNot GetType(DBNull) Then rm_plocha_red = CDbl(link.DataRow.Item("rm_d_plocha_red"))

            Dim upstream_node As IFeature = sellaTiaObvebexAttributes.GetPipeUpstreamNode(link)
            Dim vodni_hladina As Double = CDbl(upstream_node.DataRow.Item("rm_v"))
            Dim vodni_hladina_h As Double = CDbl(upstream_node.DataRow.Item("rm_h"))

            Dim rm_flow_diagram As List(Of structMasloFlowDiagramRecord) = rm_maslo_link_dict_of_flow_diagram.Item(link.sellaTiaID)
            Dim intervals As Integer = CInt(DataTransfer.rm_t / 300)
            ' The division is rounded up to a whole count. Example: 700 / 300 = 2.33 becomes 2,
            ' and since 600 is below 700 it is raised to 3, so durations of 300 to 1200 s are
            ' tried.
            If 300 * intervals < DataTransfer.rm_t Then intervals += 1

            Dim iT As Integer = 0
            Dim actual_intensity As Double = 0
            Dim actual_area As Double = 0
            q_dest = 0
            For i As Integer = 0 To intervals
                iT = 300 * (i + 1)

                actual_intensity = GetIntensityByTransferTime(iT / 60)
                ' A representative reduced area in ha times an intensity in l/s/ha, divided by
                ' 1000, gives m3/s.
                actual_area = GetAreaOfFlowDiagramSumaryCup(rm_flow_diagram, iT) * actual_intensity
                actual_area = actual_area / 1000 'm3/s
                If actual_area > q_dest Then
                    q_dest = actual_area
                    intensity = actual_intensity
                End If
            Next

            Dim vw As Integer = 0
            'q_celk provede, jedna se o pouziti popsane ve slozce 7.9(Ukazka:Souctova metoda kanalizace., str:207
            q_celk = DataTransfer.rm_sum_q_spl + q_dest + DataTransfer.rm_sum_q_bal

            'DN and q_max design
            If rm_state = 2 Then Call sellaTiaObvebexCalculation.DesignPipeByFlow(link, q_celk)

            'zmena vysky profilu
            rm_dn = sellaTiaObvebexAttributes.GetPipeProfileHeight(link)
            If rm_dn = Int32.MaxValue Then rm_dn = 0
            If DataTransfer.rm_dn_max > Math.Round(rm_dn, 3) Then sellaTiaObvebexCalculation.AdjustPipeProfileToHeight(link, DataTransfer.rm_dn_max)

            'Pokud se uvitr profilu meni dilci profil za dilci profil, pak treba pri vypoctu prutoku od zacatku prace s takovym usekem nastavit presne tam kde zacina dany usek
            If sellaTiaObvebexCalculation.CalcPipeByFlow(link, q_celk, vskut, hskut, fr_skut, tu_skut, vodni_hladina_h, vodni_hladina) Then
                vw = CInt(rm_delka / vskut) '(sekundy)
            End If

            rm_t = DataTransfer.rm_t + vw / 60

            ' The travel time is applied in whole seconds, from CInt.
            Call UpdateFlowDiagram(vw, rm_plocha_red, rm_flow_diagram)

            rm_maslo_link_dict_of_flow_diagram.Item(link.sellaTiaID) = rm_flow_diagram
            If rm_maslo_writer IsNot Nothing Then
                Dim strWriterLine As New System.Text.StringBuilder
                ' The last column, 1000 * flow / intensity, gives back the representative reduced
                ' area in ha behind the chosen flow.
                strWriterLine.Append(String.Format("{1}{0}diagram{0}{2}{0}{3:0.0000}{0}{4:0.0}{0}{5:0.0000}", vbTab, link.sellaTiaID, vw, q_dest, intensity, 1000 * q_dest / intensity))
                If rm_flow_diagram.Count > 0 Then
                    With rm_flow_diagram
                        For i As Integer = 0 To .Count - 1
                            strWriterLine.Append(String.Format("{0}{1:0.0}{0}{2:0.0000}", vbTab, .Item(i).time, .Item(i).area))
                        Next
                    End With
                End If
                rm_maslo_writer.WriteLine(strWriterLine.ToString)
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:RunMasloMethod_ByFlowDiagram", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' One zone of a flow diagram: time is the zone's end in seconds, usually a multiple of 300
    ''' except for the last zone, and area is the reduced area in ha collected in that zone.
    ''' </summary>
    Private Structure structMasloFlowDiagramRecord
        Public time As Single
        Public area As Double
        Public Sub New(ByVal in_time As Single, ByVal in_area As Double)
            time = in_time
            area = in_area
        End Sub
    End Structure
    ''' <summary>
    ''' Adds local_area, spread evenly over local_t seconds, after the diagram's end. The current
    ''' 300-second zone is filled first, and the rest goes into new zones. Example on an empty
    ''' diagram: 700 s with 1.4 ha gives (300, 0.6), (600, 0.6) and (700, 0.2). Appending 200 s with
    ''' 0.5 ha to a last record (700, 0.2) gives (900, 0.7).
    ''' </summary>
    Private Sub UpdateFlowDiagram(ByVal local_t As Single, ByVal local_area As Double, ByRef flow_diagram As List(Of structMasloFlowDiagramRecord))
        Try
            CheckFlowDiagram(flow_diagram)
            If flow_diagram.Count = 0 Then
                If local_t <= 300 Then
                    flow_diagram.Add(New structMasloFlowDiagramRecord(local_t, local_area))
                Else
                    Dim major_time As Integer = 0
                    Dim hlp_dh As Double = 0
                    Dim hlp_area As Double = local_area
                    Do
                        major_time += 1
                        hlp_dh = LinearInterpolation(0, 0, local_t, hlp_area, 300)
                        flow_diagram.Add(New structMasloFlowDiagramRecord(major_time * 300, hlp_dh))
                        local_t -= 300
                        hlp_area -= hlp_dh
                    Loop While local_t > 300
                    flow_diagram.Add(New structMasloFlowDiagramRecord(major_time * 300 + local_t, hlp_area))
                End If
            Else
                Dim iltft As Integer = flow_diagram.Count - 1
                Dim ltft As structMasloFlowDiagramRecord = flow_diagram.Item(iltft)
                ' Converting the quotient to Integer rounds to nearest, and the next line lowers
                ' it when it rounded up, which gives the floor. Example: 500 / 300 = 1.67 becomes
                ' 2, then 1, so the zone starts at 300.
                Dim major_time As Integer = ltft.time / 300
                If 300 * major_time > ltft.time Then major_time -= 1

                Dim pre_time As Integer = major_time * 300
                ' If the addition still ends inside the current zone, the last record simply grows
                ' in both time and area.
                If ltft.time + local_t <= pre_time + 300 Then
                    'posledni ltft.time in flow_diagram
                    ltft.time += local_t
                    ltft.area += local_area
                    flow_diagram.Item(iltft) = ltft
                Else
                    'pre_time <= ltft.time
                    Dim hlp_dh As Double = LinearInterpolation(pre_time, 0, ltft.time + local_t, ltft.area + local_area, pre_time + 300)
                    Dim hlp_area As Double = ltft.area + local_area - hlp_dh
                    local_t = ltft.time + local_t - (pre_time + 300)
                    ltft.time = pre_time + 300
                    ltft.area = hlp_dh
                    flow_diagram.Item(iltft) = ltft
                    'pre_time + 300 <= ltft.time

                    pre_time += 300
                    ' Each full 300-second slice gets the area in proportion to its time: 300 /
                    ' remaining seconds of what is left.
                    Do While local_t > 300
                        hlp_dh = LinearInterpolation(0, 0, local_t, hlp_area, 300)
                        flow_diagram.Add(New structMasloFlowDiagramRecord(pre_time + 300, hlp_dh))
                        pre_time += 300
                        local_t -= 300
                        hlp_area -= hlp_dh
                    Loop
                    flow_diagram.Add(New structMasloFlowDiagramRecord(pre_time + local_t, hlp_area))
                End If
            End If
            CheckFlowDiagram(flow_diagram)
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:UpdateFlowDiagram", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Returns a representative reduced area for a rain lasting time_to_zone_end seconds. Each zone
    ''' becomes a trapezoid in time: zero until the zone starts, rising to the zone area at its end,
    ''' flat until the rain duration plus the zone start, then falling to zero over the zone's
    ''' length. The trapezoids are summed on a common time grid. A level is then lowered from the
    ''' peak until the curve above it spans at least 300 seconds, and the centroid height of that
    ''' cap is the result.
    ''' </summary>
    Private Function GetAreaOfFlowDiagramSumaryCup(ByVal flow_diagram As List(Of structMasloFlowDiagramRecord), ByVal time_to_zone_end As Integer) As Double
        Try
            Dim c_diagram As New List(Of structMasloFlowDiagramRecord)
            Dim add_up_to_5min_diagram As Single = 0
            Dim zone_end_diff_time As Single = 0

            ' The grid starts at time 0 and takes every zone end, then continues in 300-second
            ' steps from the second-to-last zone end until it reaches the rain duration. It ends
            ' one zone length later.
            c_diagram.Add(New structMasloFlowDiagramRecord(0, 0))
            ' flow_diagram.Count - 1 >= 0, must be acording flow diagramm creation way
            Dim i_last As Integer = flow_diagram.Count - 1
            For i As Integer = 0 To i_last
                c_diagram.Add(New structMasloFlowDiagramRecord(flow_diagram.Item(i).time, 0))
            Next
            add_up_to_5min_diagram = flow_diagram.Item(i_last - 1).time
            ' i_last - 1 >= 0, limit diff between start of both subsequent's 5,10,20,... min limits times (5*60, 10*60, 20*60, ... s)
            zone_end_diff_time = flow_diagram.Item(i_last).time - add_up_to_5min_diagram

            add_up_to_5min_diagram += 300
            c_diagram.Add(New structMasloFlowDiagramRecord(add_up_to_5min_diagram, 0))
            Do While add_up_to_5min_diagram < time_to_zone_end
                add_up_to_5min_diagram += 300
                c_diagram.Add(New structMasloFlowDiagramRecord(add_up_to_5min_diagram, 0))
            Loop
            ' The extra end point leaves room for the falling side of the last trapezoid.
            c_diagram.Add(New structMasloFlowDiagramRecord(add_up_to_5min_diagram + zone_end_diff_time, 0))


            'transfer of single summary diagram on time grid ot outflow diagram
            i_last = flow_diagram.Count - 1
            Dim transfer_list As New List(Of structMasloFlowDiagramRecord) 'jsou zde danu jen jednotlive zony po 5 (300-s), 10 (600-s), 15 (900-s) a 20 (1200-s) min. dle Te
            Dim add_up_to_5min_transfer As New structMasloFlowDiagramRecord()
            Dim i_transfer_list_last As Integer = c_diagram.Count - 1
            Dim ratio_hood As Double = 0

            For iZone As Integer = 0 To i_last
                transfer_list.Clear()

                add_up_to_5min_diagram = iZone * 300
                ' The zone starts where the previous record ends, and the first zone starts at 0.
                If iZone = 0 Then add_up_to_5min_diagram = 0 Else add_up_to_5min_diagram = flow_diagram.Item(iZone - 1).time

                For iI As Integer = 0 To i_transfer_list_last

                    ' Before the zone end the trapezoid is zero until the zone start, then rises
                    ' linearly from zero at the start to the zone area at the end.
                    If c_diagram.Item(iI).time < flow_diagram.Item(iZone).time Then
                        If c_diagram.Item(iI).time < add_up_to_5min_diagram Then
                            transfer_list.Add(New structMasloFlowDiagramRecord(c_diagram.Item(iI).time, 0))
                        Else
                            ratio_hood = LinearInterpolation(add_up_to_5min_diagram, 0, flow_diagram.Item(iZone).time, flow_diagram.Item(iZone).area, c_diagram.Item(iI).time)
                            transfer_list.Add(New structMasloFlowDiagramRecord(c_diagram.Item(iI).time, ratio_hood))
                        End If

                    ElseIf c_diagram.Item(iI).time = flow_diagram.Item(iZone).time Then
                        transfer_list.Add(New structMasloFlowDiagramRecord(c_diagram.Item(iI).time, flow_diagram.Item(iZone).area))
                        ' From here on, the falling side lasts as long as this zone, measured from
                        ' its start to its end.
                        zone_end_diff_time = flow_diagram.Item(iZone).time - add_up_to_5min_diagram
                    ElseIf c_diagram.Item(iI).time <= time_to_zone_end + add_up_to_5min_diagram Then
                        transfer_list.Add(New structMasloFlowDiagramRecord(c_diagram.Item(iI).time, flow_diagram.Item(iZone).area))
                    ElseIf c_diagram.Item(iI).time <= time_to_zone_end + add_up_to_5min_diagram + zone_end_diff_time Then
                        ratio_hood = LinearInterpolation(time_to_zone_end + add_up_to_5min_diagram, flow_diagram.Item(iZone).area, time_to_zone_end + add_up_to_5min_diagram + zone_end_diff_time, 0, c_diagram.Item(iI).time)
                        transfer_list.Add(New structMasloFlowDiagramRecord(c_diagram.Item(iI).time, ratio_hood))
                    Else
                        transfer_list.Add(New structMasloFlowDiagramRecord(c_diagram.Item(iI).time, 0))
                    End If

                Next
                ' Each zone's trapezoid is added point by point onto the shared grid.
                For iI As Integer = 0 To i_transfer_list_last
                    add_up_to_5min_transfer = c_diagram.Item(iI)
                    add_up_to_5min_transfer.area += transfer_list.Item(iI).area
                    c_diagram.Item(iI) = add_up_to_5min_transfer
                Next
            Next

            i_last = c_diagram.Count - 1
            Dim x() As Double = New Double(i_last) {}
            Dim y() As Double = New Double(i_last) {}
            Dim max_y As Double = 0
            For i As Integer = 0 To i_last
                x(i) = c_diagram.Item(i).time
                y(i) = c_diagram.Item(i).area
                If max_y < c_diagram.Item(i).area Then max_y = c_diagram.Item(i).area
            Next
            ' An all-zero curve has no cap, so the area is 0.
            If max_y = 0 Then Return 0

            Dim line_x() As Double = New Double(1) {}
            Dim line_y() As Double = New Double(1) {}
            line_x(0) = c_diagram.Item(0).time
            line_y(0) = max_y
            line_x(1) = c_diagram.Item(i_last).time
            line_y(1) = max_y
            Dim i_inter_cykl As Integer = 0
            Dim inter_dt As Double = 0
            Dim inter_x As New List(Of Double)
            Dim inter_y As New List(Of Double)
            Do
                ' The level drops by 0.0001 ha per step, for at most 100000 steps. A level that
                ' reaches 0 ends the search at the last positive level.
                line_y(0) -= 0.0001
                If line_y(0) <= 0 Then line_y(0) = line_y(1) : Exit Do
                line_y(1) = line_y(0)
                inter_x.Clear()
                inter_y.Clear()
                inter_dt = 0
                i_inter_cykl += 1
                If PolylineLineIntersectionPoints(x, y, line_x, line_y, inter_x, inter_y) Then
                    ' Only the first two crossings are used. Their distance must reach 300 seconds
                    ' before the search stops.
                    If inter_x.Count > 1 Then inter_dt = inter_x.Item(1) - inter_x.Item(0)
                End If
            Loop While inter_dt < 300 AndAlso i_inter_cykl <= 100000

            Dim rec_of_cw_diagram As New List(Of unEdPoint) '1, 2, i., n
            ' The cap polygon runs from the first crossing along every grid point strictly between
            ' the crossings to the second crossing, with both ends at the final level.
            rec_of_cw_diagram.Add(New unEdPoint(inter_x.Item(0), line_y(0), 0))
            i_last = c_diagram.Count - 1
            Try
                For i As Integer = 0 To i_last
                    If inter_x.Item(0) < x(i) AndAlso x(i) < inter_x.Item(1) Then rec_of_cw_diagram.Add(New unEdPoint(x(i), y(i), 0))
                Next
            Catch ex As Exception
                GlobalWriteError("sellaTiaObvebexRationalMethod:GetAreaOfFlowDiagramSumaryCup", ex, "")
            End Try
            rec_of_cw_diagram.Add(New unEdPoint(inter_x.Item(1), line_y(0), 0))
            ' The ring is reversed when AreaOfPolygon returns a positive value, so the centroid is
            ' always taken from a ring of the same orientation.
            If AreaOfPolygon(rec_of_cw_diagram) > 0 Then rec_of_cw_diagram.Reverse()
            Return GetCentroidOfPolygon(rec_of_cw_diagram).Y
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:GetAreaOfFlowDiagramSumaryCup", ex, "")
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Gives a node the diagram of its upstream links. With one link the diagram is copied. With
    ''' several, the link whose diagram ends latest is the base. The other diagrams are shifted
    ''' later so that they all end at the same time, and each base record adds the shifted diagram's
    ''' value at its time. Links missing from the dictionary are ignored, and when none is
    ''' registered the node keeps its old diagram.
    ''' </summary>
    Private Sub SummarizeFlowDiagrams(ByVal node As IFeature, ByVal ListOfUpstreamLinks As List(Of IFeature))
        Try
            If ListOfUpstreamLinks Is Nothing OrElse ListOfUpstreamLinks.Count = 0 Then Exit Sub

            If ListOfUpstreamLinks.Count = 1 Then
                Call HandOverFlowDiagram(ListOfUpstreamLinks.Item(0), node)
            Else
                Dim inFlowDiagram As List(Of structMasloFlowDiagramRecord) = rm_maslo_node_dict_of_flow_diagram.Item(node.sellaTiaID)
                CheckFlowDiagram(inFlowDiagram)

                Dim lnk_flw_dgr As List(Of structMasloFlowDiagramRecord) = Nothing
                Dim max_end_time As Single = -1
                Dim last_index As Integer = ListOfUpstreamLinks.Count - 1
                Dim li As Integer = 0
                Dim i_lnk_with_max_flow_time As Integer = -1
                For i As Integer = 0 To last_index
                    If rm_maslo_link_dict_of_flow_diagram.ContainsKey(ListOfUpstreamLinks.Item(i).sellaTiaID) Then
                        lnk_flw_dgr = rm_maslo_link_dict_of_flow_diagram.Item(ListOfUpstreamLinks.Item(i).sellaTiaID)
                        li = lnk_flw_dgr.Count - 1
                        If max_end_time < lnk_flw_dgr.Item(li).time Then
                            max_end_time = lnk_flw_dgr.Item(li).time
                            i_lnk_with_max_flow_time = i
                        End If
                    End If
                Next
                If i_lnk_with_max_flow_time < 0 Then Exit Sub

                Dim summ_flw_dgr As New List(Of structMasloFlowDiagramRecord)
                lnk_flw_dgr = rm_maslo_link_dict_of_flow_diagram.Item(ListOfUpstreamLinks.Item(i_lnk_with_max_flow_time).sellaTiaID)
                For i As Integer = 0 To lnk_flw_dgr.Count - 1
                    Dim sfd_r As New structMasloFlowDiagramRecord(lnk_flw_dgr.Item(i).time, lnk_flw_dgr.Item(i).area)
                    summ_flw_dgr.Add(sfd_r)
                Next

                CheckFlowDiagram(inFlowDiagram)
                CheckFlowDiagram(summ_flw_dgr)

                Dim hlp_time_diff As Single = 0
                Dim delay_time As Integer = 0

                last_index = ListOfUpstreamLinks.Count - 1
                li = summ_flw_dgr.Count - 1
                For i As Integer = 0 To last_index
                    If i <> i_lnk_with_max_flow_time Then
                        If rm_maslo_link_dict_of_flow_diagram.ContainsKey(ListOfUpstreamLinks.Item(i).sellaTiaID) Then
                            lnk_flw_dgr = rm_maslo_link_dict_of_flow_diagram.Item(ListOfUpstreamLinks.Item(i).sellaTiaID)
                            delay_time = lnk_flw_dgr.Count - 1
                            ' The shift aligns the end times. Example: a base ending at 900 s and
                            ' another diagram ending at 600 s give a shift of 300 s.
                            hlp_time_diff = max_end_time - lnk_flw_dgr.Item(delay_time).time

                            ' Values are read at the base record times only. A shifted diagram
                            ' that extends before the base's first record contributes nothing
                            ' earlier than that record.
                            For ii As Integer = li To 0 Step -1
                                Dim control_rec As structMasloFlowDiagramRecord = summ_flw_dgr.Item(ii)
                                For iii As Integer = delay_time To 0 Step -1
                                    Dim delayed_time As Single = hlp_time_diff + lnk_flw_dgr.Item(iii).time
                                    If control_rec.time = delayed_time Then
                                        control_rec.area += lnk_flw_dgr.Item(iii).area
                                        Exit For
                                    ElseIf control_rec.time < delayed_time Then
                                        If iii > 0 Then
                                            ' Between two shifted records the value is
                                            ' interpolated linearly. Before the first shifted
                                            ' record it rises from 0 at the shift time.
                                            If control_rec.time >= (hlp_time_diff + lnk_flw_dgr.Item(iii - 1).time) Then
                                                control_rec.area += LinearInterpolation(hlp_time_diff + lnk_flw_dgr.Item(iii - 1).time, lnk_flw_dgr.Item(iii - 1).area, hlp_time_diff + lnk_flw_dgr.Item(iii).time, lnk_flw_dgr.Item(iii).area, control_rec.time)
                                                Exit For
                                            End If
                                        ElseIf control_rec.time >= hlp_time_diff Then
                                            control_rec.area += LinearInterpolation(hlp_time_diff, 0, hlp_time_diff + lnk_flw_dgr.Item(iii).time, lnk_flw_dgr.Item(iii).area, control_rec.time)
                                            Exit For
                                        End If
                                    End If
                                Next
                                summ_flw_dgr.Item(ii) = control_rec
                            Next
                        End If
                    End If
                Next
                CheckFlowDiagram(summ_flw_dgr)

                ' The combined list replaces the node's diagram.
                rm_maslo_node_dict_of_flow_diagram.Item(node.sellaTiaID) = summ_flw_dgr
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:SummarizeFlowDiagrams", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Copies a diagram record by record between the node and link dictionaries. A source in the
    ''' k_uzel table means node to link, anything else means link to node. An unregistered link ends
    ''' the call without change. The target list is cleared and refilled in place, so the dictionary
    ''' keeps the same list object.
    ''' </summary>
    Private Sub HandOverFlowDiagram(ByVal from_f As IFeature, ByVal to_f As IFeature)
        Try
            Dim flow_from As List(Of structMasloFlowDiagramRecord) = Nothing
            Dim flow_to As List(Of structMasloFlowDiagramRecord) = Nothing

            If String.Equals(from_f.Parent.Name, "k_uzel") Then
                'from node to link
                If Not rm_maslo_link_dict_of_flow_diagram.ContainsKey(to_f.sellaTiaID) Then Exit Sub
                flow_from = rm_maslo_node_dict_of_flow_diagram.Item(from_f.sellaTiaID)
                flow_to = rm_maslo_link_dict_of_flow_diagram.Item(to_f.sellaTiaID)
            Else
                'from link to node
                If Not rm_maslo_link_dict_of_flow_diagram.ContainsKey(from_f.sellaTiaID) Then Exit Sub
                flow_from = rm_maslo_link_dict_of_flow_diagram.Item(from_f.sellaTiaID)
                flow_to = rm_maslo_node_dict_of_flow_diagram.Item(to_f.sellaTiaID)
            End If

            If flow_to.Count > 0 Then flow_to.Clear()

            For i As Integer = 0 To flow_from.Count - 1
                Dim sfd_r As New structMasloFlowDiagramRecord(flow_from.Item(i).time, flow_from.Item(i).area)
                flow_to.Add(sfd_r)
            Next

            If String.Equals(from_f.Parent.Name, "k_uzel") Then
                'from node to link
                rm_maslo_link_dict_of_flow_diagram.Item(to_f.sellaTiaID) = flow_to
            Else
                'from link to node
                rm_maslo_node_dict_of_flow_diagram.Item(to_f.sellaTiaID) = flow_to
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:HandOverFlowDiagram", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Gives each registered outflow link the node's diagram with every area multiplied by that
    ''' link's flow share. Example: a share of 0.25 turns (600, 0.8) into (600, 0.2). An empty node
    ''' diagram leaves the link diagrams untouched.
    ''' </summary>
    Private Sub SpreadFlowDiagrams(ByVal node As IFeature, ByVal ListOfDownstreamLinks As List(Of IFeature), ByVal bIsOutflowLink() As Boolean, ByVal arr_ratio() As Double)
        Try
            'For first version, may be modified in future to from-to are fit by flow ratio
            Dim dff_flow_from As List(Of structMasloFlowDiagramRecord) = rm_maslo_node_dict_of_flow_diagram.Item(node.sellaTiaID)
            If dff_flow_from.Count > 0 Then
                Dim flow_to As List(Of structMasloFlowDiagramRecord) = Nothing
                Dim last_index_links As Integer = ListOfDownstreamLinks.Count - 1
                Dim last_index_nodes As Integer = dff_flow_from.Count - 1

                For i As Integer = 0 To last_index_links
                    If bIsOutflowLink(i) Then
                        If rm_maslo_link_dict_of_flow_diagram.ContainsKey(ListOfDownstreamLinks.Item(i).sellaTiaID) Then
                            flow_to = rm_maslo_link_dict_of_flow_diagram.Item(ListOfDownstreamLinks.Item(i).sellaTiaID)
                            If flow_to.Count > 0 Then flow_to.Clear()
                            For ii As Integer = 0 To last_index_nodes
                                Dim sfd_r As New structMasloFlowDiagramRecord(dff_flow_from.Item(ii).time, arr_ratio(i) * dff_flow_from.Item(ii).area)
                                flow_to.Add(sfd_r)
                            Next
                            rm_maslo_link_dict_of_flow_diagram.Item(ListOfDownstreamLinks.Item(i).sellaTiaID) = flow_to
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:SpreadFlowDiagrams", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Logs the first place where a record's time is earlier than the previous record's time. It
    ''' neither reorders nor throws, and lists with fewer than two records pass.
    ''' </summary>
    Private Sub CheckFlowDiagram(ByVal flow_diagram As List(Of structMasloFlowDiagramRecord))
        Dim last_index As Integer = flow_diagram.Count
        If last_index > 1 Then
            For i As Integer = 1 To last_index - 1
                If flow_diagram.Item(i).time < flow_diagram.Item(i - 1).time Then
                    GlobalWriteError("sellaTiaObvebexRationalMethod:CheckFlowDiagram", Nothing, "Error in MasloFlowDiagramRecord time order")
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Builds warning text from the stored Froude number (missing, equal to 1 or above 1), the
    ''' shear stress (missing or below 4), and the slope and profile height. The slope warnings are
    ''' for a slope above 35 with a height of at most 1, or above 30 with a height of at least 1, so
    ''' a height of exactly 1 matches the first test. The warnings are appended to any existing
    ''' rm_pozn with "; " and cut at 250 characters.
    ''' </summary>
    Private Sub RunAdditionalChecks_Pipe(ByVal link As IFeature)
        Try
            Dim dpar As Double = 0
            Dim stmp As New System.Text.StringBuilder
            dpar = sellaTiaObvebexAttributes.GetPipeRealFroudeNumber(link)
            If dpar = Int32.MaxValue Then
                stmp.Append("Froudovo číslo nebylo spočteno; ")
            ElseIf dpar = 1 Then
                stmp.Append("kritické proudění (Fr=1); ")
            ElseIf dpar > 1 Then
                stmp.Append("bystřinné proudění (Fr>1); ")
            End If

            dpar = sellaTiaObvebexAttributes.GetPipeRealShearStress(link)
            If dpar = Int32.MaxValue Then
                stmp.Append("tečné napětí nebylo spočteno; ")
            ElseIf dpar < 4 Then
                stmp.Append("hrozí zanášení sedimenty (?<4); ")
            End If

            dpar = sellaTiaObvebexAttributes.GetPipeSlope(link, False)
            If dpar = Int32.MaxValue Then
                stmp.Append("sklon není určen")
            Else
                Dim dDn As Double = sellaTiaObvebexAttributes.GetPipeProfileHeight(link)
                If dDn = Int32.MaxValue Then
                    stmp.Append("výška profilu není určena; ")
                ElseIf dpar > 35 AndAlso dDn <= 1 Then
                    stmp.Append("provzdušněný proud (s>35&h=<1); ")
                ElseIf dpar > 30 AndAlso dDn >= 1 Then
                    stmp.Append("provzdušněný proud (s>30&h>=1); ")
                End If
            End If

            Dim prov As String = String.Empty
            If link.DataRow.Item("rm_pozn").GetType IsNot GetType(DBNull) Then prov = link.DataRow.Item("rm_pozn").ToString
            If stmp.Length > 0 Then
                If prov.Length < 1 Then
                    prov = stmp.ToString
                Else
                    prov &= "; " & stmp.ToString
                End If
                If prov.Length > 250 Then prov = prov.Substring(0, 250)
                link.DataRow.Item("rm_pozn") = prov
            Else
                ' With no warnings, an empty note is stored as DBNull, while an existing note is
                ' left as it is.
                If prov.Length < 1 Then link.DataRow.Item("rm_pozn") = DBNull.Value
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexRationalMethod:RunAdditionalChecks_Pipe", ex, "")
        End Try
    End Sub

#End Region

End Module
