' Reads and writes the attribute columns of the network features held in
' sellaTiaObvebexMain.sellaTiaService: pipe sections in k_usek, nodes in k_uzel, pumps in
' k_cerpadlo, weirs in k_preliv, catchments in povodi, and node inflows, plus the c_material
' lookup table. The accessors go through the feature's DataRow. On the way out they turn DBNull
' into a sentinel, and on the way in they turn the sentinel back into DBNull. A few methods
' combine others: the profile check joins profile, material and roughness data, and slopes and
' depths fall back on node levels and geometry when pipe values are empty. Setting a node invert
' clears pipe end levels that no longer lie above it. The Check…ColumnsExist functions add result
' columns to the live tables, and they have to run before the setters that skip or throw on an
' absent column.
Option Explicit On


Imports sellaTia
Imports sellaTia.TypeLib
Imports sellaTia.Common

''' <summary>
''' Conventions shared by the accessors: a missing number reads as Integer.MaxValue and a missing
''' text as String.Empty, except the pipe profile type, which uses -1. Most getters catch any
''' exception, log it through GlobalWriteError with a location tag and return the sentinel, so a
''' missing column also reads as missing. The plain setters have no Try, so an absent column or a
''' value of the wrong type throws to the caller. The setters for result columns check
''' Columns.Contains first and do nothing when the column is absent.
''' </summary>
Friend Module sellaTiaObvebexAttributes

    ''' <summary>
    ''' The getters below return this number for a missing value, and the setters treat it as "clear
    ''' the cell". Because Double results are compared with it using =, a real stored value of
    ''' exactly 2147483647 cannot be told apart from a missing one.
    ''' </summary>
    Public Const NULL_VALUE As Integer = Integer.MaxValue

    ''' <summary>
    ''' The values of HydraulicCalculationAuthor, the index of the settings dialogue's combo:
    ''' STOKA (Colebrook-White) reads the roughness k, CHEZY (Manning) and BERNOULLI the coefficient n.
    ''' </summary>
    Friend Enum CalculationAuthor
        ''' <summary>
        ''' These numbers are compared with HydraulicCalculationAuthor when the roughness is chosen;
        ''' any other setting selects neither k nor n, so the roughness lookups find nothing.
        ''' </summary>
        STOKA = 0
        CHEZY = 1
        BERNOULLI = 2
    End Enum

    ''' <summary>
    ''' Node types of the auto-CSO tool, in the order of its divider combo.
    ''' </summary>
    Friend Enum NodeObvebexType
        CSO_ZBERATEL = 0
    End Enum

    ' materiály
    Friend Function GetMaterialRoughnessParameters(ByVal c_material As String, ByRef k As Double, ByRef n As Double) As Boolean
        ' Looks up the first c_material row whose nazev equals the given material and copies its k
        ' and n into the ByRef arguments. The flag turns False when no row matches or when either
        ' cell is empty, but whichever value is present is still copied. For that reason callers
        ' seed k and n with -1 and test those values rather than the flag. When nothing matches,
        ' both arguments keep the values the caller passed in.
        Dim b_return As Boolean = True
        Try
            ' Builds a DataTable.Select filter. A single quote inside the name is doubled so the
            ' name stays inside the quoted literal, and Nothing is turned into an empty name,
            ' which matches only rows whose nazev is empty.
            Dim s_sql As String = String.Format("nazev='{0}'", If(c_material, String.Empty).Replace("'", "''"))
            Dim results() As DataRow = sellaTiaObvebexMain.sellaTiaService.Table("c_material").DataTable.Select(s_sql)
            ' Nothing converts to 0 in this comparison, so the test means "at least one matching
            ' row". When several rows match, only the first one is read.
            If results.Length > Nothing Then
                ' Comparing the type name with System.DBNull is the same empty-cell test that the
                ' other getters make with GetType(DBNull).
                If Not results(0)("k").[GetType].FullName = "System.DBNull" Then
                    k = results(0)("k")
                Else
                    b_return = False
                End If
                If Not results(0)("n").[GetType].FullName = "System.DBNull" Then
                    n = results(0)("n")
                Else
                    b_return = False
                End If
            Else
                b_return = False
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetMaterialRoughnessParameters", ex, "")
        End Try
        Return b_return
    End Function

    Friend Function GetMaterialThickness(ByVal c_material As String) As Double
        ' Starts at the missing-value sentinel, which is what comes back for an unknown material,
        ' an empty thickness cell or any exception.
        Dim d_return As Double = Integer.MaxValue
        Try
            Dim s_sql As String = String.Format("nazev='{0}'", If(c_material, String.Empty).Replace("'", "''"))
            ' Uses the same quoted and escaped filter as the roughness lookup, so a material name
            ' resolves to the same row in both.
            Dim results() As DataRow = sellaTiaObvebexMain.sellaTiaService.Table("c_material").DataTable.Select(s_sql)
            If results.Length > Nothing Then
                If Not results(0)("thickness").[GetType].FullName = "System.DBNull" Then
                    d_return = results(0)("thickness")
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetMaterialThickness", ex, "")
        End Try
        Return d_return
    End Function

    Friend Function GetListOfMaterials() As List(Of String)
        ' There is no Try here: an empty nazev cell makes CStr throw on DBNull, and that exception
        ' reaches the caller. The list keeps table order and keeps any duplicates.
        Dim query = sellaTiaObvebexMain.sellaTiaService.Table("c_material").DataTable.AsEnumerable().Select(Function(r) CStr(r("nazev"))).ToList
        Return query
    End Function

    ' potrubí
    Friend Function GetPipeProfileCharacteristics(ByVal usek As IFeature, ByRef intType As Integer, ByRef dSirka As Double, ByRef dVyska As Double, ByRef wkbType As sellaTia.Common.enumWKBGeometry, ByRef x() As Double, ByRef y() As Double, ByRef dDrsnost As Double) As Boolean
        ' Collects what a calculation needs for one section: the profile type, width and height,
        ' and for named polygon profiles also the WKB type and the x/y outline from
        ' CommonData.GetProfileParameters. For non-weirs it then adds the roughness for the active
        ' calculation author. It returns True only when the shape is usable and, for non-weirs, a
        ' roughness was also found. The type, width, height and arrays are reset first so a failed
        ' call never hands back a previous call's shape; wkbType and dDrsnost are written only on
        ' the paths that fill them.
        Try
            intType = -1
            dSirka = Integer.MaxValue
            dVyska = Integer.MaxValue
            ' Empty arrays rather than Nothing, so callers can read Length even after a False
            ' result.
            x = {}
            y = {}
            Dim b_preliv As Boolean = False
            ' Weirs are recognised by the name of their parent table, not by a column. They read
            ' their shape code from the same c_profil_typ column as pipes, but the Select below
            ' interprets the codes differently for the two kinds.
            If String.Equals(usek.Parent.Name, "k_preliv") Then b_preliv = True

            If b_preliv Then
                ' An empty shape cell gives Integer.MaxValue here rather than -1. It therefore
                ' passes the intType > -1 guard and ends in Case Else with b_ok False.
                intType = GetWeirOverflowShape(usek) ' 1 - kruh, 2 - trojúhelník, 3 - polygon 
            Else
                intType = GetPipeProfileType(usek)  ' 0 - polygon, 1 - kruh, 2 - vejce, 3 - MOK, 4 - obdelník
            End If
            ' Width and height come from sirka and vyska for both kinds; the weir accessors read
            ' the same two columns, which is why the pipe getters can be used for weirs here.
            dSirka = GetPipeProfileWidth(usek)
            dVyska = GetPipeProfileHeight(usek)

            ' A weir with no height is given 20 before the guard, so for weirs only the type or
            ' the width can fail the guard below.
            If dVyska = Integer.MaxValue AndAlso b_preliv Then dVyska = 20

            ' A missing type, width or height skips to the final Return False. Zero or negative
            ' dimensions get past this guard and are handled per shape below.
            If intType > -1 AndAlso (dSirka <> Integer.MaxValue) AndAlso (dVyska <> Integer.MaxValue) Then
                Dim b_ok As Boolean = True
                If b_preliv Then
                    Select Case intType
                        ' Weir codes: 1 fills a non-positive height from the width, 2 needs both
                        ' dimensions positive, and 3 loads a named polygon; any other code fails.
                        Case 1
                            If dVyska <= 0 Then dVyska = dSirka
                            If dVyska <= 0 Then b_ok = False
                        Case 2
                            If dVyska <= 0 Then b_ok = False
                            If dSirka <= 0 Then b_ok = False
                        Case 3
                            b_ok = False
                            ' A polygon weir needs a profile name. GetProfileParameters then
                            ' replaces the width and height, fills wkbType and the outline arrays,
                            ' and its result becomes b_ok. Without a name the shape is rejected.
                            Dim s_name As String = GetPipeProfileName(usek)
                            If s_name.Length > 0 Then
                                b_ok = sellaTiaObvebexMain.CommonData.GetProfileParameters(s_name, dSirka, dVyska, wkbType, x, y)
                            End If
                        Case Else
                            b_ok = False
                    End Select
                Else
                    Select Case intType
                        ' Pipe code 0 is the named polygon profile and is resolved the same way as
                        ' weir code 3.
                        Case 0
                            b_ok = False
                            Dim s_name As String = GetPipeProfileName(usek)
                            If s_name.Length > 0 Then
                                b_ok = sellaTiaObvebexMain.CommonData.GetProfileParameters(s_name, dSirka, dVyska, wkbType, x, y)
                            End If
                        Case 1
                            ' A circle with no height takes the width, so sirka 0.3 and vyska 0
                            ' give a 0.3 by 0.3 section. A non-positive width then rejects it.
                            If dVyska <= 0 Then dVyska = dSirka
                            If dVyska <= 0 Then b_ok = False
                        Case 2 ' ShapeType of Egg
                            ' Egg section: a non-positive width is derived as two thirds of the
                            ' height, so vyska 1.5 gives sirka 1.0. A non-positive height leaves
                            ' the derived width non-positive, and the shape fails.
                            If dSirka <= 0 Then dSirka = dVyska * 0.6666666666666666
                            If dSirka <= 0 Then b_ok = False
                        Case 3 ' ShapeType of Horseshoe
                            ' The same kind of derivation with the fixed ratio shown: vyska 1.0
                            ' gives sirka of about 1.577, and vyska 0.634 gives about 1.0.
                            If dSirka <= 0 Then dSirka = dVyska * 1.5772870662460567
                            If dSirka <= 0 Then b_ok = False
                        ' A rectangle needs both dimensions positive; nothing is derived for it.
                        Case 4 ' ShapeType of Rectangle
                            If dVyska <= 0 Then b_ok = False
                            If dSirka <= 0 Then b_ok = False
                        Case Else
                            b_ok = False
                    End Select
                End If

                ' u prelivu už materiál nehledáme
                If b_ok AndAlso Not b_preliv Then
                    ' b_ok is reset, so a valid shape still fails when the section has no material
                    ' name or when its material has no usable value for the active author.
                    b_ok = False
                    Dim s_material As String = GetPipeMaterialName(usek)
                    If s_material.Length > 0 Then
                        ' -1 means "not found". GetMaterialRoughnessParameters leaves these values
                        ' untouched for a missing row or an empty cell, and its own return value
                        ' is not used.
                        Dim k As Double = -1
                        Dim n As Double = -1
                        GetMaterialRoughnessParameters(s_material, k, n)
                        ' Only STOKA, CHEZY and BERNOULLI are handled; any other setting leaves
                        ' b_ok False. The same material yields k under STOKA and n under the other
                        ' two.
                        Select Case sellaTiaObvebexMain.HydraulicCalculationAuthor
                            Case CalculationAuthor.STOKA
                                ' Only negative k fails here, so k = 0 is accepted;
                                ' GetPipeRoughness instead requires k to be above 0.
                                If k < 0 Then
                                    b_ok = False
                                Else
                                    b_ok = True
                                    dDrsnost = k
                                End If
                            Case CalculationAuthor.CHEZY, CalculationAuthor.BERNOULLI
                                If n < 0 Then
                                    b_ok = False
                                Else
                                    b_ok = True
                                    ' Values above 1 are inverted: a stored 75 becomes 1/75 ≈
                                    ' 0.0133, while 0.013 passes unchanged. Zero passes the check
                                    ' above and is returned as 0.
                                    If n > 1 Then n = 1 / n
                                    dDrsnost = n
                                End If
                        End Select
                    End If
                End If

                ' This line is reached only through the guard; exceptions and failed guards both
                ' end at the Return False below.
                Return b_ok
            End If

        Catch ex As Exception
            ' An exception anywhere, including inside GetProfileParameters, is logged, and the
            ' function returns False with whatever outputs had been set up to that point.
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeProfileCharacteristics", ex, "")
        End Try

        Return False
    End Function

    Friend Function GetPipeNetType(ByVal usek As IFeature) As Integer
        Try
            ' The stored c_system_odvodneni code is converted to Integer on return.
            ' generics.PipeType names some of its values. An empty cell reads as Integer.MaxValue.
            If Not usek.DataRow("c_system_odvodneni").[GetType] Is GetType(DBNull) Then Return usek.DataRow("c_system_odvodneni")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeNetType", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    ''' <summary>
    ''' Setter pattern used throughout: the Integer.MaxValue default, whether passed or omitted,
    ''' writes DBNull so the matching getter reads the cell back as missing. Any other value is
    ''' written as it is, with no range check, so SetPipeNetType(usek) with no value clears the
    ''' cell.
    ''' </summary>
    Friend Sub SetPipeNetType(ByRef usek As IFeature, Optional ByVal value As Integer = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            usek.DataRow("c_system_odvodneni") = value
        Else
            usek.DataRow("c_system_odvodneni") = DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' The same pattern for c_stav. The pump, weir, node and catchment state accessors below read
    ''' the same column name on their own tables.
    ''' </summary>
    Friend Function GetPipeState(ByVal usek As IFeature) As Integer
        Try
            If Not usek.DataRow("c_stav").[GetType] Is GetType(DBNull) Then Return usek.DataRow("c_stav")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeNetType", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetPipeState(ByRef usek As IFeature, Optional ByVal value As Integer = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            usek.DataRow("c_stav") = value
        Else
            usek.DataRow("c_stav") = DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' Resolves the feature at the section's FromConnection. It returns Nothing when there is no
    ''' connection, when the FeatureID is empty, or when the named table is not loaded in
    ''' sellaTiaService. The level, slope and depth methods rely on this Nothing to fall back to the
    ''' sentinel.
    ''' </summary>
    Friend Function GetPipeUpstreamNode(ByVal usek As IFeature) As IFeature
        Try
            If Not usek.FromConnection Is Nothing AndAlso usek.FromConnection.FeatureID.Length > 0 AndAlso sellaTiaObvebexMain.sellaTiaService.Tables.ContainsKey(usek.FromConnection.FeatureTable) Then
                Return sellaTiaObvebexMain.sellaTiaService.Table(usek.FromConnection.FeatureTable).Feature(usek.FromConnection.FeatureID)
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeUpstreamNode", ex, "")
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Mirror of GetPipeUpstreamNode over ToConnection. It is used for downstream levels and depths
    ''' and by SetPipeDownstreamLevel.
    ''' </summary>
    Friend Function GetPipeDownstreamNode(ByVal usek As IFeature) As IFeature
        Try
            If Not usek.ToConnection Is Nothing AndAlso usek.ToConnection.FeatureID.Length > 0 AndAlso sellaTiaObvebexMain.sellaTiaService.Tables.ContainsKey(usek.ToConnection.FeatureTable) Then
                Return sellaTiaObvebexMain.sellaTiaService.Table(usek.ToConnection.FeatureTable).Feature(usek.ToConnection.FeatureID)
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeDownstreamNode", ex, "")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the c_povodi value converted to String; an empty cell gives String.Empty.
    ''' </summary>
    Friend Function GetPipeConnectedCatchment(ByVal usek As IFeature) As String
        Try
            If Not usek.DataRow("c_povodi").[GetType] Is GetType(DBNull) Then Return usek.DataRow("c_povodi")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeConnectedCatchment", ex, "")
        End Try
        Return String.Empty
    End Function
    ''' <summary>
    ''' An empty string clears the cell to DBNull, so writing an empty name and reading it back
    ''' gives String.Empty.
    ''' </summary>
    Friend Sub SetPipeConnectedCatchment(ByRef usek As IFeature, Optional ByVal value As String = "")
        If value.Length < 1 Then
            usek.DataRow("c_povodi") = DBNull.Value
        Else
            usek.DataRow("c_povodi") = value
        End If
    End Sub

    ''' <summary>
    ''' Returns the stored delka when present. Otherwise, unless direct_value is True, it measures
    ''' the polyline through the feature's vertexes with LengthOfPolyline. With direct_value True
    ''' only the stored value counts, and an empty cell gives Integer.MaxValue. GetPipeSlope and
    ''' GetPipeDepth use the default, so a section without delka still gets a length from its
    ''' geometry.
    ''' </summary>
    Friend Function GetPipeLength(ByVal usek As IFeature, Optional ByVal direct_value As Boolean = False) As Double
        Try
            If Not usek.DataRow("delka").[GetType] Is GetType(DBNull) Then
                Return usek.DataRow("delka")
            Else
                If Not direct_value Then
                    Return sellaTiaObvebexMath.LengthOfPolyline(usek.GraphicObject.Vertexes)
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeLength", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    ''' <summary>
    ''' Writes the value unrounded; the level setters, by contrast, round to three decimals.
    ''' </summary>
    Friend Sub SetPipeLength(ByRef usek As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            usek.DataRow("delka") = value
        Else
            usek.DataRow("delka") = DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' A stored sklon wins. Otherwise, unless direct_value is True, the slope is computed in per
    ''' mille from the two end levels and the length, and each of these may itself come from the
    ''' nodes or the geometry. Any missing ingredient gives Integer.MaxValue.
    ''' </summary>
    Friend Function GetPipeSlope(ByVal usek As IFeature, Optional ByVal direct_value As Boolean = False) As Double
        Try
            If Not usek.DataRow("sklon").[GetType] Is GetType(DBNull) Then
                Return usek.DataRow("sklon")
            Else
                If Not direct_value Then
                    Dim dL As Double = GetPipeLength(usek)
                    If dL <> Integer.MaxValue Then
                        Dim dH1 As Double = GetPipeUpstreamLevel(usek)
                        Dim dH2 As Double = GetPipeDownstreamLevel(usek)
                        If dH1 <> Integer.MaxValue AndAlso dH2 <> Integer.MaxValue Then
                            ' Per mille: ends at 250.40 and 250.10 over 60 m give 1000 × 0.30 / 60
                            ' = 5.0. A section that rises downstream gives a negative slope. A
                            ' length of 0 gives an infinite or NaN Double, because Double division
                            ' does not throw.
                            Return 1000 * (dH1 - dH2) / dL
                        End If
                    End If
                End If

            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeSlope", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetPipeSlope(ByRef usek As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            usek.DataRow("sklon") = value
        Else
            usek.DataRow("sklon") = DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' The name read here is the key that GetMaterialRoughnessParameters looks up in the nazev
    ''' column of c_material, so it has to match that column's text for a roughness to be found.
    ''' </summary>
    Friend Function GetPipeMaterialName(ByVal usek As IFeature) As String
        Try
            If Not usek.DataRow("c_material").[GetType] Is GetType(DBNull) Then Return usek.DataRow("c_material")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeMaterialName", ex, "")
        End Try
        Return String.Empty
    End Function
    Friend Sub SetPipeMaterialName(ByRef usek As IFeature, Optional ByVal value As String = "")
        If value.Length < 1 Then
            usek.DataRow("c_material") = DBNull.Value
        Else
            usek.DataRow("c_material") = value
        End If
    End Sub

    ''' <summary>
    ''' Picks k or n from the section's material according to HydraulicCalculationAuthor, like the
    ''' roughness step of GetPipeProfileCharacteristics but stricter: only values above 0 are
    ''' returned. No material, no matching row, an empty or non-positive value, or another author
    ''' all give Integer.MaxValue.
    ''' </summary>
    Friend Function GetPipeRoughness(ByVal usek As IFeature) As Double
        Try
            Dim s_material As String = GetPipeMaterialName(usek)
            If s_material.Length > 0 Then
                Dim k As Double = -1
                Dim n As Double = -1
                GetMaterialRoughnessParameters(s_material, k, n)
                Select Case sellaTiaObvebexMain.HydraulicCalculationAuthor
                    Case CalculationAuthor.STOKA
                        If k > 0 Then
                            Return k
                        End If
                    Case CalculationAuthor.BERNOULLI, CalculationAuthor.CHEZY
                        If n > 0 Then
                            ' The same inversion as in GetPipeProfileCharacteristics: a stored 80
                            ' becomes 0.0125.
                            If n > 1 Then n = 1 / n
                            Return n
                        End If
                End Select
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeRoughness", ex, "")
        End Try
        Return Integer.MaxValue
    End Function

    Friend Function GetPipeSewerName(ByVal usek As IFeature) As String
        Try
            ' The c_stoka value is converted to String on return; an empty cell gives
            ' String.Empty.
            If Not usek.DataRow("c_stoka").[GetType] Is GetType(DBNull) Then Return usek.DataRow("c_stoka")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeSewerName", ex, "")
        End Try
        Return String.Empty
    End Function
    Friend Sub SetPipeSewerName(ByRef usek As IFeature, Optional ByVal value As String = "")
        If value.Length < 1 Then
            usek.DataRow("c_stoka") = DBNull.Value
        Else
            usek.DataRow("c_stoka") = value
        End If
    End Sub

    Friend Function GetPipeNote(ByVal usek As IFeature) As String
        Try
            ' ToString is applied before returning, so a cell holding a non-text value still comes
            ' back as its string form.
            If Not usek.DataRow("poznamka").[GetType] Is GetType(DBNull) Then Return usek.DataRow("poznamka").ToString
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeNote", ex, "")
        End Try
        Return String.Empty
    End Function
    Friend Sub SetPipeNote(ByRef usek As IFeature, Optional ByVal value As String = "")
        If value.Length < 1 Then
            usek.DataRow("poznamka") = DBNull.Value
        Else
            usek.DataRow("poznamka") = value
        End If
    End Sub

    ''' <summary>
    ''' Turns an integer nominal size into a circular profile: the number is divided by 1000 for
    ''' both height and width. So 300 gives 0.3 by 0.3, type 1 and the profile name DN300. Type 1 is
    ''' the case that GetPipeProfileCharacteristics treats as a circle.
    ''' </summary>
    Friend Sub SetPipeProfile_Circle(ByVal usek As IFeature, ByVal dn_diameter As Integer)
        Dim d As Double = Convert.ToDouble(dn_diameter) / 1000
        SetPipeProfileHeight(usek, d)
        SetPipeProfileWidth(usek, d)
        SetPipeProfileType(usek, 1)
        SetPipeProfileName(usek, $"DN{dn_diameter}")
    End Sub
    ''' <summary>
    ''' Unlike most getters, a missing type reads as -1, which is what the intType &gt; -1 guard in
    ''' GetPipeProfileCharacteristics tests for.
    ''' </summary>
    Friend Function GetPipeProfileType(ByVal usek As IFeature) As Integer
        Try
            If Not usek.DataRow("c_profil_typ").[GetType] Is GetType(DBNull) Then Return usek.DataRow("c_profil_typ")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeProfileType", ex, "")
        End Try
        Return -1
    End Function
    ''' <summary>
    ''' Clearing writes -1 rather than DBNull, so a cleared type is not empty in the table but still
    ''' reads as missing through GetPipeProfileType.
    ''' </summary>
    Friend Sub SetPipeProfileType(ByRef usek As IFeature, Optional ByVal value As Integer = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            usek.DataRow("c_profil_typ") = value
        Else
            usek.DataRow("c_profil_typ") = -1
        End If
    End Sub

    ''' <summary>
    ''' Reads the sirka column, which the weir width accessors below also read and write on
    ''' k_preliv.
    ''' </summary>
    Friend Function GetPipeProfileWidth(ByVal usek As IFeature) As Double
        Try
            If Not usek.DataRow("sirka").[GetType] Is GetType(DBNull) Then Return usek.DataRow("sirka")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeProfileWidth", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetPipeProfileWidth(ByRef usek As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            usek.DataRow("sirka") = value
        Else
            usek.DataRow("sirka") = DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' Reads the vyska column, which the weir height accessors share. A missing height is filled
    ''' from the width for circles in GetPipeProfileCharacteristics.
    ''' </summary>
    Friend Function GetPipeProfileHeight(ByVal usek As IFeature) As Double
        Try
            If Not usek.DataRow("vyska").[GetType] Is GetType(DBNull) Then Return usek.DataRow("vyska")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeProfileHeight", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetPipeProfileHeight(ByRef usek As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            usek.DataRow("vyska") = value
        Else
            usek.DataRow("vyska") = DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' The profile name used for polygon profiles and passed to CommonData.GetProfileParameters.
    ''' SetPipeProfile_Circle writes it as DN followed by the size.
    ''' </summary>
    Friend Function GetPipeProfileName(ByVal usek As IFeature) As String
        Try
            If Not usek.DataRow("c_profil_nazev").[GetType] Is GetType(DBNull) Then Return usek.DataRow("c_profil_nazev")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeProfileName", ex, "")
        End Try
        Return String.Empty
    End Function
    Friend Sub SetPipeProfileName(ByRef usek As IFeature, Optional ByVal value As String = "")
        If value.Length < 1 Then
            usek.DataRow("c_profil_nazev") = DBNull.Value
        Else
            usek.DataRow("c_profil_nazev") = value
        End If
    End Sub

    ''' <summary>
    ''' A stored vtok is the section's own level at its upstream end. When it is empty, and unless
    ''' direct_value is True, the upstream node's dno stands in. Tables without a vtok column always
    ''' take the node value, even with direct_value True. With neither available the result is
    ''' Integer.MaxValue.
    ''' </summary>
    Friend Function GetPipeUpstreamLevel(ByVal usek As IFeature, Optional ByVal direct_value As Boolean = False) As Double
        Try
            Dim s_header As String = "vtok"

            ' The column check keeps a table without vtok from throwing; a throw would end in the
            ' Catch and skip the node fallback.
            If usek.DataRow.Table.Columns.Contains(s_header) Then
                If Not usek.DataRow(s_header).[GetType] Is GetType(DBNull) Then
                    Return usek.DataRow(s_header)
                Else
                    If Not direct_value Then
                        Dim node As IFeature = GetPipeUpstreamNode(usek)
                        If Not node Is Nothing Then
                            Return GetNodeInvertLevel(node)
                        End If
                    End If
                End If
            Else ' nemá pipe atribut -> vezmeme z uzlu
                Dim node As IFeature = GetPipeUpstreamNode(usek)
                If Not node Is Nothing Then
                    Return GetNodeInvertLevel(node)
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeUpstreamLevel", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    ''' <summary>
    ''' Stores an upstream level only when it differs from what the getter would already return: the
    ''' value, rounded to 3 decimals, goes into vtok only if it lies above the node's dno. Example
    ''' with the node at 250.100: the value 250.350 writes 250.35. The value 250.1004 rounds to
    ''' 250.100, is not above the node, so vtok is cleared and reads back as 250.100 through the
    ''' node. A value below the node invert is cleared in the same way.
    ''' </summary>
    Friend Sub SetPipeUpstreamLevel(ByRef usek As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            Dim node As IFeature = GetPipeUpstreamNode(usek)
            If Not node Is Nothing AndAlso Not GetNodeInvertLevel(node) = Integer.MaxValue Then
                If Math.Round(GetNodeInvertLevel(node), 3) < Math.Round(value, 3) Then ' záměrně je tenhle krok navíc, aby zbytečně nepsal hodnoty (pokud to není potřeba)
                    usek.DataRow("vtok") = Math.Round(value, 3)
                Else
                    usek.DataRow("vtok") = DBNull.Value
                End If
            Else
                ' When the node has no invert yet, it takes the value as its invert. The pipe
                ' column must be written after this call: SetNodeInvertLevel clears every pipe
                ' starting here whose level is not above the new invert, and that would include
                ' this value. Without an upstream node, only the pipe column is written.
                If Not node Is Nothing Then SetNodeInvertLevel(node, Math.Round(value, 3))
                usek.DataRow("vtok") = Math.Round(value, 3)
            End If
        Else
            ' No value clears vtok, and the node's invert is left alone. SetNodeInvertLevel uses
            ' this form, so the call never leads back into it.
            usek.DataRow("vtok") = DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' Mirror of GetPipeUpstreamLevel for vytok and the downstream node, with the same column check
    ''' and the same direct_value rules.
    ''' </summary>
    Friend Function GetPipeDownstreamLevel(ByVal usek As IFeature, Optional ByVal direct_value As Boolean = False) As Double
        Try
            Dim s_header As String = "vytok"

            If usek.DataRow.Table.Columns.Contains(s_header) Then
                If Not usek.DataRow(s_header).[GetType] Is GetType(DBNull) Then
                    Return usek.DataRow(s_header)
                Else
                    If Not direct_value Then
                        Dim node As IFeature = GetPipeDownstreamNode(usek)
                        If Not node Is Nothing Then
                            Return GetNodeInvertLevel(node)
                        End If
                    End If
                End If
            Else ' nemá pipe atribut -> vezmeme z uzlu
                Dim node As IFeature = GetPipeDownstreamNode(usek)
                If Not node Is Nothing Then
                    Return GetNodeInvertLevel(node)
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeDownstreamLevel", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    ''' <summary>
    ''' Writes vytok, rounded to 3 decimals, only when it lies above the downstream node's dno.
    ''' Otherwise it clears vytok so reads fall back to the node. For example, node 249.800 and
    ''' value 249.950 store 249.95.
    ''' </summary>
    Friend Sub SetPipeDownstreamLevel(ByRef usek As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            Dim node As IFeature = GetPipeDownstreamNode(usek)
            If Math.Round(GetNodeInvertLevel(node), 3) < Math.Round(value, 3) Then ' záměrně je tenhle krok navíc, aby zbytečně nepsal hodnoty (pokud to není potřeba)
                usek.DataRow("vytok") = Math.Round(value, 3)
            Else
                usek.DataRow("vytok") = DBNull.Value
            End If
        Else
            ' No value clears vytok. SetNodeInvertLevel calls this form to drop pipe levels that
            ' no longer lie above a node.
            usek.DataRow("vytok") = DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' Result columns such as qkap may not exist in a project, so each one is checked before
    ''' reading. An absent column and an empty cell both give Integer.MaxValue, and nothing is
    ''' logged.
    ''' </summary>
    Friend Function GetPipeCapacityFlow(ByVal usek As IFeature) As Double
        Try
            If usek.DataRow.Table.Columns.Contains("qkap") Then
                If Not usek.DataRow("qkap").[GetType] Is GetType(DBNull) Then Return usek.DataRow("qkap")
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeCapacityFlow", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    ''' <summary>
    ''' Result setters skip silently when the column is absent. CheckPipeColumnsExist with 1 or 10
    ''' adds qkap and vkap, so call it first or the values written here are lost.
    ''' </summary>
    Friend Sub SetPipeCapacityFlow(ByRef usek As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If usek.DataRow.Table.Columns.Contains("qkap") Then
            If Not value = Integer.MaxValue Then
                usek.DataRow("qkap") = value
            Else
                usek.DataRow("qkap") = DBNull.Value
            End If
        End If
    End Sub

    ''' <summary>
    ''' vkap pairs with qkap; both come from the same CheckPipeColumnsExist cases and follow the
    ''' same read and skip rules.
    ''' </summary>
    Friend Function GetPipeCapacityVelocity(ByVal usek As IFeature) As Double
        Try
            If usek.DataRow.Table.Columns.Contains("vkap") Then
                If Not usek.DataRow("vkap").[GetType] Is GetType(DBNull) Then Return usek.DataRow("vkap")
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeCapacityVelocity", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetPipeCapacityVelocity(ByRef usek As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If usek.DataRow.Table.Columns.Contains("vkap") Then
            If Not value = Integer.MaxValue Then
                usek.DataRow("vkap") = value
            Else
                usek.DataRow("vkap") = DBNull.Value
            End If
        End If
    End Sub

    ''' <summary>
    ''' qspl, qmax, vmax and the two hmax columns are only read. No Check…ColumnsExist case in this
    ''' module creates them, so they are present only if the project table already has them.
    ''' </summary>
    Friend Function GetPipeFoulFlow(ByVal usek As IFeature) As Double
        Try
            If usek.DataRow.Table.Columns.Contains("qspl") Then
                If Not usek.DataRow("qspl").[GetType] Is GetType(DBNull) Then Return usek.DataRow("qspl")
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeFoulFlow", ex, "")
        End Try
        Return Integer.MaxValue
    End Function

    Friend Function GetPipeMaxFlow(ByVal usek As IFeature) As Double
        Try
            If usek.DataRow.Table.Columns.Contains("qmax") Then
                If Not usek.DataRow("qmax").[GetType] Is GetType(DBNull) Then Return usek.DataRow("qmax")
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeMaxFlow", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Function GetPipeMaxVelocity(ByVal usek As IFeature) As Double
        Try
            If usek.DataRow.Table.Columns.Contains("vmax") Then
                If Not usek.DataRow("vmax").[GetType] Is GetType(DBNull) Then Return usek.DataRow("vmax")
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeMaxVelocity", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    ''' <summary>
    ''' hmax_h and hmax_d are the columns that CheckPipeColumnsExist(5) requires before it lets the
    ''' water depth results be written.
    ''' </summary>
    Friend Function GetPipeMaxUpstreamWaterLevel(ByVal usek As IFeature) As Double
        Try
            If usek.DataRow.Table.Columns.Contains("hmax_h") Then
                If Not usek.DataRow("hmax_h").[GetType] Is GetType(DBNull) Then Return usek.DataRow("hmax_h")
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeMaxUpstreamWaterLevel", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Function GetPipeMaxDownstreamWaterLevel(ByVal usek As IFeature) As Double
        Try
            If usek.DataRow.Table.Columns.Contains("hmax_d") Then
                If Not usek.DataRow("hmax_d").[GetType] Is GetType(DBNull) Then Return usek.DataRow("hmax_d")
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeMaxDownstreamWaterLevel", ex, "")
        End Try
        Return Integer.MaxValue
    End Function

    ''' <summary>
    ''' hl_h, hl_d and hl_min are added by CheckPipeColumnsExist(5); without that call these setters
    ''' do nothing.
    ''' </summary>
    Friend Sub SetPipeUpstreamWaterDepth(ByRef usek As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If usek.DataRow.Table.Columns.Contains("hl_h") Then
            If Not value = Integer.MaxValue Then
                usek.DataRow("hl_h") = value
            Else
                usek.DataRow("hl_h") = DBNull.Value
            End If
        End If
    End Sub
    Friend Sub SetPipeDownstreamWaterDepth(ByRef usek As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If usek.DataRow.Table.Columns.Contains("hl_d") Then
            If Not value = Integer.MaxValue Then
                usek.DataRow("hl_d") = value
            Else
                usek.DataRow("hl_d") = DBNull.Value
            End If
        End If
    End Sub
    Friend Sub SetPipeMinWaterDepth(ByRef usek As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If usek.DataRow.Table.Columns.Contains("hl_min") Then
            If Not value = Integer.MaxValue Then
                usek.DataRow("hl_min") = value
            Else
                usek.DataRow("hl_min") = DBNull.Value
            End If
        End If
    End Sub

    ''' <summary>
    ''' qskut is added by cases 2, 3 and 10 of CheckPipeColumnsExist. vskut, hskut, fr_skut and
    ''' tu_skut are added by cases 2 and 10, while bskut, sskut and rskut are added only by case 2.
    ''' </summary>
    Friend Function GetPipeRealFlow(ByVal usek As IFeature) As Double
        Try
            If usek.DataRow.Table.Columns.Contains("qskut") Then
                If Not usek.DataRow("qskut").[GetType] Is GetType(DBNull) Then Return usek.DataRow("qskut")
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeRealFlow", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetPipeRealFlow(ByRef usek As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If usek.DataRow.Table.Columns.Contains("qskut") Then
            If Not value = Integer.MaxValue Then
                usek.DataRow("qskut") = value
            Else
                usek.DataRow("qskut") = DBNull.Value
            End If
        End If
    End Sub

    Friend Function GetPipeRealVelocity(ByVal usek As IFeature) As Double
        Try
            If usek.DataRow.Table.Columns.Contains("vskut") Then
                If Not usek.DataRow("vskut").[GetType] Is GetType(DBNull) Then Return usek.DataRow("vskut")
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeRealVelocity", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetPipeRealVelocity(ByRef usek As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If usek.DataRow.Table.Columns.Contains("vskut") Then
            If Not value = Integer.MaxValue Then
                usek.DataRow("vskut") = value
            Else
                usek.DataRow("vskut") = DBNull.Value
            End If
        End If
    End Sub

    ''' <summary>
    ''' hskut is stored as a depth; the two functions below add it to an invert to turn it into a
    ''' level.
    ''' </summary>
    Friend Function GetPipeRealWaterLevel(ByVal usek As IFeature) As Double
        Try
            If usek.DataRow.Table.Columns.Contains("hskut") Then
                If Not usek.DataRow("hskut").[GetType] Is GetType(DBNull) Then Return usek.DataRow("hskut")
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeRealWaterLevel", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetPipeRealWaterLevel(ByRef usek As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If usek.DataRow.Table.Columns.Contains("hskut") Then
            If Not value = Integer.MaxValue Then
                usek.DataRow("hskut") = value
            Else
                usek.DataRow("hskut") = DBNull.Value
            End If
        End If
    End Sub
    ''' <summary>
    ''' Converts the stored depth hskut into an absolute level by adding the upstream invert, which
    ''' may come from the node: hskut 0.25 on vtok 250.10 gives 250.35. If either part is missing
    ''' the result is Integer.MaxValue.
    ''' </summary>
    Friend Function GetPipeRealUpstreamWaterLevel(ByVal usek As IFeature) As Double
        Try
            Dim real_level As Double = GetPipeRealWaterLevel(usek)
            If real_level <> Integer.MaxValue Then
                Dim upstream_level As Double = GetPipeUpstreamLevel(usek)
                If upstream_level <> Integer.MaxValue Then Return real_level + upstream_level
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeRealUpstreamWaterLevel", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    ''' <summary>
    ''' The same with the downstream invert: 0.25 on 249.80 gives 250.05. The single hskut value is
    ''' used at both ends, so the two results differ by exactly the fall of the section.
    ''' </summary>
    Friend Function GetPipeRealDownstreamWaterLevel(ByVal usek As IFeature) As Double
        Try
            Dim real_level As Double = GetPipeRealWaterLevel(usek)
            If real_level <> Integer.MaxValue Then
                Dim downstream_level As Double = GetPipeDownstreamLevel(usek)
                If downstream_level <> Integer.MaxValue Then Return real_level + downstream_level
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeRealDownstreamWaterLevel", ex, "")
        End Try
        Return Integer.MaxValue
    End Function

    ''' <summary>
    ''' bskut and sskut exist only after case 2 of CheckPipeColumnsExist; a case 10 run alone leaves
    ''' these setters without a column to write to.
    ''' </summary>
    Friend Sub SetPipeRealWaterLevelWidth(ByRef usek As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If usek.DataRow.Table.Columns.Contains("bskut") Then
            If Not value = Integer.MaxValue Then
                usek.DataRow("bskut") = value
            Else
                usek.DataRow("bskut") = DBNull.Value
            End If
        End If
    End Sub
    Friend Sub SetPipeRealWaterLevelArea(ByRef usek As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If usek.DataRow.Table.Columns.Contains("sskut") Then
            If Not value = Integer.MaxValue Then
                usek.DataRow("sskut") = value
            Else
                usek.DataRow("sskut") = DBNull.Value
            End If
        End If
    End Sub
    ''' <summary>
    ''' rskut follows the same rules as the other result columns: it is created only by case 2, and
    ''' an absent or empty cell reads as Integer.MaxValue.
    ''' </summary>
    Friend Function GetPipeRealWaterLevelHydraulicRadius(ByVal usek As IFeature) As Double
        Try
            If usek.DataRow.Table.Columns.Contains("rskut") Then
                If Not usek.DataRow("rskut").[GetType] Is GetType(DBNull) Then Return usek.DataRow("rskut")
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeRealWaterLevelHydraulicRadius", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetPipeRealWaterLevelHydraulicRadius(ByRef usek As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If usek.DataRow.Table.Columns.Contains("rskut") Then
            If Not value = Integer.MaxValue Then
                usek.DataRow("rskut") = value
            Else
                usek.DataRow("rskut") = DBNull.Value
            End If
        End If
    End Sub
    ''' <summary>
    ''' tu_skut and fr_skut are added by both case 2 and case 10, so these setters write after
    ''' either check has run.
    ''' </summary>
    Friend Sub SetPipeRealShearStress(ByRef usek As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If usek.DataRow.Table.Columns.Contains("tu_skut") Then
            If Not value = Integer.MaxValue Then
                usek.DataRow("tu_skut") = value
            Else
                usek.DataRow("tu_skut") = DBNull.Value
            End If
        End If
    End Sub
    Friend Function GetPipeRealShearStress(ByVal usek As IFeature) As Double
        Try
            If usek.DataRow.Table.Columns.Contains("tu_skut") Then
                If Not usek.DataRow("tu_skut").[GetType] Is GetType(DBNull) Then Return usek.DataRow("tu_skut")
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeShearStress", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetPipeRealFroudeNumber(ByRef usek As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If usek.DataRow.Table.Columns.Contains("fr_skut") Then
            If Not value = Integer.MaxValue Then
                usek.DataRow("fr_skut") = value
            Else
                usek.DataRow("fr_skut") = DBNull.Value
            End If
        End If
    End Sub
    Friend Function GetPipeRealFroudeNumber(ByVal usek As IFeature) As Double
        Try
            If usek.DataRow.Table.Columns.Contains("fr_skut") Then
                If Not usek.DataRow("fr_skut").[GetType] Is GetType(DBNull) Then Return usek.DataRow("fr_skut")
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeFroudeNumber", ex, "")
        End Try
        Return Integer.MaxValue
    End Function

    ''' <summary>
    ''' The *_imin columns are created only by case 3 of CheckPipeColumnsExist, which also requires
    ''' qskut; these setters skip silently if that check has not run.
    ''' </summary>
    Friend Sub SetPipeSiltingParam_Flow(ByRef usek As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If usek.DataRow.Table.Columns.Contains("q_imin") Then
            If Not value = Integer.MaxValue Then
                usek.DataRow("q_imin") = value
            Else
                usek.DataRow("q_imin") = DBNull.Value
            End If
        End If
    End Sub
    Friend Sub SetPipeSiltingParam_Velocity(ByRef usek As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If usek.DataRow.Table.Columns.Contains("v_imin") Then
            If Not value = Integer.MaxValue Then
                usek.DataRow("v_imin") = value
            Else
                usek.DataRow("v_imin") = DBNull.Value
            End If
        End If
    End Sub
    Friend Sub SetPipeSiltingParam_WaterLevel(ByRef usek As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If usek.DataRow.Table.Columns.Contains("h_imin") Then
            If Not value = Integer.MaxValue Then
                usek.DataRow("h_imin") = value
            Else
                usek.DataRow("h_imin") = DBNull.Value
            End If
        End If
    End Sub
    Friend Sub SetPipeSiltingParam_HydraulicRadius(ByRef usek As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If usek.DataRow.Table.Columns.Contains("r_imin") Then
            If Not value = Integer.MaxValue Then
                usek.DataRow("r_imin") = value
            Else
                usek.DataRow("r_imin") = DBNull.Value
            End If
        End If
    End Sub
    Friend Sub SetPipeSiltingParam_ShearStress(ByRef usek As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If usek.DataRow.Table.Columns.Contains("tu_imin") Then
            If Not value = Integer.MaxValue Then
                usek.DataRow("tu_imin") = value
            Else
                usek.DataRow("tu_imin") = DBNull.Value
            End If
        End If
    End Sub
    Friend Sub SetPipeSiltingParam_MinSlope(ByRef usek As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If usek.DataRow.Table.Columns.Contains("i_imin") Then
            If Not value = Integer.MaxValue Then
                usek.DataRow("i_imin") = value
            Else
                usek.DataRow("i_imin") = DBNull.Value
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads back the i_imin value written by SetPipeSiltingParam_MinSlope; an absent column or
    ''' empty cell gives Integer.MaxValue.
    ''' </summary>
    Friend Function GetPipeSiltingParam_MinSlope(ByVal usek As IFeature) As Double
        Try
            If usek.DataRow.Table.Columns.Contains("i_imin") Then
                If Not usek.DataRow("i_imin").[GetType] Is GetType(DBNull) Then Return usek.DataRow("i_imin")
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeSiltingParam_MinSlope", ex, "")
        End Try
        Return Integer.MaxValue
    End Function

    ''' <summary>
    ''' Long-profile label for a section: ID, profile name, slope in per mille and length in metres,
    ''' each with two decimals, for example "U1 (DN300 - 5.00[‰] - 60.00[m])". Missing numbers are
    ''' replaced by Nothing, which is 0 for a Double, so they print as 0.00 rather than
    ''' 2147483647.00. A missing profile name prints as DN unknown. Slope and length use the
    ''' computing forms of the getters, so they may come from node levels and geometry.
    ''' </summary>
    Friend Function GetPipeLongProfInfo(ByVal usek As IFeature) As String
        Try
            Dim profType As String = GetPipeProfileName(usek)
            If profType.Length < 1 Then profType = "DN unknown"
            Dim slopeOfPipe As Double = GetPipeSlope(usek)
            If slopeOfPipe = Integer.MaxValue Then slopeOfPipe = Nothing
            Dim lengthOfPipe As Double = GetPipeLength(usek)
            If lengthOfPipe = Integer.MaxValue Then lengthOfPipe = Nothing

            Return String.Format("{0} ({1} - {2:n2}[‰] - {3:n2}[m])", usek.sellaTiaID, profType, slopeOfPipe, lengthOfPipe)
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeLongProfInfo", ex, "")
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Lists the hodnota of every row of c_k_usek_subtype as Integer, in table order. There is no
    ''' Try, so an empty or non-numeric cell throws to the caller.
    ''' </summary>
    Friend Function GetListOfPipeSubtypes() As List(Of Integer)
        Dim query = sellaTiaObvebexMain.sellaTiaService.Table("c_k_usek_subtype").DataTable.AsEnumerable().Select(Function(r) CInt(r("hodnota"))).ToList
        Return query
    End Function

    ''' <summary>
    ''' Adds missing result columns to the k_usek DataTable for the calculation chosen by
    ''' what_to_check: 1 qkap/vkap, 2 the *_skut set, 3 qskut plus the *_imin set, 4 the
    ''' plocha_povodi pair, 5 the hl_ depths, and 10 the combined rm_ set. Existing columns are left
    ''' as they are, and each added column gets a decimals extended property. It returns False only
    ''' where cases 2, 3 and 5 stop the calculation; unknown codes and logged exceptions return
    ''' True.
    ''' </summary>
    Friend Function CheckPipeColumnsExist(ByVal what_to_check As Integer) As Boolean
        Try
            Dim dt As DataTable = sellaTiaObvebexMain.sellaTiaService.Table("k_usek").DataTable
            Select Case what_to_check
                Case 1 ' Kapacita
                    If Not dt.Columns.Contains("qkap") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("qkap", "Qkap [m3/s]", 0))
                        dt.Columns("qkap").ExtendedProperties("decimals") = 4
                    End If
                    If Not dt.Columns.Contains("vkap") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("vkap", "Vkap [m/s]", 0))
                        dt.Columns("vkap").ExtendedProperties("decimals") = 3
                    End If
                ' A missing qskut is reported: the column is added, a message box is shown, and
                ' the remaining columns are still added before returning False. The next call then
                ' finds the full set and returns True.
                Case 2 ' Skutečnost
                    Dim requestStop As Boolean = False
                    If Not dt.Columns.Contains("qskut") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("qskut", "Qskut [m3/s]", 0))
                        dt.Columns("qskut").ExtendedProperties("decimals") = 4
                        MessageBox.Show("Projekt neobsahuje položku Qskut [m3/s]." & vbCrLf &
                                        "Položka bude doplněna, ale funkce bude ukončena.",
                                        "ERROR",
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Error)
                        requestStop = True
                    End If

                    If Not dt.Columns.Contains("vskut") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("vskut", "Vskut [m/s]", 0))
                        dt.Columns("vskut").ExtendedProperties("decimals") = 3
                    End If

                    If Not dt.Columns.Contains("hskut") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("hskut", "Hskut [m]", 0))
                        dt.Columns("hskut").ExtendedProperties("decimals") = 3
                    End If

                    If Not dt.Columns.Contains("bskut") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("bskut", "Bskut [m]", 0))
                        dt.Columns("bskut").ExtendedProperties("decimals") = 3
                    End If

                    If Not dt.Columns.Contains("sskut") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("sskut", "Sskut [m2]", 0))
                        dt.Columns("sskut").ExtendedProperties("decimals") = 3
                    End If

                    If Not dt.Columns.Contains("rskut") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rskut", "Rskut [m]", 0))
                        dt.Columns("rskut").ExtendedProperties("decimals") = 3
                    End If

                    If Not dt.Columns.Contains("fr_skut") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("fr_skut", "Froude no.", 0))
                        dt.Columns("fr_skut").ExtendedProperties("decimals") = 3
                    End If

                    If Not dt.Columns.Contains("tu_skut") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("tu_skut", "Tu [Pa]", 0))
                        dt.Columns("tu_skut").ExtendedProperties("decimals") = 1
                    End If

                    If requestStop Then Return False

                ' The same rule as case 2: qskut is the one column whose absence stops the run,
                ' and the *_imin result columns are added either way.
                Case 3 ' Zanešení
                    Dim requestStop As Boolean = False
                    If Not dt.Columns.Contains("qskut") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("qskut", "Qskut [m3/s]", 0))
                        dt.Columns("qskut").ExtendedProperties("decimals") = 4
                        MessageBox.Show("Projekt neobsahuje položku Qskut [m3/s]." & vbCrLf &
                                        "Položka bude doplněna, ale funkce bude ukončena.",
                                        "ERROR",
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Error)
                        requestStop = True
                    End If

                    If Not dt.Columns.Contains("q_imin") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("q_imin", "Q(Imin) [m3/s]", 0))
                        dt.Columns("q_imin").ExtendedProperties("decimals") = 4
                    End If

                    If Not dt.Columns.Contains("v_imin") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("v_imin", "V(Imin) [m/s]", 0))
                        dt.Columns("v_imin").ExtendedProperties("decimals") = 3
                    End If

                    If Not dt.Columns.Contains("h_imin") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("h_imin", "H(Imin) [m]", 0))
                        dt.Columns("h_imin").ExtendedProperties("decimals") = 3
                    End If
                    If Not dt.Columns.Contains("r_imin") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("r_imin", "R(Imin) [m]", 0))
                        dt.Columns("r_imin").ExtendedProperties("decimals") = 3
                    End If
                    If Not dt.Columns.Contains("tu_imin") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("tu_imin", "Tu(Imin) [Pa]", 0))
                        dt.Columns("tu_imin").ExtendedProperties("decimals") = 1
                    End If
                    If Not dt.Columns.Contains("i_imin") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("i_imin", "Imin [‰]", 0))
                        dt.Columns("i_imin").ExtendedProperties("decimals") = 1
                    End If
                    If requestStop Then Return False
                Case 4
                    ' The same plocha_povodi pair that CheckNodeColumnsExist(1) adds to k_uzel,
                    ' here added to k_usek.
                    If Not dt.Columns.Contains("delta_plocha_povodi") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("delta_plocha_povodi", "Přírůstek plochy povodí", 0))
                        dt.Columns("delta_plocha_povodi").ExtendedProperties("decimals") = 6
                    End If
                    If Not dt.Columns.Contains("sum_plocha_povodi") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("sum_plocha_povodi", "Celková plocha povodí", 0))
                        dt.Columns("sum_plocha_povodi").ExtendedProperties("decimals") = 6
                    End If
                Case 5 ' Zaplavovani uzlu
                    ' Unlike cases 2 and 3, a missing input column is not created here, and none
                    ' of the depth columns are added either; the message is shown and False is
                    ' returned at once.
                    If Not dt.Columns.Contains("hmax_h") OrElse Not dt.Columns.Contains("hmax_d") Then
                        MessageBox.Show("Tabulka úseků neobsahuje položku Hmax(h) [m n.m.] nebo Hmax(d) [m n.m.]." & vbCrLf &
                                        "Funkce bude ukončena.",
                                        "ERROR",
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Error)
                        Return False
                    Else
                        If Not dt.Columns.Contains("hl_h") Then
                            dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("hl_h", "Hloubka (horní hladina)", 0))
                            dt.Columns("hl_h").ExtendedProperties("decimals") = 3
                        End If
                        If Not dt.Columns.Contains("hl_d") Then
                            dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("hl_d", "Hloubka (dolní hladina)", 0))
                            dt.Columns("hl_d").ExtendedProperties("decimals") = 3
                        End If
                        If Not dt.Columns.Contains("hl_min") Then
                            dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("hl_min", "Min. hloubka hladiny", 0))
                            dt.Columns("hl_min").ExtendedProperties("decimals") = 3
                        End If

                    End If
                ' The capacity and *_skut columns together with the rm_ result columns. No input
                ' column is required, so this case never returns False.
                Case 10
                    If Not dt.Columns.Contains("qkap") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("qkap", "Qkap [m3/s]", 0))
                        dt.Columns("qkap").ExtendedProperties("decimals") = 4
                    End If
                    If Not dt.Columns.Contains("vkap") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("vkap", "Vkap [m/s]", 0))
                        dt.Columns("vkap").ExtendedProperties("decimals") = 3
                    End If

                    If Not dt.Columns.Contains("qskut") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("qskut", "Qskut [m3/s]", 0))
                        dt.Columns("qskut").ExtendedProperties("decimals") = 4
                    End If
                    If Not dt.Columns.Contains("vskut") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("vskut", "Vskut [m/s]", 0))
                        dt.Columns("vskut").ExtendedProperties("decimals") = 3
                    End If
                    If Not dt.Columns.Contains("hskut") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("hskut", "Hskut [m]", 0))
                        dt.Columns("hskut").ExtendedProperties("decimals") = 3
                    End If
                    If Not dt.Columns.Contains("fr_skut") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("fr_skut", "Froude no.", 0))
                        dt.Columns("fr_skut").ExtendedProperties("decimals") = 3
                    End If
                    If Not dt.Columns.Contains("tu_skut") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("tu_skut", "Tu [Pa]", 0))
                        dt.Columns("tu_skut").ExtendedProperties("decimals") = 1
                    End If

                    If Not dt.Columns.Contains("rm_d_plocha") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_d_plocha", "RM: dS [ha]", 0))
                        dt.Columns("rm_d_plocha").ExtendedProperties("decimals") = 6
                    End If
                    If Not dt.Columns.Contains("rm_sum_plocha") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_sum_plocha", "RM: S [ha]", 0))
                        dt.Columns("rm_sum_plocha").ExtendedProperties("decimals") = 6
                    End If
                    If Not dt.Columns.Contains("rm_d_plocha_red") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_d_plocha_red", "RM: dSred [ha]", 0))
                        dt.Columns("rm_d_plocha_red").ExtendedProperties("decimals") = 6
                    End If
                    If Not dt.Columns.Contains("rm_sum_plocha_red") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_sum_plocha_red", "RM: Sred [ha]", 0))
                        dt.Columns("rm_sum_plocha_red").ExtendedProperties("decimals") = 6
                    End If
                    If Not dt.Columns.Contains("rm_i") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_i", "RM: i [l/s/ha]", 0))
                        dt.Columns("rm_i").ExtendedProperties("decimals") = 3
                    End If

                    If Not dt.Columns.Contains("rm_sum_q_dest") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_sum_q_dest", "RM: Qdest [m3/s]", 0))
                        dt.Columns("rm_sum_q_dest").ExtendedProperties("decimals") = 4
                    End If

                    If Not dt.Columns.Contains("rm_d_obyv") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_d_obyv", "RM: dEO", 0))
                        dt.Columns("rm_d_obyv").ExtendedProperties("decimals") = 1
                    End If
                    If Not dt.Columns.Contains("rm_sum_obyv") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_sum_obyv", "RM: EO", 0))
                        dt.Columns("rm_sum_obyv").ExtendedProperties("decimals") = 1
                    End If
                    If Not dt.Columns.Contains("rm_d_potreba") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_d_potreba", "RM: Potřeba [l/ob/den]", 0))
                        dt.Columns("rm_d_potreba").ExtendedProperties("decimals") = 1
                    End If
                    If Not dt.Columns.Contains("rm_d_q_spl") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_d_q_spl", "RM: dQspl [m3/s]", 0))
                        dt.Columns("rm_d_q_spl").ExtendedProperties("decimals") = 4
                    End If
                    If Not dt.Columns.Contains("rm_sum_q_spl") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_sum_q_spl", "RM: Qspl [m3/s]", 0))
                        dt.Columns("rm_sum_q_spl").ExtendedProperties("decimals") = 4
                    End If

                    If Not dt.Columns.Contains("rm_d_q_bal") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_d_q_bal", "RM: dQbal [m3/s]", 0))
                        dt.Columns("rm_d_q_bal").ExtendedProperties("decimals") = 4
                    End If
                    If Not dt.Columns.Contains("rm_sum_q_bal") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_sum_q_bal", "RM: Qbal [m3/s]", 0))
                        dt.Columns("rm_sum_q_bal").ExtendedProperties("decimals") = 4
                    End If
                    If Not dt.Columns.Contains("rm_q_celk") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_q_celk", "RM: Qcelk [m3/s]", 0))
                        dt.Columns("rm_q_celk").ExtendedProperties("decimals") = 4
                    End If
                    If Not dt.Columns.Contains("rm_t") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_t", "RM: t [min]", 0))
                        dt.Columns("rm_t").ExtendedProperties("decimals") = 2
                    End If
                    If Not dt.Columns.Contains("rm_h") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_h", "RM: h [m]", 0))
                        dt.Columns("rm_h").ExtendedProperties("decimals") = 3
                    End If

                    If Not dt.Columns.Contains("rm_q_max") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_q_max", "RM: Qmax [m3/s]", 0))
                        dt.Columns("rm_q_max").ExtendedProperties("decimals") = 4
                    End If
                    If Not dt.Columns.Contains("rm_dn_max") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_dn_max", "RM: DNmax [m]", 0))
                        dt.Columns("rm_dn_max").ExtendedProperties("decimals") = 3
                    End If

                    If Not dt.Columns.Contains("rm_pozn") Then
                        ' The only text column in this case. It passes 250 where the numeric
                        ' columns pass 0, and it gets no decimals property.
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of String)("rm_pozn", "RM: Poznámky z výpočtu", 250))
                    End If
            End Select
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:CheckPipeColumnsExist", ex, "")
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Depth of the section below the terrain, taken from the terrain level of each end node minus
    ''' the section's end levels. Those end levels may themselves come from the nodes. Unlike the
    ''' other getters there is no Try here, and any missing node, terrain or level gives
    ''' Integer.MaxValue. The result is a Single, so it carries less precision than the Double
    ''' inputs.
    ''' </summary>
    Friend Function GetPipeDepth(ByVal usek As IFeature, Optional ByVal AddressLengthPercentage As Double = Integer.MaxValue) As Single
        Dim node As IFeature = GetPipeUpstreamNode(usek)
        If Not node Is Nothing Then
            Dim dH1 As Double = GetNodeTerrainLevel(node)
            If dH1 <> Integer.MaxValue Then
                Dim dH2 As Double = GetPipeUpstreamLevel(usek)
                If dH2 <> Integer.MaxValue Then
                    node = GetPipeDownstreamNode(usek)
                    If Not node Is Nothing Then
                        Dim dH3 As Double = GetNodeTerrainLevel(node)
                        If dH3 <> Integer.MaxValue Then
                            Dim dH4 As Double = GetPipeDownstreamLevel(usek)
                            If dH4 <> Integer.MaxValue Then
                                ' Cover at each end is terrain minus invert, narrowed to Single.
                                ' Example: upstream 255.00 − 252.00 = 3.00, downstream 254.00 −
                                ' 251.50 = 2.50.
                                Dim dAltUp As Single = dH1 - dH2
                                Dim dAltDown As Single = dH3 - dH4
                                ' With no percentage the larger end wins, 3.00 in the example.
                                ' When both are equal the downstream value is returned, which is
                                ' the same number.
                                If AddressLengthPercentage = Integer.MaxValue Then
                                    If dAltUp > dAltDown Then
                                        Return dAltUp
                                    Else
                                        Return dAltDown
                                    End If
                                End If
                                Dim dL As Double = GetPipeLength(usek)
                                If dL <> Integer.MaxValue Then
                                    ' The position along the section is length × percentage / 100,
                                    ' so 40 on a 50 m section asks for the value at 20 m, between
                                    ' (0, upstream cover) and (length, downstream cover). A
                                    ' missing length returns Integer.MaxValue even though both
                                    ' covers are known.
                                    dH1 = sellaTiaObvebexMath.LinearInterpolation(0, dAltUp, dL, dAltDown, dL * AddressLengthPercentage / 100)
                                    Return dH1
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return Integer.MaxValue
    End Function

    ' čerpadla
    Friend Function GetPumpLongProfInfo(ByVal k_cerpadlo As IFeature) As String
        ' Label "ČS: id -> target (length m)", with the length taken from the drawn polyline. The
        ' target is the FeatureID of ToConnection and is empty when the pump is unconnected; a
        ' sentinel length prints as 0.00.
        Try
            Dim length As Double = sellaTiaObvebexMath.LengthOfPolyline(k_cerpadlo.GraphicObject.Vertexes)
            If length = Integer.MaxValue Then length = 0
            Dim s_to As String = String.Empty
            If Not k_cerpadlo.ToConnection Is Nothing Then s_to = k_cerpadlo.ToConnection.FeatureID

            Return String.Format("ČS: {0} -> {1} ({2:n2}[m])", k_cerpadlo.sellaTiaID, s_to, length)
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPumpLongProfInfo", ex, "")
        End Try
        Return String.Empty
    End Function

    Friend Function GetPumpNetType(ByVal k_cerpadlo As IFeature) As Integer
        Try
            ' Pumps keep their net type in c_system_odvodneni, the same column name and
            ' Integer.MaxValue rule as pipes.
            If Not k_cerpadlo.DataRow("c_system_odvodneni").[GetType] Is GetType(DBNull) Then Return k_cerpadlo.DataRow("c_system_odvodneni")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPumpNetType", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetPumpNetType(ByRef k_cerpadlo As IFeature, Optional ByVal value As Integer = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            k_cerpadlo.DataRow("c_system_odvodneni") = value
        Else
            k_cerpadlo.DataRow("c_system_odvodneni") = DBNull.Value
        End If
    End Sub

    Friend Function GetPumpState(ByVal k_cerpadlo As IFeature) As Integer
        Try
            If Not k_cerpadlo.DataRow("c_stav").[GetType] Is GetType(DBNull) Then Return k_cerpadlo.DataRow("c_stav")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeNetType", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetPumpState(ByRef k_cerpadlo As IFeature, Optional ByVal value As Integer = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            k_cerpadlo.DataRow("c_stav") = value
        Else
            k_cerpadlo.DataRow("c_stav") = DBNull.Value
        End If
    End Sub

    Friend Function GetPumpComputationType(ByVal k_cerpadlo As IFeature) As Integer
        Try
            ' Any Integer is written to c_vypocet_typ; the codes listed by
            ' GetListOfPumpComputationTypes are not checked here.
            If Not k_cerpadlo.DataRow("c_vypocet_typ").[GetType] Is GetType(DBNull) Then Return k_cerpadlo.DataRow("c_vypocet_typ")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPumpComputationType", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetPumpComputationType(ByRef k_cerpadlo As IFeature, Optional ByVal value As Integer = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            k_cerpadlo.DataRow("c_vypocet_typ") = value
        Else
            k_cerpadlo.DataRow("c_vypocet_typ") = DBNull.Value
        End If
    End Sub

    Friend Function GetPumpCurveName(ByVal k_cerpadlo As IFeature) As String
        Try
            ' Returned through ToString; weirs have a c_qh_nazev column with the same pair of
            ' accessors.
            If Not k_cerpadlo.DataRow("c_qh_nazev").[GetType] Is GetType(DBNull) Then Return k_cerpadlo.DataRow("c_qh_nazev").ToString
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPumpCurveName", ex, "")
        End Try
        Return String.Empty
    End Function
    Friend Sub SetPumpCurveName(ByRef k_cerpadlo As IFeature, Optional ByVal value As String = "")
        If value.Length < 1 Then
            k_cerpadlo.DataRow("c_qh_nazev") = DBNull.Value
        Else
            k_cerpadlo.DataRow("c_qh_nazev") = value
        End If
    End Sub

    Friend Function GetPumpConstantFlow(ByVal k_cerpadlo As IFeature) As Double
        Try
            ' q_konst is stored as given. The node inflow accessors at the end read a column with
            ' the same name on their own table.
            If Not k_cerpadlo.DataRow("q_konst").[GetType] Is GetType(DBNull) Then Return k_cerpadlo.DataRow("q_konst")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPumpConstantFlow", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetPumpConstantFlow(ByRef k_cerpadlo As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            k_cerpadlo.DataRow("q_konst") = value
        Else
            k_cerpadlo.DataRow("q_konst") = DBNull.Value
        End If
    End Sub

    Friend Function GetPumpStartLevel(ByVal k_cerpadlo As IFeature) As Double
        Try
            ' zap_hladina and vyp_hladina are read and written unrounded, unlike node levels,
            ' which are rounded to 3 decimals.
            If Not k_cerpadlo.DataRow("zap_hladina").[GetType] Is GetType(DBNull) Then Return k_cerpadlo.DataRow("zap_hladina")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPumpStartLevel", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetPumpStartLevel(ByRef k_cerpadlo As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            k_cerpadlo.DataRow("zap_hladina") = value
        Else
            k_cerpadlo.DataRow("zap_hladina") = DBNull.Value
        End If
    End Sub

    Friend Function GetPumpStopLevel(ByVal k_cerpadlo As IFeature) As Double
        Try
            If Not k_cerpadlo.DataRow("vyp_hladina").[GetType] Is GetType(DBNull) Then Return k_cerpadlo.DataRow("vyp_hladina")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPumpStopLevel", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetPumpStopLevel(ByRef k_cerpadlo As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            k_cerpadlo.DataRow("vyp_hladina") = value
        Else
            k_cerpadlo.DataRow("vyp_hladina") = DBNull.Value
        End If
    End Sub

    Friend Function GetListOfPumpSubtypes() As List(Of Integer)
        ' Like the other subtype lists, this reads hodnota with CInt and has no Try, so a bad cell
        ' throws to the caller.
        Dim query = sellaTiaObvebexMain.sellaTiaService.Table("c_k_cerpadlo_subtype").DataTable.AsEnumerable().Select(Function(r) CInt(r("hodnota"))).ToList
        Return query
    End Function

    Friend Function GetListOfPumpComputationTypes() As List(Of Integer)
        ' Lists the hodnota codes of c_k_cerpadlo_vypocet_typ in table order, with no filtering or
        ' de-duplication.
        Dim query = sellaTiaObvebexMain.sellaTiaService.Table("c_k_cerpadlo_vypocet_typ").DataTable.AsEnumerable().Select(Function(r) CInt(r("hodnota"))).ToList
        Return query
    End Function

    ''' <summary>
    ''' Only code 10 is handled, and it adds the summed rm_ columns to k_cerpadlo. The per-section
    ''' increment columns that k_usek gets are not added here. The function always returns True.
    ''' </summary>
    Friend Function CheckPumpColumnsExist(ByVal what_to_check As Integer) As Boolean
        Try
            Dim dt As DataTable = sellaTiaObvebexMain.sellaTiaService.Table("k_cerpadlo").DataTable
            Select Case what_to_check
                Case 10
                    If Not dt.Columns.Contains("rm_sum_plocha") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_sum_plocha", "RM: S [ha]", 0))
                        dt.Columns("rm_sum_plocha").ExtendedProperties("decimals") = 6
                    End If
                    If Not dt.Columns.Contains("rm_sum_plocha_red") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_sum_plocha_red", "RM: Sred [ha]", 0))
                        dt.Columns("rm_sum_plocha_red").ExtendedProperties("decimals") = 6
                    End If

                    If Not dt.Columns.Contains("rm_sum_q_dest") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_sum_q_dest", "RM: Qdest [m3/s]", 0))
                        dt.Columns("rm_sum_q_dest").ExtendedProperties("decimals") = 4
                    End If

                    If Not dt.Columns.Contains("rm_sum_obyv") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_sum_obyv", "RM: EO", 0))
                        dt.Columns("rm_sum_obyv").ExtendedProperties("decimals") = 1
                    End If
                    If Not dt.Columns.Contains("rm_sum_q_spl") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_sum_q_spl", "RM: Qspl [m3/s]", 0))
                        dt.Columns("rm_sum_q_spl").ExtendedProperties("decimals") = 4
                    End If
                    If Not dt.Columns.Contains("rm_sum_q_bal") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_sum_q_bal", "RM: Qbal [m3/s]", 0))
                        dt.Columns("rm_sum_q_bal").ExtendedProperties("decimals") = 4
                    End If
                    If Not dt.Columns.Contains("rm_q_celk") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_q_celk", "RM: Qcelk [m3/s]", 0))
                        dt.Columns("rm_q_celk").ExtendedProperties("decimals") = 4
                    End If
                    If Not dt.Columns.Contains("rm_t") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_t", "RM: t [min]", 0))
                        dt.Columns("rm_t").ExtendedProperties("decimals") = 2
                    End If
                    If Not dt.Columns.Contains("rm_h") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_h", "RM: h [m]", 0))
                        dt.Columns("rm_h").ExtendedProperties("decimals") = 3
                    End If
                    If Not dt.Columns.Contains("rm_q_max") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_q_max", "RM: Qmax [m3/s]", 0))
                        dt.Columns("rm_q_max").ExtendedProperties("decimals") = 4
                    End If
                    If Not dt.Columns.Contains("rm_dn_max") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_dn_max", "RM: DNmax [m]", 0))
                        dt.Columns("rm_dn_max").ExtendedProperties("decimals") = 3
                    End If
            End Select
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:CheckPumpColumnsExist", ex, "")
        End Try
        Return True
    End Function

    ' přelivy
    Friend Function GetWeirLongProfInfo(ByVal k_preliv As IFeature) As String
        ' Same label as for pumps, with the prefix "OK:" and the length from the drawn polyline; a
        ' sentinel length prints as 0.00.
        Try
            Dim length As Double = sellaTiaObvebexMath.LengthOfPolyline(k_preliv.GraphicObject.Vertexes)
            If length = Integer.MaxValue Then length = 0
            Dim s_to As String = String.Empty
            If Not k_preliv.ToConnection Is Nothing Then s_to = k_preliv.ToConnection.FeatureID

            Return String.Format("OK: {0} -> {1} ({2:n2}[m])", k_preliv.sellaTiaID, s_to, length)
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetWeirLongProfInfo", ex, "")
        End Try
        Return String.Empty
    End Function

    Friend Function GetWeirNetType(ByVal k_preliv As IFeature) As Integer
        Try
            ' Weirs keep their net type in c_system_odvodneni, read with the same sentinel rule as
            ' pipes and pumps.
            If Not k_preliv.DataRow("c_system_odvodneni").[GetType] Is GetType(DBNull) Then Return k_preliv.DataRow("c_system_odvodneni")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetWeirNetType", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetWeirNetType(ByRef k_preliv As IFeature, Optional ByVal value As Integer = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            k_preliv.DataRow("c_system_odvodneni") = value
        Else
            k_preliv.DataRow("c_system_odvodneni") = DBNull.Value
        End If
    End Sub

    Friend Function GetWeirState(ByVal k_preliv As IFeature) As Integer
        Try
            If Not k_preliv.DataRow("c_stav").[GetType] Is GetType(DBNull) Then Return k_preliv.DataRow("c_stav")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeNetType", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetWeirState(ByRef k_preliv As IFeature, Optional ByVal value As Integer = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            k_preliv.DataRow("c_stav") = value
        Else
            k_preliv.DataRow("c_stav") = DBNull.Value
        End If
    End Sub

    Friend Function GetWeirComputationType(ByVal k_preliv As IFeature) As Integer
        Try
            If Not k_preliv.DataRow("c_vypocet_typ").[GetType] Is GetType(DBNull) Then Return k_preliv.DataRow("c_vypocet_typ")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetWeirComputationType", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetWeirComputationType(ByRef k_preliv As IFeature, Optional ByVal value As Integer = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            k_preliv.DataRow("c_vypocet_typ") = value
        Else
            k_preliv.DataRow("c_vypocet_typ") = DBNull.Value
        End If
    End Sub

    Friend Function GetWeirComputationValue(ByVal k_preliv As IFeature) As Double
        Try
            ' vypocet_hodnota is read as a Double whatever c_vypocet_typ says; this pair does not
            ' check the two against each other.
            If Not k_preliv.DataRow("vypocet_hodnota").[GetType] Is GetType(DBNull) Then Return k_preliv.DataRow("vypocet_hodnota")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetWeirComputationValue", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetWeirComputationValue(ByRef k_preliv As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            k_preliv.DataRow("vypocet_hodnota") = value
        Else
            k_preliv.DataRow("vypocet_hodnota") = DBNull.Value
        End If
    End Sub


    Friend Function GetWeirCurveName(ByVal k_preliv As IFeature) As String
        Try
            If Not k_preliv.DataRow("c_qh_nazev").[GetType] Is GetType(DBNull) Then Return k_preliv.DataRow("c_qh_nazev").ToString
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetWeirCurveName", ex, "")
        End Try
        Return String.Empty
    End Function
    Friend Sub SetWeirCurveName(ByRef k_preliv As IFeature, Optional ByVal value As String = "")
        If value.Length < 1 Then
            k_preliv.DataRow("c_qh_nazev") = DBNull.Value
        Else
            k_preliv.DataRow("c_qh_nazev") = value
        End If
    End Sub

    Friend Function GetWeirCrestLevel(ByVal k_preliv As IFeature) As Double
        Try
            ' uroven_hrany is stored unrounded and is not compared here with any node or pipe
            ' level.
            If Not k_preliv.DataRow("uroven_hrany").[GetType] Is GetType(DBNull) Then Return k_preliv.DataRow("uroven_hrany")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetWeirCrestLevel", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetWeirCrestLevel(ByRef k_preliv As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            k_preliv.DataRow("uroven_hrany") = value
        Else
            k_preliv.DataRow("uroven_hrany") = DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' Uses the same c_profil_typ column as the pipe profiles, but an empty cell reads as
    ''' Integer.MaxValue rather than -1, and the setter clears it to DBNull rather than writing -1.
    ''' </summary>
    Friend Function GetWeirOverflowShape(ByVal k_preliv As IFeature) As Integer
        Try
            If Not k_preliv.DataRow("c_profil_typ").[GetType] Is GetType(DBNull) Then Return k_preliv.DataRow("c_profil_typ")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetWeirOverflowShape", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetWeirOverflowShape(ByRef k_preliv As IFeature, Optional ByVal value As Integer = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            k_preliv.DataRow("c_profil_typ") = value
        Else
            k_preliv.DataRow("c_profil_typ") = DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' sirka and vyska are the same columns that GetPipeProfileWidth and GetPipeProfileHeight read,
    ''' which is how GetPipeProfileCharacteristics can use the pipe getters for weirs.
    ''' </summary>
    Friend Function GetWeirOverflowWidth(ByVal k_preliv As IFeature) As Double
        Try
            If Not k_preliv.DataRow("sirka").[GetType] Is GetType(DBNull) Then Return k_preliv.DataRow("sirka")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetWeirOverflowWidth", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetWeirOverflowWidth(ByRef k_preliv As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            k_preliv.DataRow("sirka") = value
        Else
            k_preliv.DataRow("sirka") = DBNull.Value
        End If
    End Sub

    Friend Function GetWeirOverflowHeight(ByVal k_preliv As IFeature) As Double
        Try
            If Not k_preliv.DataRow("vyska").[GetType] Is GetType(DBNull) Then Return k_preliv.DataRow("vyska")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetWeirOverflowHeight", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetWeirOverflowHeight(ByRef k_preliv As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            k_preliv.DataRow("vyska") = value
        Else
            k_preliv.DataRow("vyska") = DBNull.Value
        End If
    End Sub

    Friend Function GetListOfWeirSubtypes() As List(Of Integer)
        ' Lists hodnota from c_k_preliv_subtype as Integer; there is no Try, so a bad cell throws
        ' to the caller.
        Dim query = sellaTiaObvebexMain.sellaTiaService.Table("c_k_preliv_subtype").DataTable.AsEnumerable().Select(Function(r) CInt(r("hodnota"))).ToList
        Return query
    End Function

    Friend Function GetListOfWeirComputationTypes() As List(Of Integer)
        Dim query = sellaTiaObvebexMain.sellaTiaService.Table("c_k_preliv_vypocet_typ").DataTable.AsEnumerable().Select(Function(r) CInt(r("hodnota"))).ToList
        Return query
    End Function

    ''' <summary>
    ''' The same code 10 column set as CheckPumpColumnsExist, here for k_preliv. Other codes add
    ''' nothing, and the function always returns True.
    ''' </summary>
    Friend Function CheckWeirColumnsExist(ByVal what_to_check As Integer) As Boolean
        Try
            Dim dt As DataTable = sellaTiaObvebexMain.sellaTiaService.Table("k_preliv").DataTable
            Select Case what_to_check
                Case 10
                    If Not dt.Columns.Contains("rm_sum_plocha") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_sum_plocha", "RM: S [ha]", 0))
                        dt.Columns("rm_sum_plocha").ExtendedProperties("decimals") = 6
                    End If
                    If Not dt.Columns.Contains("rm_sum_plocha_red") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_sum_plocha_red", "RM: Sred [ha]", 0))
                        dt.Columns("rm_sum_plocha_red").ExtendedProperties("decimals") = 6
                    End If

                    If Not dt.Columns.Contains("rm_sum_q_dest") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_sum_q_dest", "RM: Qdest [m3/s]", 0))
                        dt.Columns("rm_sum_q_dest").ExtendedProperties("decimals") = 4
                    End If

                    If Not dt.Columns.Contains("rm_sum_obyv") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_sum_obyv", "RM: EO", 0))
                        dt.Columns("rm_sum_obyv").ExtendedProperties("decimals") = 1
                    End If
                    If Not dt.Columns.Contains("rm_sum_q_spl") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_sum_q_spl", "RM: Qspl [m3/s]", 0))
                        dt.Columns("rm_sum_q_spl").ExtendedProperties("decimals") = 4
                    End If
                    If Not dt.Columns.Contains("rm_sum_q_bal") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_sum_q_bal", "RM: Qbal [m3/s]", 0))
                        dt.Columns("rm_sum_q_bal").ExtendedProperties("decimals") = 4
                    End If
                    If Not dt.Columns.Contains("rm_q_celk") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_q_celk", "RM: Qcelk [m3/s]", 0))
                        dt.Columns("rm_q_celk").ExtendedProperties("decimals") = 4
                    End If
                    If Not dt.Columns.Contains("rm_t") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_t", "RM: t [min]", 0))
                        dt.Columns("rm_t").ExtendedProperties("decimals") = 2
                    End If
                    If Not dt.Columns.Contains("rm_h") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_h", "RM: h [m]", 0))
                        dt.Columns("rm_h").ExtendedProperties("decimals") = 3
                    End If
                    If Not dt.Columns.Contains("rm_q_max") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_q_max", "RM: Qmax [m3/s]", 0))
                        dt.Columns("rm_q_max").ExtendedProperties("decimals") = 4
                    End If
                    If Not dt.Columns.Contains("rm_dn_max") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_dn_max", "RM: DNmax [m]", 0))
                        dt.Columns("rm_dn_max").ExtendedProperties("decimals") = 3
                    End If
            End Select
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:CheckWeirColumnsExist", ex, "")
        End Try
        Return True
    End Function

    ' uzly
    Friend Function GetNodeNetType(ByVal uzel As IFeature) As Integer
        Try
            ' Node net type, in the same c_system_odvodneni column and with the same
            ' Integer.MaxValue rule as the other feature kinds.
            If Not uzel.DataRow("c_system_odvodneni").[GetType] Is GetType(DBNull) Then Return uzel.DataRow("c_system_odvodneni")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeNetType", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetNodeNetType(ByRef uzel As IFeature, Optional ByVal value As Integer = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            uzel.DataRow("c_system_odvodneni") = value
        Else
            uzel.DataRow("c_system_odvodneni") = DBNull.Value
        End If
    End Sub

    Friend Function GetNodeState(ByVal uzel As IFeature) As Integer
        Try
            ' UpdateNodeWidth reads this state and leaves nodes with state 1 untouched unless
            ' asked otherwise.
            If Not uzel.DataRow("c_stav").[GetType] Is GetType(DBNull) Then Return uzel.DataRow("c_stav")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeState", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetNodeState(ByRef uzel As IFeature, Optional ByVal value As Integer = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            uzel.DataRow("c_stav") = value
        Else
            uzel.DataRow("c_stav") = DBNull.Value
        End If
    End Sub

    Friend Function GetNodeInvertLevel(ByVal uzel As IFeature) As Double
        Try
            ' dno is the node invert that the pipe level getters fall back to; SetNodeInvertLevel
            ' stores it rounded to 3 decimals.
            If Not uzel.DataRow("dno").[GetType] Is GetType(DBNull) Then Return uzel.DataRow("dno")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeInvertLevel", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    ''' <summary>
    ''' Writes the invert rounded to 3 decimals, then keeps the connected sections consistent: any
    ''' stored pipe end level at this node that is not above the new invert is cleared, so that end
    ''' reads the node invert again. Example: a new dno of 250.200 clears a vytok of 250.150 or
    ''' 250.200 but keeps 250.350. Passing no value only clears dno and leaves pipe levels alone.
    ''' </summary>
    Friend Sub SetNodeInvertLevel(ByRef uzel As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            value = Math.Round(value, 3)
            uzel.DataRow("dno") = value
            ' projdi napojené úseky a odstraní lep. výšky
            Dim invertLevelOfPipe As Double = 0
            Dim pipeTable As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_usek")
            ' Sections ending here are found by TO_FEATURE_ID equal to this node's sellaTiaID.
            ' direct_value True below reads only the stored vytok, so empty ends give the sentinel
            ' and are skipped instead of being compared with this node's own invert.
            Dim query As List(Of IFeature) = pipeTable.SelectFeatures(String.Format("TO_FEATURE_ID='{0}'", uzel.sellaTiaID))
            If Not (query Is Nothing) AndAlso query.Count > 0 Then
                For Each item As IFeature In query
                    invertLevelOfPipe = GetPipeDownstreamLevel(item, True)
                    ' "Not value < level" also clears levels equal to the invert: 250.200 against
                    ' 250.200 is cleared. SetPipeDownstreamLevel with no value only writes DBNull
                    ' and does not call back here.
                    If invertLevelOfPipe <> Integer.MaxValue AndAlso Not value < Math.Round(invertLevelOfPipe, 3) Then SetPipeDownstreamLevel(item)
                Next
            End If

            ' Sections starting at this node are matched on FROM_FEATURE_ID and cleared through
            ' SetPipeUpstreamLevel with no value. That call only writes DBNull, so it cannot lead
            ' back into SetNodeInvertLevel.
            query = pipeTable.SelectFeatures(String.Format("FROM_FEATURE_ID='{0}'", uzel.sellaTiaID))
            If Not (query Is Nothing) AndAlso query.Count > 0 Then
                For Each item As IFeature In query
                    invertLevelOfPipe = GetPipeUpstreamLevel(item, True)
                    If invertLevelOfPipe <> Integer.MaxValue AndAlso Not value < Math.Round(invertLevelOfPipe, 3) Then SetPipeUpstreamLevel(item)
                Next
            End If

        Else
            uzel.DataRow("dno") = DBNull.Value
        End If
    End Sub

    Friend Function GetNodeTerrainLevel(ByVal uzel As IFeature) As Double
        Try
            ' teren is rounded to 3 decimals when written, like dno; GetPipeDepth subtracts the
            ' pipe inverts from it.
            If Not uzel.DataRow("teren").[GetType] Is GetType(DBNull) Then Return uzel.DataRow("teren")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeTerrainLevel", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetNodeTerrainLevel(ByRef uzel As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            uzel.DataRow("teren") = Math.Round(value, 3)
        Else
            uzel.DataRow("teren") = DBNull.Value
        End If
    End Sub

    Friend Function GetNodeStationing(ByVal uzel As IFeature) As Double
        Try
            ' staniceni is stored unrounded, and the node invert logic does not read it.
            If Not uzel.DataRow("staniceni").[GetType] Is GetType(DBNull) Then Return uzel.DataRow("staniceni")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeStationing", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetNodeStationing(ByRef uzel As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            uzel.DataRow("staniceni") = value
        Else
            uzel.DataRow("staniceni") = DBNull.Value
        End If
    End Sub

    Friend Function GetNodeWidth(ByVal uzel As IFeature) As Double
        Try
            ' Node width, which UpdateNodeWidth raises. A missing width is treated there as 0.1
            ' before any minimum applies.
            If Not uzel.DataRow("sirka").[GetType] Is GetType(DBNull) Then Return uzel.DataRow("sirka")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeWidth", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetNodeWidth(ByRef uzel As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            uzel.DataRow("sirka") = value
        Else
            uzel.DataRow("sirka") = DBNull.Value
        End If
    End Sub

    Friend Function GetNodeLength(ByVal uzel As IFeature) As Double
        Try
            ' Node delka, which UpdateNodeWidth sets equal to the width for shape 1 nodes only.
            If Not uzel.DataRow("delka").[GetType] Is GetType(DBNull) Then Return uzel.DataRow("delka")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeLength", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetNodeLength(ByRef uzel As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            uzel.DataRow("delka") = value
        Else
            uzel.DataRow("delka") = DBNull.Value
        End If
    End Sub

    Friend Function GetNodeShape(ByVal uzel As IFeature) As Integer
        Try
            ' c_tvar decides which sizing rule UpdateNodeWidth applies; a missing shape reads as
            ' Integer.MaxValue here.
            If Not uzel.DataRow("c_tvar").[GetType] Is GetType(DBNull) Then Return uzel.DataRow("c_tvar")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeLength", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetNodeShape(ByRef uzel As IFeature, Optional ByVal value As Integer = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            uzel.DataRow("c_tvar") = value
        Else
            uzel.DataRow("c_tvar") = DBNull.Value
        End If
    End Sub

    Friend Function GetNodeNote(ByVal uzel As IFeature) As String
        Try
            If Not uzel.DataRow("poznamka").[GetType] Is GetType(DBNull) Then Return uzel.DataRow("poznamka")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeNote", ex, "")
        End Try
        Return String.Empty
    End Function
    Friend Sub SetNodeNote(ByRef uzel As IFeature, Optional ByVal value As String = "")
        ' Nothing compares as 0 here, so any non-empty text is written and an empty string clears
        ' the cell.
        If value.Length > Nothing Then
            uzel.DataRow("poznamka") = value
        Else
            uzel.DataRow("poznamka") = DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' Enlarges a node so that a pipe of the given size fits; it never makes a node smaller. Nodes
    ''' whose c_stav is 1 are left alone unless update_existing is True, and an empty state counts
    ''' as -1 and is always updated.
    ''' </summary>
    Friend Sub UpdateNodeWidth(ByRef uzel As IFeature, ByVal value As Double, Optional ByVal update_existing As Boolean = True)
        Dim nodeState As Integer = GetNodeState(uzel)
        If nodeState = Integer.MaxValue Then nodeState = -1
        If nodeState <> 1 OrElse update_existing Then
            Dim nodeShape As Integer = GetNodeShape(uzel)
            If nodeShape = Integer.MaxValue Then nodeShape = -1
            Dim nodeWidth As Double = GetNodeWidth(uzel)
            ' A missing width starts at 0.1, so the minimums below always apply to a node that has
            ' no size yet.
            If nodeWidth = Integer.MaxValue Then nodeWidth = 0.1
            ' Shape 1: the width must be at least the pipe size and at least a stepped minimum
            ' chosen by size band. Example: value 0.5 falls in the band below 0.61, so a width of
            ' 0.8 becomes 1.0; value 1.5 is above 1.21, so the minimum is 1.5 + 0.4 = 1.9.
            If nodeShape = 1 Then
                If nodeWidth < value Then
                    nodeWidth = value
                End If
                If value < 0.31 Then
                    If nodeWidth < 0.8 Then nodeWidth = 0.8
                ElseIf value < 0.61 Then
                    If nodeWidth < 1 Then nodeWidth = 1
                ElseIf value < 0.81 Then
                    If nodeWidth < 1.2 Then nodeWidth = 1.2
                ElseIf value < 1.01 Then
                    If nodeWidth < 1.5 Then nodeWidth = 1.5
                ElseIf value < 1.21 Then
                    If nodeWidth < 1.65 Then nodeWidth = 1.65
                Else
                    If nodeWidth < value + 0.4 Then nodeWidth = value + 0.4
                End If
                ' Width and length are written even when unchanged, and for this shape delka
                ' always ends up equal to sirka.
                SetNodeWidth(uzel, nodeWidth)
                SetNodeLength(uzel, nodeWidth)
            Else
                ' Any other or missing shape only needs 0.2 of clearance over the size: value 0.6
                ' raises a width of 0.7 to 0.8. The width is written only when it is raised, and
                ' delka is not touched.
                If nodeWidth < value + 0.2 Then
                    nodeWidth = value + 0.2
                    SetNodeWidth(uzel, nodeWidth)
                End If
            End If
        End If
    End Sub

    Friend Function GetNodeMaxWaterLevel(ByVal uzel As IFeature) As Double
        Try
            ' The hmax column is checked on the node's parent table; CheckNodeColumnsExist(4)
            ' refuses to continue without it.
            If uzel.Parent.DataTable.Columns.Contains("hmax") Then
                If Not uzel.DataRow("hmax").[GetType] Is GetType(DBNull) Then Return uzel.DataRow("hmax")
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeMaxWaterLevel", ex, "")
        End Try
        Return Integer.MaxValue
    End Function

    ''' <summary>
    ''' Writes hl_min without checking that the column exists. CheckNodeColumnsExist(4) adds it, so
    ''' call that first, or the DataRow indexer throws to the caller.
    ''' </summary>
    Friend Sub SetNodeWaterDepth(ByRef uzel As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            uzel.DataRow("hl_min") = value
        Else
            uzel.DataRow("hl_min") = DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' ID with terrain and invert to two decimals. Missing levels become Nothing, which is 0 for a
    ''' Double, so they print as 0.00 rather than as the sentinel.
    ''' </summary>
    Friend Function GetNodeLongProfInfo(ByVal uzel As IFeature) As String
        Try
            Dim terrainLevel As Double = GetNodeTerrainLevel(uzel)
            If terrainLevel = Integer.MaxValue Then terrainLevel = Nothing
            Dim invertLevel As Double = GetNodeInvertLevel(uzel)
            If invertLevel = Integer.MaxValue Then invertLevel = Nothing

            Return String.Format("{0} (terén: {1:n2}[m n.m.], dno: {2:n2}[m n.m.])", uzel.sellaTiaID, terrainLevel, invertLevel)
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeLongProfInfo", ex, "")
        End Try
        Return String.Empty
    End Function

    Friend Function GetListOfNodeSubtypes() As List(Of Integer)
        ' Lists hodnota from c_k_uzel_subtype as Integer; there is no Try, so a bad cell throws to
        ' the caller.
        Dim query = sellaTiaObvebexMain.sellaTiaService.Table("c_k_uzel_subtype").DataTable.AsEnumerable().Select(Function(r) CInt(r("hodnota"))).ToList
        Return query
    End Function

    ''' <summary>
    ''' Codes for k_uzel: 1 adds the plocha_povodi pair, 2 the q_uzlovy_vtok pair, 3 the
    ''' obyvatel_povodi pair, 4 hl_min after requiring hmax, and 10 the rm_ set. Only code 4 can
    ''' return False; unknown codes and logged exceptions return True.
    ''' </summary>
    Friend Function CheckNodeColumnsExist(ByVal what_to_check As Integer) As Boolean
        Try
            Dim dt As DataTable = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel").DataTable
            Select Case what_to_check
                Case 1
                    If Not dt.Columns.Contains("delta_plocha_povodi") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("delta_plocha_povodi", "Přírůstek plochy povodí", 0))
                        dt.Columns("delta_plocha_povodi").ExtendedProperties("decimals") = 6
                    End If
                    If Not dt.Columns.Contains("sum_plocha_povodi") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("sum_plocha_povodi", "Celková plocha povodí", 0))
                        dt.Columns("sum_plocha_povodi").ExtendedProperties("decimals") = 6
                    End If
                Case 2
                    If Not dt.Columns.Contains("delta_q_uzlovy_vtok") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("delta_q_uzlovy_vtok", "Přírůstek přítoku z uzlového vtoku", 0))
                        dt.Columns("delta_q_uzlovy_vtok").ExtendedProperties("decimals") = 4
                    End If
                    If Not dt.Columns.Contains("sum_q_uzlovy_vtok") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("sum_q_uzlovy_vtok", "Celkový přítok z uzlového vtoku", 0))
                        dt.Columns("sum_q_uzlovy_vtok").ExtendedProperties("decimals") = 4
                    End If
                Case 3
                    If Not dt.Columns.Contains("delta_obyvatel_povodi") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("delta_obyvatel_povodi", "Přírůstek obyvatel z povodí", 0))
                        dt.Columns("delta_obyvatel_povodi").ExtendedProperties("decimals") = 1
                    End If
                    If Not dt.Columns.Contains("sum_obyvatel_povodi") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("sum_obyvatel_povodi", "Celkový počet obyvatel z povodí", 0))
                        dt.Columns("sum_obyvatel_povodi").ExtendedProperties("decimals") = 1
                    End If
                Case 4 ' Zaplavovani uzlu
                    ' As in case 5 for pipes, the required input column is not created; the
                    ' message is shown and False is returned without adding hl_min.
                    If Not dt.Columns.Contains("hmax") Then
                        MessageBox.Show("Tabulka uzlů neobsahuje položku Hmax [m n.m.]." & vbCrLf &
                                        "Funkce bude ukončena.",
                                        "ERROR",
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Error)
                        Return False
                    Else
                        If Not dt.Columns.Contains("hl_min") Then
                            dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("hl_min", "Min. hloubka hladiny", 0))
                            dt.Columns("hl_min").ExtendedProperties("decimals") = 3
                        End If
                    End If
                Case 10
                    If Not dt.Columns.Contains("rm_d_q_dest") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_d_q_dest", "RM: dQdest [m3/s]", 0))
                        dt.Columns("rm_d_q_dest").ExtendedProperties("decimals") = 4
                    End If
                    If Not dt.Columns.Contains("rm_sum_plocha") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_sum_plocha", "RM: S [ha]", 0))
                        dt.Columns("rm_sum_plocha").ExtendedProperties("decimals") = 6
                    End If
                    If Not dt.Columns.Contains("rm_sum_plocha_red") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_sum_plocha_red", "RM: Sred [ha]", 0))
                        dt.Columns("rm_sum_plocha_red").ExtendedProperties("decimals") = 6
                    End If

                    If Not dt.Columns.Contains("rm_sum_q_dest") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_sum_q_dest", "RM: Qdest [m3/s]", 0))
                        dt.Columns("rm_sum_q_dest").ExtendedProperties("decimals") = 4
                    End If

                    If Not dt.Columns.Contains("rm_d_q_spl") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_d_q_spl", "RM: dQspl [m3/s]", 0))
                        dt.Columns("rm_d_q_spl").ExtendedProperties("decimals") = 4
                    End If
                    If Not dt.Columns.Contains("rm_sum_obyv") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_sum_obyv", "RM: EO", 0))
                        dt.Columns("rm_sum_obyv").ExtendedProperties("decimals") = 1
                    End If
                    If Not dt.Columns.Contains("rm_sum_q_spl") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_sum_q_spl", "RM: Qspl [m3/s]", 0))
                        dt.Columns("rm_sum_q_spl").ExtendedProperties("decimals") = 4
                    End If

                    If Not dt.Columns.Contains("rm_d_q_bal") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_d_q_bal", "RM: dQbal [m3/s]", 0))
                        dt.Columns("rm_d_q_bal").ExtendedProperties("decimals") = 4
                    End If
                    If Not dt.Columns.Contains("rm_sum_q_bal") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_sum_q_bal", "RM: Qbal [m3/s]", 0))
                        dt.Columns("rm_sum_q_bal").ExtendedProperties("decimals") = 4
                    End If
                    If Not dt.Columns.Contains("rm_q_celk") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_q_celk", "RM: Qcelk [m3/s]", 0))
                        dt.Columns("rm_q_celk").ExtendedProperties("decimals") = 4
                    End If
                    If Not dt.Columns.Contains("rm_t") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_t", "RM: t [min]", 0))
                        dt.Columns("rm_t").ExtendedProperties("decimals") = 2
                    End If
                    If Not dt.Columns.Contains("rm_h") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_h", "RM: h [m]", 0))
                        dt.Columns("rm_h").ExtendedProperties("decimals") = 3
                    End If
                    If Not dt.Columns.Contains("rm_q_max") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_q_max", "RM: Qmax [m3/s]", 0))
                        dt.Columns("rm_q_max").ExtendedProperties("decimals") = 4
                    End If
                    If Not dt.Columns.Contains("rm_dn_max") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_dn_max", "RM: DNmax [m]", 0))
                        dt.Columns("rm_dn_max").ExtendedProperties("decimals") = 3
                    End If
                    If Not dt.Columns.Contains("rm_v") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("rm_v", "RM: V [m/s]", 0))
                        dt.Columns("rm_v").ExtendedProperties("decimals") = 3
                    End If
                    If Not dt.Columns.Contains("rm_id_odtok") Then
                        ' Text columns, given a size argument of 100 and 20 where the numeric
                        ' columns pass 0, and no decimals property.
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of String)("rm_id_odtok", "RM: ID odtok. potrubí", 100))
                    End If
                    If Not dt.Columns.Contains("rm_id_navrh_ok") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of String)("rm_id_navrh_ok", "RM: ID navrhované OK", 20))
                    End If
            End Select
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:CheckNodeColumnsExist", ex, "")
        End Try
        Return True
    End Function


    ' povodí
    Friend Function GetCatchmentConnectedNode(ByVal povodi As IFeature) As IFeature
        ' Resolves the feature at the catchment's ToConnection. Unlike the pipe lookups, it does
        ' not check first that the table is loaded; whatever the lookup throws is logged and
        ' Nothing is returned.
        Try
            If Not povodi.ToConnection Is Nothing AndAlso povodi.ToConnection.FeatureID.Length > 0 Then
                Return sellaTiaObvebexMain.sellaTiaService.Table(povodi.ToConnection.FeatureTable).Feature(povodi.ToConnection.FeatureID)
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetCatchmentConnectedNode", ex, "")
        End Try
        Return Nothing
    End Function

    Friend Function GetCatchmentNetType(ByVal povodi As IFeature) As Integer
        Try
            ' Catchment net type, in the same c_system_odvodneni column with the same sentinel
            ' rule.
            If Not povodi.DataRow("c_system_odvodneni").[GetType] Is GetType(DBNull) Then Return povodi.DataRow("c_system_odvodneni")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetCatchmentNetType", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetCatchmentNetType(ByRef povodi As IFeature, Optional ByVal value As Integer = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            povodi.DataRow("c_system_odvodneni") = value
        Else
            povodi.DataRow("c_system_odvodneni") = DBNull.Value
        End If
    End Sub

    Friend Function GetCatchmentState(ByVal povodi As IFeature) As Integer
        Try
            If Not povodi.DataRow("c_stav").[GetType] Is GetType(DBNull) Then Return povodi.DataRow("c_stav")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeNetType", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetCatchmentState(ByRef povodi As IFeature, Optional ByVal value As Integer = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            povodi.DataRow("c_stav") = value
        Else
            povodi.DataRow("c_stav") = DBNull.Value
        End If
    End Sub

    Friend Function GetCatchmentTypeOfDevelopment(ByVal povodi As IFeature) As Integer
        Try
            ' c_zastavba_typ is an Integer code that is written without validation, following the
            ' usual setter pattern.
            If Not povodi.DataRow("c_zastavba_typ").[GetType] Is GetType(DBNull) Then Return povodi.DataRow("c_zastavba_typ")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetCatchmentTypeOfDevelopment", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetCatchmentTypeOfDevelopment(ByRef povodi As IFeature, Optional ByVal value As Integer = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            povodi.DataRow("c_zastavba_typ") = value
        Else
            povodi.DataRow("c_zastavba_typ") = DBNull.Value
        End If
    End Sub

    Friend Function GetCatchmentArea(ByVal povodi As IFeature) As Double
        Try
            ' plocha, kf, obyvatel, potreba and vyska are stored as given; no unit conversion or
            ' range check happens in these accessors.
            If Not povodi.DataRow("plocha").[GetType] Is GetType(DBNull) Then Return povodi.DataRow("plocha")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetCatchmentArea", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetCatchmentArea(ByRef povodi As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            povodi.DataRow("plocha") = value
        Else
            povodi.DataRow("plocha") = DBNull.Value
        End If
    End Sub

    Friend Function GetCatchmentRunoffCoeff(ByVal povodi As IFeature) As Double
        Try
            If Not povodi.DataRow("kf").[GetType] Is GetType(DBNull) Then Return povodi.DataRow("kf")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetCatchmentRunoffCoeff", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetCatchmentRunoffCoeff(ByRef povodi As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            povodi.DataRow("kf") = value
        Else
            povodi.DataRow("kf") = DBNull.Value
        End If
    End Sub

    Friend Function GetCatchmentInhabitant(ByVal povodi As IFeature) As Double
        Try
            If Not povodi.DataRow("obyvatel").[GetType] Is GetType(DBNull) Then Return povodi.DataRow("obyvatel")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetCatchmentInhabitant", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetCatchmentInhabitant(ByRef povodi As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            povodi.DataRow("obyvatel") = value
        Else
            povodi.DataRow("obyvatel") = DBNull.Value
        End If
    End Sub

    Friend Function GetCatchmentWaterDemand(ByVal povodi As IFeature) As Double
        Try
            If Not povodi.DataRow("potreba").[GetType] Is GetType(DBNull) Then Return povodi.DataRow("potreba")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetCatchmentWaterDemand", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetCatchmentWaterDemand(ByRef povodi As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            povodi.DataRow("potreba") = value
        Else
            povodi.DataRow("potreba") = DBNull.Value
        End If
    End Sub

    Friend Function GetCatchmentDevelopmentHeight(ByVal povodi As IFeature) As Double
        Try
            If Not povodi.DataRow("vyska").[GetType] Is GetType(DBNull) Then Return povodi.DataRow("vyska")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetCatchmentDevelopmentHeight", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetCatchmentDevelopmentHeight(ByRef povodi As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            povodi.DataRow("vyska") = value
        Else
            povodi.DataRow("vyska") = DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' delka, sklon and doba_koncentrace are written without a column check.
    ''' CheckCatchmentColumnsExist(1) adds them, so run it first, or the DataRow indexer throws.
    ''' </summary>
    Friend Sub SetCatchmentLength(ByRef povodi As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            povodi.DataRow("delka") = value
        Else
            povodi.DataRow("delka") = DBNull.Value
        End If
    End Sub

    Friend Sub SetCatchmentSlope(ByRef povodi As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            povodi.DataRow("sklon") = value
        Else
            povodi.DataRow("sklon") = DBNull.Value
        End If
    End Sub

    Friend Sub SetCatchmentTimeOfConcentration(ByRef povodi As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            povodi.DataRow("doba_koncentrace") = value
        Else
            povodi.DataRow("doba_koncentrace") = DBNull.Value
        End If
    End Sub

    Friend Function GetListOfCatchmentSubtypes() As List(Of Integer)
        ' Lists hodnota from c_povodi_subtype as Integer; there is no Try, so a bad cell throws to
        ' the caller.
        Dim query = sellaTiaObvebexMain.sellaTiaService.Table("c_povodi_subtype").DataTable.AsEnumerable().Select(Function(r) CInt(r("hodnota"))).ToList
        Return query
    End Function

    ''' <summary>
    ''' Only code 1 is handled; it adds the three columns that SetCatchmentLength, SetCatchmentSlope
    ''' and SetCatchmentTimeOfConcentration write. The function always returns True.
    ''' </summary>
    Friend Function CheckCatchmentColumnsExist(ByVal what_to_check As Integer) As Boolean
        Try
            Dim dt As DataTable = sellaTiaObvebexMain.sellaTiaService.Table("povodi").DataTable
            Select Case what_to_check
                Case 1
                    If Not dt.Columns.Contains("delka") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("delka", "Délka [m]", 0))
                        dt.Columns("delka").ExtendedProperties("decimals") = 1
                    End If
                    If Not dt.Columns.Contains("sklon") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("sklon", "Sklon [‰]", 0))
                        dt.Columns("sklon").ExtendedProperties("decimals") = 3
                    End If
                    If Not dt.Columns.Contains("doba_koncentrace") Then
                        dt.Columns.Add(sellaTiaObvebexMain.GetNewColumn(Of Double)("doba_koncentrace", "Doba koncentrace [min]", 0))
                        dt.Columns("doba_koncentrace").ExtendedProperties("decimals") = 3
                    End If
            End Select
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:CheckCatchmentColumnsExist", ex, "")
        End Try
        Return True
    End Function

    ' uzlový vtok
    Friend Function GetNodeInflowValue(ByVal uzlovy_vtok As IFeature) As Double
        ' q_konst of a node inflow feature, with the same DBNull and Integer.MaxValue rules as the
        ' pump column of the same name.
        Try
            If Not uzlovy_vtok.DataRow("q_konst").[GetType] Is GetType(DBNull) Then Return uzlovy_vtok.DataRow("q_konst")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeInflowValue", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetNodeInflowValue(ByRef uzlovy_vtok As IFeature, Optional ByVal value As Double = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            uzlovy_vtok.DataRow("q_konst") = value
        Else
            uzlovy_vtok.DataRow("q_konst") = DBNull.Value
        End If
    End Sub

    Friend Function GetNodeInflowNetType(ByVal uzlovy_vtok As IFeature) As Integer
        Try
            ' Reads c_kategorie, not the c_system_odvodneni column that the other net-type getters
            ' use.
            If Not uzlovy_vtok.DataRow("c_kategorie").[GetType] Is GetType(DBNull) Then Return uzlovy_vtok.DataRow("c_kategorie")
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetNodeInflowNetType", ex, "")
        End Try
        Return Integer.MaxValue
    End Function
    Friend Sub SetNodeInflowNetType(ByRef uzlovy_vtok As IFeature, Optional ByVal value As Integer = Integer.MaxValue)
        If Not value = Integer.MaxValue Then
            uzlovy_vtok.DataRow("c_kategorie") = value
        Else
            uzlovy_vtok.DataRow("c_kategorie") = DBNull.Value
        End If
    End Sub

End Module

Namespace generics
    ''' <summary>
    ''' Values of c_system_odvodneni, as the importers write them: 1 sanitary, 2 storm, 3 combined.
    ''' </summary>
    Friend Enum PipeType
        ODPADNI = 1
        DESZOVA = 2
    End Enum
End Namespace
